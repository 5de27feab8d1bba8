''' <summary>
''' Raspunsul procesat al comenzii de status: fie informatiile echipamentului, fie textul de eroare al driverului.
''' </summary>
Public Class ResponseStatusWithErrorMessage
    Public Sub New(status As StatusDevice, errorMessage As String)
        Me.Status = status
        Me.ErrorMessage = errorMessage
    End Sub
    ''' <summary>
    ''' Informatiile echipamentului; Nothing cand driverul a raspuns cu o eroare.
    ''' </summary>
    Public Property Status As StatusDevice
    ''' <summary>
    ''' Textul de eroare primit de la driver; Nothing cand statusul a fost citit.
    ''' </summary>
    Public Property ErrorMessage As String
End Class
