Friend NotInheritable Class Program

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The main entry point for the application.
    ''' </summary>
    <STAThread()> _
    Shared Sub Main()
        System.Windows.Forms.Application.EnableVisualStyles()
        ' This must run before any window is created.
        System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)
        ' The message loop ends when FormMain closes.
        System.Windows.Forms.Application.Run(New FormMain())
    End Sub
End Class
