''' <summary>
''' Start class. The XAML compiler writes Sub Main, which opens MainWindow (StartupUri).
''' </summary>
Class Application

    ''' <summary>
    ''' Assembly information of this program, read by My.Application.Info for the window title and
    ''' the About window.
    ''' </summary>
    Friend ReadOnly Property Info As ApplicationServices.AssemblyInfo
        Get
            Return New ApplicationServices.AssemblyInfo(Reflection.Assembly.GetExecutingAssembly)
        End Get
    End Property

End Class
