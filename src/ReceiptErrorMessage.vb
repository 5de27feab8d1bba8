''' <summary>
''' O eroare din raspunsul JSON al unui bon.
''' </summary>
Public Class ReceiptErrorMessage
    Public Property message As String
    Public Property errorCode As Integer
End Class
