''' <summary>
''' Raspunsul JSON al driverului pentru un bon: <c>{"success":false,"errorMessages":[{"message":"...","errorCode":5}]}</c>.
''' </summary>
Public Class ReceiptError
    Public Property success As Boolean
    Public Property errorMessages As List(Of ReceiptErrorMessage)
End Class
