''' <summary>
''' Checks how ProcesareBonRaspuns turns a saved receipt response into problem lines, with the file
''' extension choosing between text and JSON reading. Fisier writes each case to a new temporary
''' file with a unique name. Text responses report, with their line number, each non-blank line that
''' does not end in ";OK". JSON responses report each error message when success is false.
''' </summary>
Public Class BonTests
    Private Shared Function Fisier(extensie As String, continut As String) As String
        Dim cale = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & extensie)
        IO.File.WriteAllText(cale, continut)
        Return cale
    End Function

    <Fact>
    Public Sub RaspunsulTextAlBonuluiDaLiniileCuEroare()
        Dim probleme = TalraTor.ProcesareBonRaspuns(Fisier(".txt", "jurnal.log,MA_FISC;CUI;OP_PRINCIPAL,11234567;OK" & vbCrLf & "jurnal.log,MA_FISC;VINZARE,ER;RW_14" & vbCrLf & "jurnal.log,MA_FISC;TOTAL;OP_PRINCIPAL,1;OK" & vbCrLf))
        Dim problema = Assert.Single(probleme)
        Assert.Equal(2, problema.NumarLinie)
        Assert.Equal("jurnal.log,MA_FISC;VINZARE,ER;RW_14", problema.Continut)
    End Sub

    <Fact>
    Public Sub RaspunsulTextFaraEroriSemnaleazaLiniileFaraOk()
        ' The line without ";OK" is the third physical line but is reported as 2, so blank lines
        ' are not counted in the numbering.
        Dim probleme = TalraTor.ProcesareBonRaspuns(Fisier(".txt", "jurnal.log,MA_FISC;CUI;OP_PRINCIPAL,11234567;OK" & vbCrLf & vbCrLf & "jurnal.log,MA_FISC;VINZARE" & vbCrLf & "jurnal.log,MA_FISC;TOTAL;OP_PRINCIPAL,1;OK"))
        Dim problema = Assert.Single(probleme)
        Assert.Equal(2, problema.NumarLinie)
        Assert.Equal("jurnal.log,MA_FISC;VINZARE", problema.Continut)

        Assert.Empty(TalraTor.ProcesareBonRaspuns(Fisier(".txt", "jurnal.log,MA_FISC;CUI;OP_PRINCIPAL,11234567;OK" & vbCrLf & "jurnal.log,MA_FISC;TOTAL;OP_PRINCIPAL,1;OK" & vbCrLf)))
        Assert.Empty(TalraTor.ProcesareBonRaspuns(Fisier(".txt", "")))
        ' A path that does not exist gives an empty list rather than an exception.
        Assert.Empty(TalraTor.ProcesareBonRaspuns(IO.Path.Combine(IO.Path.GetTempPath(), "nu-exista.txt")))
    End Sub

    <Fact>
    Public Sub RaspunsulJsonAlBonuluiDaLiniileCuProbleme()
        Dim probleme = TalraTor.ProcesareBonRaspuns(Fisier(".json", "{""success"":false,""errorMessages"":[{""message"":""Cota TVA invalida"",""errorCode"":5},{""message"":""Pret lipsa"",""errorCode"":12}]}"))
        Assert.Equal({"Cota TVA invalida (errNo: 5)", "Pret lipsa (errNo: 12)"}, probleme.Select(Function(p) p.Continut))
        ' JSON problems have no line of their own, so every one carries NumarLinie 0.
        Assert.All(probleme, Sub(p) Assert.Equal(0, p.NumarLinie))

        ' When success is true, the listed messages are ignored.
        Assert.Empty(TalraTor.ProcesareBonRaspuns(Fisier(".json", "{""success"":true,""errorMessages"":[{""message"":""x"",""errorCode"":1}]}")))
        ' The empty result shows that ".JSON" in upper case is still read as JSON, since read as
        ' text the line "null" would lack ";OK". A JSON null gives no problems.
        Assert.Empty(TalraTor.ProcesareBonRaspuns(Fisier(".JSON", "null")))
    End Sub
End Class
