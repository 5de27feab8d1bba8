''' <summary>
''' Checks how InformatiiLicenta.Citeste sorts license text into a type, a validity and a
''' description. Licenta builds a license as base64 of the UTF-8 payload JSON, then ".semnatura".
''' Blank text, or text without that form, is Neconfigurata. Forms that cannot be read, such as
''' three dot-separated parts, non-base64 text or a JSON null payload, are TemporaraNecunoscuta.
''' </summary>
Public Class LicentaTests
    Private Shared Function Licenta(payloadJson As String) As String
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(payloadJson)) & ".semnatura"
    End Function

    <Fact>
    Public Sub LicenteleNeconfigurateSiIlizibileNuSuntValide()
        For Each neconfigurata In {Nothing, "  ", "Licenta se obtine de pe www.talrator.example"}
            Dim licenta = InformatiiLicenta.Citeste(neconfigurata)
            Assert.Equal(TipLicenta.Neconfigurata, licenta.Tip)
            Assert.False(licenta.EsteValida)
        Next
        For Each ilizibila In {"nu este base64!.semnatura", "a.b.c", Licenta("null")}
            Dim licenta = InformatiiLicenta.Citeste(ilizibila)
            Assert.Equal(TipLicenta.TemporaraNecunoscuta, licenta.Tip)
            Assert.False(licenta.EsteValida)
            Assert.Equal("Licenta temporara necunoscuta", licenta.Descriere())
        Next
    End Sub

    <Fact>
    Public Sub LicenteleExpirateNuSuntValide()
        Dim trial = InformatiiLicenta.Citeste(Licenta("{""expirare"":""2020-01-31 12:00:00""}"))
        Assert.Equal(TipLicenta.Trial, trial.Tip)
        Assert.False(trial.EsteValida)
        Assert.Equal("Licenta trial fara Cloud, expirata la 31.01.2020", trial.Descriere())

        ' is_annual_licence is given as the string "true" and is_cloud_licence as the number 1,
        ' and both are accepted. The description shows the expiry date as day.month.year.
        Dim anuala = InformatiiLicenta.Citeste(Licenta("{""is_annual_licence"":""true"",""is_cloud_licence"":1,""expirare"":""2021-06-30 00:00:00""}"))
        Assert.Equal(TipLicenta.Anuala, anuala.Tip)
        Assert.True(anuala.IncludeCloud)
        Assert.False(anuala.EsteValida)
        Assert.Equal("Licenta anuala cu Cloud, expirata la 30.06.2021", anuala.Descriere())
    End Sub
End Class
