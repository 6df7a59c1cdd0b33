Class Application
    ' StartupUri in Application.xaml opens MainWindow; the styles there are looked up by MainWindow.
End Class
