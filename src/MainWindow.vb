''' <summary>
''' Fereastra principala: trimite comenzile catre driver si afiseaza ce raspunde acesta.
''' </summary>
Public Class MainWindow

    ''' <summary>
    ''' O comanda a driverului, cu liniile afisate in fereastra si baloanele de eroare pe iconita din system tray.
    ''' </summary>
    Private Function ComandaDriver(params As String) As TalraTorCommand
        ' Each menu handler builds a new command through this method instead of reusing one.
        ' AfisareLinie is passed as the line callback, so driver output is written to txtIesire
        ' while the command runs, not only when the response handler is called.
        Return New TalraTorCommand(params, NotifyIcon1, AddressOf AfisareLinie)
    End Function

    ''' <summary>
    ''' esteEroare is ignored, so error lines and ordinary lines look the same in txtIesire. Each
    ''' line is given its own CRLF, which keeps a line that ends without a newline from running into
    ''' the next one.
    ''' </summary>
    Private Sub AfisareLinie(linie As String, esteEroare As Boolean)
        txtIesire.AppendText(linie & vbCrLf)
    End Sub

    Private Sub StatusToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles StatusToolStripMenuItem.Click
        ' The click returns before the driver answers. The response lines reach AfisareStatus
        ' later, on the window's thread; the tests' Driver module waits for the same callback.
        ComandaDriver("-c status").SendCommandToDevice(New RaspunsComanda(AddressOf AfisareStatus))
    End Sub

    Private Sub AfisareStatus(linii As List(Of String))
        Dim raspuns As ResponseStatusWithErrorMessage = TalraTor.ProcesareStatusPrimit(linii)
        ' If the status could not be read, the driver's error goes to a message box. An empty
        ' response gives neither a status nor an error, so in that case the click shows nothing at
        ' all.
        If raspuns.Status Is Nothing Then
            If raspuns.ErrorMessage IsNot Nothing Then MsgBox(raspuns.ErrorMessage, MsgBoxStyle.Critical, "Status")
            Exit Sub
        End If
        Dim info As StatusDevice = raspuns.Status
        ' Values appear as ProcesareStatusPrimit normalises them. For example, "Nume: Casa 1"
        ' becomes "CASA 1", and a field the driver did not send shows as an empty string after its
        ' label.
        Dim text As New List(Of String) From {
            "Nume: " & info.Nume,
            "Numar serial: " & info.NumarSerial,
            "Numar fiscal: " & info.NumarFiscal,
            "Cod fiscal: " & info.CodFiscal,
            "Mod ECR: " & info.ModEcr,
            "Versiune firmware: " & info.FirmwareVersion,
            "Antet linia 1: " & info.AntetLinia1,
            "Antet linia 2: " & info.AntetLinia2,
            "Viteza comunicatie: " & info.VitezaComunicatie,
            "Fiscalizat: " & info.Fiscalizat,
            "Data curenta echipament: " & info.DataCurentaEchipament,
            "Raport Z necesar: " & info.RaportZNecesar,
            "Cote TVA:"}
        ' Each rate is a whole "Pozitia n: ..." line, for example "Pozitia 1: A 19%", listed under
        ' the heading without change. Units such as "Pozitia 2: buc" follow the same way.
        text.AddRange(info.CoteTva)
        text.Add("Unitati de masura:")
        text.AddRange(info.UnitatiMasura)
        ' Only the version before " / " is kept, so "2.1.0 / build 7" is shown as "2.1.0".
        text.Add("Versiune driver: " & info.VersiuneDriver)
        text.Add("Tip licenta: " & info.LicentaTip)
        text.Add("Expirare licenta: " & info.LicentaExpirare)
        text.Add("Cloud inclus in licenta: " & info.LicentaCloud)
        ' All the status lines are written with one AppendText call. The trailing CRLF makes the
        ' next output start on a new line.
        txtIesire.AppendText(String.Join(vbCrLf, text) & vbCrLf)
    End Sub

    Private Sub AfisareLicentaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AfisareLicentaToolStripMenuItem.Click
        ComandaDriver("-c AFISARE_LICENTA").SendCommandToDevice(New RaspunsComandaComplet(AddressOf AfisareLicenta))
    End Sub

    Private Sub AfisareLicenta(rezultat As StatusExecutie)
        ' Only a non-zero exit code counts as failure here. MesajEroareComanda then picks the
        ' message in this order: the first ERR log line from Erori, then the first non-empty
        ' content line that is not the trial warning, and finally "Driverul s-a oprit cu codul N."
        If rezultat.CodIesire <> 0 Then
            MsgBox(TalraTor.MesajEroareComanda(rezultat), MsgBoxStyle.Critical, "Afisare licenta")
            Exit Sub
        End If
        ' The response lines are joined back into one text for Citeste. Blank text or text without
        ' a license in it gives Neconfigurata. An unreadable payload gives TemporaraNecunoscuta,
        ' and in both cases EsteValida is False.
        Dim licenta As InformatiiLicenta = InformatiiLicenta.Citeste(String.Join(vbCrLf, rezultat.Continut))
        ' Only a valid license gets the Information icon. An expired, unconfigured or unreadable
        ' license is shown with Exclamation.
        MsgBox(licenta.Descriere(), If(licenta.EsteValida, MsgBoxStyle.Information, MsgBoxStyle.Exclamation), "Afisare licenta")
    End Sub

    Private Sub LicentaTrialFaraCloudToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LicentaTrialFaraCloudToolStripMenuItem.Click
        ComandaDriver("-c LICENTA_TRIAL " & TalraTor.FlagTrialFaraCloud).SendCommandToDevice(New RaspunsComandaComplet(AddressOf LicentaTrialPrimita))
    End Sub

    Private Sub LicentaTrialPrimita(rezultat As StatusExecutie)
        ' The warning gets its own box before the result. The driver can print it and still refuse
        ' the request with a non-zero code.
        If TalraTor.ContineLinia(rezultat.Continut, TalraTor.AvertismentTrialFaraCloud) Then
            MsgBox(TalraTor.AvertismentTrialFaraCloud, MsgBoxStyle.Exclamation, "Licenta trial fara Cloud")
        End If
        ' The result box is always shown. Its icon depends only on the exit code.
        MsgBox(TalraTor.MesajEroareComanda(rezultat), If(rezultat.CodIesire = 0, MsgBoxStyle.Information, MsgBoxStyle.Critical), "Licenta trial fara Cloud")
    End Sub

    Private Sub LoguriToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles LoguriToolStripMenuItem.Click
        Dim fisier As String = TalraTor.CaleDirector(TalraTor.NumeFisierLoguri)
        ' The existence check comes before anything is cleared, so earlier output stays in the box
        ' when there is no log file.
        If Not IO.File.Exists(fisier) Then
            MsgBox("Fisierul de loguri " & fisier & " nu exista.", MsgBoxStyle.Exclamation, "Loguri")
            Exit Sub
        End If
        ' Redrawing is paused while the box is cleared and refilled line by line. The Finally
        ' block turns it back on even if reading the file throws.
        TalraTor.OpresteRedesenarea(txtIesire, True)
        Try
            txtIesire.Clear()
            For Each linie As String In LiniiLoguri(fisier)
                txtIesire.AppendText(linie & vbCrLf)
            Next
        Finally
            TalraTor.OpresteRedesenarea(txtIesire, False)
        End Try
    End Sub

    ''' <summary>
    ''' Ultimele NumarRanduriLoguriAfisate linii ale fisierului de loguri, fiecare ca nivel si mesaj.
    ''' </summary>
    Friend Shared Function LiniiLoguri(fisier As String) As List(Of String)
        Dim linii() As String = IO.File.ReadAllLines(fisier)
        Dim rezultat As New List(Of String)
        For Each linie As String In linii.Skip(Math.Max(0, linii.Length - TalraTor.NumarRanduriLoguriAfisate))
            Dim nivel As String = String.Empty
            ' nivel is reset for each line because MesajDinLinieLog sets it through the ByRef
            ' argument. It stays empty when the line's level is not recognised.
            Dim mesaj As String = TalraTor.MesajDinLinieLog(linie, nivel)
            ' Lines whose message comes back empty, such as blank lines, are dropped, so fewer
            ' lines than the limit can appear. PadRight(4) turns "ERR" into "ERR ", while a longer
            ' level such as "PANIC" is left as it is.
            If mesaj.Length > 0 Then rezultat.Add(nivel.PadRight(4) & mesaj)
        Next
        Return rezultat
    End Function

    Private Sub VerificareRaspunsBonToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles VerificareRaspunsBonToolStripMenuItem.Click
        Using dialog As New OpenFileDialog()
            dialog.Title = "Raspunsul driverului pentru un bon"
            dialog.Filter = "Raspuns bon (*.txt;*.json)|*.txt;*.json"
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
            Dim probleme As List(Of LinieCuProbleme) = TalraTor.ProcesareBonRaspuns(dialog.FileName)
            ' An empty list also comes back for an empty file, for a path that does not exist, and
            ' for JSON with success set to true. All of these show "no errors".
            If probleme.Count = 0 Then
                MsgBox("Bonul nu are erori.", MsgBoxStyle.Information, "Verificare raspuns bon")
                Exit Sub
            End If
            txtIesire.AppendText("Probleme in " & dialog.FileName & ":" & vbCrLf)
            For Each problema As LinieCuProbleme In probleme
                ' JSON problems carry NumarLinie 0, so they are printed as "Linia 0: message
                ' (errNo: code)".
                txtIesire.AppendText("Linia " & problema.NumarLinie & ": " & problema.Continut & vbCrLf)
            Next
        End Using
    End Sub

    Private Sub OprireDriverToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OprireDriverToolStripMenuItem.Click
        Dim procese() As Process = Process.GetProcessesByName(TalraTor.NumeProcesDriver)
        If procese.Length = 0 Then
            MsgBox("Driverul nu ruleaza.", MsgBoxStyle.Information, "Oprire driver")
            Exit Sub
        End If
        ' Every process with the driver's name is stopped separately, with one message per PID.
        ' OpresteCuCtrlC returns False for a process that has already ended.
        For Each proces As Process In procese
            If TalraTor.OpresteCuCtrlC(proces) Then
                MsgBox("Driverul (PID " & proces.Id & ") a fost oprit.", MsgBoxStyle.Information, "Oprire driver")
            Else
                MsgBox("Driverul (PID " & proces.Id & ") nu a putut fi oprit.", MsgBoxStyle.Exclamation, "Oprire driver")
            End If
        Next
    End Sub

    Private Sub PorturiSerialeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles PorturiSerialeToolStripMenuItem.Click
        ' The list matches SerialPort.GetPortNames, which is checked in SistemTests.
        Dim porturi As List(Of String) = TalraTor.GetSerialPortNames()
        If porturi.Count = 0 Then
            MsgBox("Nu exista niciun port serial.", MsgBoxStyle.Information, "Porturi seriale")
            Exit Sub
        End If
        txtIesire.AppendText("Porturi seriale: " & String.Join(", ", porturi) & vbCrLf)
    End Sub
End Class
