''' <summary>
''' Checks how log lines are reduced to a level and a message. This covers the driver's own log read
''' through MainWindow.LiniiLoguri, the JSON and text line forms handled by MesajDinLinieLog, and
''' the order in which MesajEroareComanda picks a failed command's message. The first test also
''' relies on Driver.Pregateste and changes the shared NumeFisierLoguri.
''' </summary>
Public Class LoguriTests
    <Fact>
    Public Sub LoguriAfiseazaNivelulSiMesajulUltimelorLinii()
        Dim folder = Driver.Pregateste()
        Using notify As New NotifyIcon()
            ' An unknown command makes the driver write two lines to talrator.log in its folder.
            Driver.Ruleaza("-c FOO", notify)
        End Using
        TalraTor.NumeFisierLoguri = IO.Path.Combine(folder, "talrator.log")
        Assert.Equal({"INF Comanda primita: FOO", "ERR Comanda necunoscuta: comanda FOO nu este cunoscuta"},
                     MainWindow.LiniiLoguri(TalraTor.CaleDirector(TalraTor.NumeFisierLoguri)))

        ' With 150 lines and a limit of 100, the first kept line is 150 - 100 + 1 = 51.
        IO.File.WriteAllLines(TalraTor.NumeFisierLoguri, Enumerable.Range(1, 150).Select(Function(i) "2026-12-15T10:00:00+02:00 INF Linia " & i))
        Dim linii = MainWindow.LiniiLoguri(TalraTor.NumeFisierLoguri)
        Assert.Equal(TalraTor.NumarRanduriLoguriAfisate, linii.Count)
        Assert.Equal("INF Linia 51", linii(0))
    End Sub

    <Fact>
    Public Sub MesajDinLinieLogJson()
        Dim nivel As String = Nothing
        ' In JSON, msg and error are joined with ": ", and lvl "error" becomes "ERR".
        Assert.Equal("Error details: port ocupat", TalraTor.MesajDinLinieLog("{""msg"":""Error details"",""error"":""port ocupat"",""lvl"":""error""}", nivel))
        Assert.Equal("ERR", nivel)
        ' Without msg, the result still starts with ": ". Here "warn" becomes "WRN".
        Assert.Equal(": port ocupat", TalraTor.MesajDinLinieLog("{""error"":""port ocupat"",""lvl"":""warn""}", nivel))
        Assert.Equal("WRN", nivel)
        ' The surrounding spaces are trimmed. With neither msg nor error, the whole trimmed JSON
        ' is the message, and "panic" becomes "PANIC".
        Assert.Equal("{""time"":""2026"",""lvl"":""panic""}", TalraTor.MesajDinLinieLog(" {""time"":""2026"",""lvl"":""panic""} ", nivel))
        Assert.Equal("PANIC", nivel)
        ' Text that starts with "{" but is not JSON is returned unchanged, with an empty level.
        Assert.Equal("{nu este json", TalraTor.MesajDinLinieLog("{nu este json", nivel))
        Assert.Equal(String.Empty, nivel)
    End Sub

    <Fact>
    Public Sub MesajDinLinieLogText()
        Dim nivel As String = Nothing
        Assert.Equal("Failed at job-id=8000, file=0.txt: Response: 500 Internal Server Error",
                     TalraTor.MesajDinLinieLog("2022-07-29T15:50:17+03:00 " & ChrW(27) & "[31mERR" & ChrW(27) & "[0m Failed at job-id=8000, file=0.txt error=""Response: 500 Internal Server Error"" errNo=20100", nivel))
        Assert.Equal("ERR", nivel)
        Assert.Equal("error=""fara text inainte""", TalraTor.MesajDinLinieLog("2022-07-29T15:50:17+03:00 WRN error=""fara text inainte""", nivel))
        Assert.Equal("WRN", nivel)
        ' The level "inf" in lower case is not recognised, so the whole line comes back with an
        ' empty level.
        Assert.Equal("2022-07-29T15:50:17+03:00 inf mesaj", TalraTor.MesajDinLinieLog("2022-07-29T15:50:17+03:00 inf mesaj", nivel))
        Assert.Equal(String.Empty, nivel)
        Assert.Equal(String.Empty, TalraTor.MesajDinLinieLog("   ", nivel))
        Assert.Equal(String.Empty, nivel)
    End Sub

    <Fact>
    Public Sub MesajEroareComandaAlegeEroarea_ApoiContinutul_ApoiCodul()
        Dim rezultat As New StatusExecutie With {
            .CodIesire = 1,
            .Continut = New List(Of String) From {"Raspuns casa"},
            .Erori = New List(Of String) From {
                "2026-12-15T10:00:00+02:00 INF Comanda primita",
                "2026-12-15T10:00:00+02:00 ERR Conexiune esuata error=""port ocupat"" errNo=7"}}
        ' The ERR log line wins over both the content and the exit code, and its error value is
        ' joined with ": ".
        Assert.Equal("Conexiune esuata: port ocupat", TalraTor.MesajEroareComanda(rezultat))

        rezultat.Erori = New List(Of String) From {"2026-12-15T10:00:00+02:00 DBG Port deschis"}
        rezultat.Continut = New List(Of String) From {TalraTor.AvertismentTrialFaraCloud, " " & ChrW(27) & "[31mRaspuns casa" & ChrW(27) & "[0m ", ""}
        ' With only a DBG log line, the first content line that is not the trial warning is used,
        ' with its colour codes and spaces removed.
        Assert.Equal("Raspuns casa", TalraTor.MesajEroareComanda(rezultat))

        rezultat.Continut = New List(Of String) From {TalraTor.AvertismentTrialFaraCloud}
        ' With no usable error line or content line, the message falls back to the exit code.
        Assert.Equal("Driverul s-a oprit cu codul 1.", TalraTor.MesajEroareComanda(rezultat))
    End Sub
End Class
