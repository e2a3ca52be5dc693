' Saves the command-line arguments into gCommandLine at startup; OnRun only calls the base
' implementation.
Option Strict On
Namespace My
    Partial Class MyApplication
        Public Sub Me_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Command() returns all arguments as one string, without the program path.
            gCommandLine = Command()
        End Sub
        Protected Overrides Sub OnRun()
            MyBase.OnRun()

        End Sub
    End Class
End Namespace
