Namespace My
    ''' <summary>
    ''' My.Application: the running Application object, as the program's own Application class.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        Friend ReadOnly Property Application() As Global.TV_agent.Application
            Get
                Return CType(Global.System.Windows.Application.Current, Global.TV_agent.Application)
            End Get
        End Property
    End Module
End Namespace
