Public Class BonTests
    Private Shared Function Fisier(extensie As String, continut As String) As String
        Dim cale = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & extensie)
        IO.File.WriteAllText(cale, continut)
        Return cale
    End Function

    <Fact>
    Public Sub RaspunsulJsonAlBonuluiDaLiniileCuProbleme()
        Dim probleme = TalraTor.ProcesareBonRaspuns(Fisier(".json", "{""success"":false,""errorMessages"":[{""message"":""Cota TVA invalida"",""errorCode"":5},{""message"":""Pret lipsa"",""errorCode"":12}]}"))
        Assert.Equal({"Cota TVA invalida (errNo: 5)", "Pret lipsa (errNo: 12)"}, probleme.Select(Function(p) p.Continut))
        Assert.All(probleme, Sub(p) Assert.Equal(0, p.NumarLinie))
    End Sub
End Class
