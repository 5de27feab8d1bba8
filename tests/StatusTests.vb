''' <summary>
''' Checks how ProcesareStatusPrimit reads the driver's status lines. A first line of "Informatii
''' echipament", in any letter case, gives a status. Any other first line makes the whole response
''' the error text, with each line followed by CRLF. An empty response gives neither.
''' </summary>
Public Class StatusTests
    <Fact>
    Public Sub StatusulEchipamentuluiSauEroareaDriverului()
        Dim raspuns = TalraTor.ProcesareStatusPrimit(New List(Of String) From {"Informatii echipament", "Nume: Casa 1", "Numar serial: ab12"})
        Assert.Null(raspuns.ErrorMessage)
        ' Name and serial number come back in upper case.
        Assert.Equal("CASA 1", raspuns.Status.Nume)
        Assert.Equal("AB12", raspuns.Status.NumarSerial)

        Dim eroare = TalraTor.ProcesareStatusPrimit(New List(Of String) From {"Eroare de comunicatie", "Echipamentul nu raspunde"})
        Assert.Null(eroare.Status)
        Assert.Equal("Eroare de comunicatie" & vbCrLf & "Echipamentul nu raspunde" & vbCrLf, eroare.ErrorMessage)
    End Sub

    <Fact>
    Public Sub CampurileStatusuluiSuntCititeDupaRegulileLor()
        ' The heading is recognised in upper case as well.
        Dim info = TalraTor.ProcesareStatusPrimit(New List(Of String) From {
            "INFORMATII ECHIPAMENT",
            "Mod ECR: Conectat la PC",
            "Versiune driver: 2.1.0 / build 7",
            "Pozitia 1: A 19%",
            "Pozitia 2: buc",
            "Tip licenta: Trial",
            "Data expirare: 2020-01-31",
            "Cloud inclus in licenta: Nu"}).Status
        Assert.Equal("Conectat la PC", info.ModEcr)
        Assert.Equal("2.1.0", info.VersiuneDriver)
        Assert.Equal({"Pozitia 1: A 19%"}, info.CoteTva)
        Assert.Equal({"Pozitia 2: buc"}, info.UnitatiMasura)
        Assert.Equal("Trial", info.LicentaTip)
        Assert.Equal("2020-01-31", info.LicentaExpirare)
        Assert.Equal("Nu", info.LicentaCloud)
        ' A field the driver did not send is an empty string, not Nothing.
        Assert.Equal(String.Empty, info.Nume)

        Dim gol = TalraTor.ProcesareStatusPrimit(New List(Of String))
        Assert.Null(gol.Status)
        Assert.Null(gol.ErrorMessage)
    End Sub
End Class
