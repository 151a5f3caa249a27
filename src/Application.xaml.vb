''' <summary>
''' The main window opens through StartupUri in Application.xaml.
''' </summary>
Class Application

    ' Ereignisse auf Anwendungsebene wie Startup, Exit und DispatcherUnhandledException
    ' können in dieser Datei behandelt werden.

End Class
