''' <summary>
''' Runs the language setup in ModLanguage once, when the application starts.
''' </summary>
Class Application

    Private Sub Application_Startup() Handles Me.Startup
        ModLanguage.Init()
    End Sub

End Class
