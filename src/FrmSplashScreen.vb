''' <summary>
''' Splash shown by the application framework while FrmMain loads.
''' </summary>
Public NotInheritable Class FrmSplashScreen

End Class
