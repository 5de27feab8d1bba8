Public Class StatusTests
    <Fact>
    Public Sub StatusulEchipamentuluiSauEroareaDriverului()
        Dim raspuns = TalraTor.ProcesareStatusPrimit(New List(Of String) From {"Informatii echipament", "Nume: Casa 1", "Numar serial: ab12"})
        Assert.Null(raspuns.ErrorMessage)
        Assert.Equal("CASA 1", raspuns.Status.Nume)
        Assert.Equal("AB12", raspuns.Status.NumarSerial)

        Dim eroare = TalraTor.ProcesareStatusPrimit(New List(Of String) From {"Eroare de comunicatie", "Echipamentul nu raspunde"})
        Assert.Null(eroare.Status)
        Assert.Equal("Eroare de comunicatie" & vbCrLf & "Echipamentul nu raspunde" & vbCrLf, eroare.ErrorMessage)
    End Sub
End Class
