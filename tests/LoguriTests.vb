Public Class LoguriTests
    <Fact>
    Public Sub MesajEroareComandaAlegeEroarea_ApoiContinutul_ApoiCodul()
        Dim rezultat As New StatusExecutie With {
            .CodIesire = 1,
            .Continut = New List(Of String) From {"Raspuns casa"},
            .Erori = New List(Of String) From {
                "2026-12-15T10:00:00+02:00 INF Comanda primita",
                "2026-12-15T10:00:00+02:00 ERR Conexiune esuata error=""port ocupat"" errNo=7"}}
        Assert.Equal("Conexiune esuata: port ocupat", TalraTor.MesajEroareComanda(rezultat))

        rezultat.Erori = New List(Of String) From {"2026-12-15T10:00:00+02:00 DBG Port deschis"}
        rezultat.Continut = New List(Of String) From {TalraTor.AvertismentTrialFaraCloud, " " & ChrW(27) & "[31mRaspuns casa" & ChrW(27) & "[0m ", ""}
        Assert.Equal("Raspuns casa", TalraTor.MesajEroareComanda(rezultat))

        rezultat.Continut = New List(Of String) From {TalraTor.AvertismentTrialFaraCloud}
        Assert.Equal("Driverul s-a oprit cu codul 1.", TalraTor.MesajEroareComanda(rezultat))
    End Sub
End Class
