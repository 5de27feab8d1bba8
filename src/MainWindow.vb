Public Class MainWindow

End Class
