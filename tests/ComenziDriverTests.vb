''' <summary>
''' The main window's commands, through TalraTorCommand and the driver stand-in.
''' </summary>
Public Class ComenziDriverTests
    <Fact>
    Public Sub StatusulAfiseazaCampurileEchipamentuluiSiEroareaDriverului()
        ' The folder is kept so that the device data can be deleted later in this test.
        Dim folder = Driver.Pregateste()
        Using notify As New NotifyIcon()
            Dim linii As New List(Of String)
            Dim raspuns As List(Of String) = Nothing
            ' Built the same way as ComandaDriver in the main window. Here a lambda collects every
            ' line passed to the line callback.
            Call New TalraTorCommand("-c status", notify, Sub(linie, esteEroare) linii.Add(linie)).SendCommandToDevice(New RaspunsComanda(Sub(r) raspuns = r))
            ' Asteapta pumps window messages until the response callback has set raspuns, or it
            ' fails after 20 seconds.
            Driver.Asteapta(Function() raspuns IsNot Nothing)

            Dim status = TalraTor.ProcesareStatusPrimit(raspuns)
            Assert.Null(status.ErrorMessage)
            ' The device data has "Casa test" and "ts0001", so the values show that they come back
            ' in upper case.
            Assert.Equal("CASA TEST", status.Status.Nume)
            Assert.Equal("TS0001", status.Status.NumarSerial)
            Assert.Equal({"Pozitia 1: A 19.00%", "Pozitia 2: B 9.00%"}, status.Status.CoteTva)
            Assert.Equal({"Pozitia 1: BUC"}, status.Status.UnitatiMasura)
            Assert.Equal("Neconfigurata", status.Status.LicentaTip)
            ' The order of lines is ignored. What is checked is that every response line also went
            ' through the line callback.
            Assert.Equal(raspuns.OrderBy(Function(l) l), linii.OrderBy(Function(l) l))

            IO.File.Delete(IO.Path.Combine(folder, "echipament.txt"))
            ' Without echipament.txt the driver answers with an error, so Status is Nothing and
            ' only ErrorMessage is set.
            status = TalraTor.ProcesareStatusPrimit(Driver.Ruleaza("-c status", notify).Continut)
            Assert.Null(status.Status)
            Assert.StartsWith("Echipamentul nu raspunde", status.ErrorMessage)
        End Using
    End Sub

    <Fact>
    Public Sub AfisareLicentaSpuneCaLicentaNuEsteConfigurata()
        Driver.Pregateste()
        Using notify As New NotifyIcon()
            Dim rezultat = Driver.Ruleaza("-c AFISARE_LICENTA", notify)
            Assert.Equal(0, rezultat.CodIesire)
            Dim licenta = InformatiiLicenta.Citeste(String.Join(vbCrLf, rezultat.Continut))
            Assert.Equal(TipLicenta.Neconfigurata, licenta.Tip)
            Assert.False(licenta.EsteValida)
            ' A license that is not configured still exits with code 0; it is reported through
            ' InformatiiLicenta and not through the exit code.
            Assert.Equal("Licenta neconfigurata", licenta.Descriere())
        End Using
    End Sub

    <Fact>
    Public Sub LicentaTrialFaraCloudAvertizeazaSiEsteRefuzata()
        Driver.Pregateste()
        Using notify As New NotifyIcon()
            Dim rezultat = Driver.Ruleaza("-c LICENTA_TRIAL " & TalraTor.FlagTrialFaraCloud, notify)
            Assert.True(TalraTor.ContineLinia(rezultat.Continut, TalraTor.AvertismentTrialFaraCloud))
            Assert.NotEqual(0, rezultat.CodIesire)
            Assert.Equal("Cererea licentei trial a fost refuzata: serverul de licente nu poate fi contactat", TalraTor.MesajEroareComanda(rezultat))
        End Using
    End Sub

    <Fact>
    Public Sub LipsaHartieiAfiseazaBalonulPrintareOprita()
        ' Adds "lipsa_hartie=da" to the default device data. The balloon is set on the NotifyIcon
        ' passed to the command.
        Driver.Pregateste(Driver.DateEchipament & "lipsa_hartie=da" & vbLf)
        Using notify As New NotifyIcon()
            Driver.Ruleaza("-c status", notify)
            Assert.Equal("Printare oprita", notify.BalloonTipTitle)
            Assert.Equal("Lipsa hartie! Va rugam schimbati rola! Urmatoarea incercare de tiparire va fi peste 5 secunde!", notify.BalloonTipText)
        End Using
    End Sub
End Class
