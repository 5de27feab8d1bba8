Imports System.Runtime.InteropServices
Imports Newtonsoft.Json

''' <summary>
''' Holds the result of one driver command. Continut starts as Nothing while Erori starts empty, so
''' readers must check Continut for Nothing.
''' </summary>
Public Class StatusExecutie
    '''Flag - daca executia de success sau nu
    Public Property Succes As Boolean = False
    '''Continutul in caz de succes sau eroarea
    Public Property Continut As List(Of String)
    '''Erorile care apar in timpul executiei
    Public Property Erori As New List(Of String)
    ''' <summary>
    ''' - Codul de iesire in caz de succes
    ''' </summary>
    Public Property CodIesire As Integer = 0
    '''Pentru ce functie se face apelul ?
    Public Property DelegateFunction As RaspunsComanda
    Public Property DelegateComplet As RaspunsComandaComplet
End Class

Module TalraTor
#Region "Consts"
    Public NumeFisierDriver As String = "talrator.exe"
    Public NumeProcesDriver As String = "talrator"
    Public NumeFisierConfig As String = "config.json"
    Public NumeFisierLoguri As String = "talrator.log"
    Public NumeScurtatura As String = "WelnoRix.lnk"
    Public NumarRanduriLoguriAfisate As Integer = 100
    Public NumeFisierCheieCloud As String = "cloud-private.pem"
    Public AdresaGenerareCodCloud As String = "https://www.talrator.example/cloud/devices/new"
    Public Const FlagTrialFaraCloud As String = "-faraCloud"
    ''' <summary>
    ''' Linia de avertisment afisata in UI cand driverul raporteaza licenta trial fara Cloud.
    ''' </summary>
    Public Const AvertismentTrialFaraCloud As String = "Licenta trial ceruta din driver nu include TalraTor Cloud. Pentru Cloud, creeaza-ti un cont pe talrator.example si cere licenta de test din cont. O casa primeste o singura licenta trial, deci dupa trialul din driver nu mai poti cere unul cu Cloud."
    Public EsteEchipamentDatecs As Boolean = False
    Public EsteEchipamentDaisy As Boolean = False
#End Region

    Public WithEvents WatchFolder As IO.FileSystemWatcher = Nothing

    Private Const CTRL_C_EVENT As UInteger = 0UI
    ''' <summary>
    ''' Upper limit, in seconds, for the driver to exit after CTRL+C.
    ''' </summary>
    Private Const SecundeAsteptareOprire As Integer = 75
    Private Const WM_SETREDRAW As Integer = 11

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Function AttachConsole(ByVal dwProcessId As UInteger) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Function FreeConsole() As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Function GenerateConsoleCtrlEvent(ByVal dwCtrlEvent As UInteger, ByVal dwProcessGroupId As UInteger) As Boolean
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Function SetConsoleCtrlHandler(ByVal handlerRoutine As IntPtr, ByVal add As Boolean) As Boolean
    End Function

    <DllImport("user32.dll")>
    Private Function SendMessage(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Procesare fisier - aruncat in folderul de comunicatie de catre WelnoRix - pentru a se verifica ce a interpretat aplicatia din bonul trimis.
    ''' Daca driverul print-eaza un bon cu text valid pentru casa respectiva, nu va aparea nimic in fisierul de raspuns.
    '''<example> ProcesareBonRaspuns(TalraTor.FisierRaspunsBonErori()) </example>
    '''<example> ProcesareBonRaspuns("C:\TalraTorFolder\date_raspuns.txt") </example>
    '''<example> ProcesareBonRaspuns("date_raspuns.txt") apelat cand exista variabila globala FisierRaspunsBonErori setata spre un fisier - de ex. date_raspuns.txt</example>
    ''' </summary>
    ''' <remarks>
    ''' Atentie - Daca on raspuns valid pentru comanda - adica nu exista niciun raspuns - masina de scris fi functiona cu bonul dat.
    ''' </remarks>
    ''' <param name="fisier">Fisierul pe care aplicatia trebuie sa-l caute</param>
    ''' <returns>Liniile cu probleme;Daca fisierul nu exista o lista goala</returns>
    Public Function ProcesareBonRaspuns(ByVal fisier As String) As List(Of LinieCuProbleme)
        '''Continutul fisierului citit
        Dim dateRaspuns As String = Nothing
        Dim liniiFisier As String() = Nothing
        Dim probleme As New List(Of LinieCuProbleme)
        Try
            '''Daca nu exista nu avem ce calcula
            If Not IO.File.Exists(fisier) Then Return probleme
            Dim extensie As String = IO.Path.GetExtension(fisier)
            If String.Compare(extensie, ".json", True) = 0 Then
                '''Raspuns in format JSON
                Try
                    ' A file holding "null" deserializes to Nothing, and the member access then
                    ' throws. Any failure in this block is swallowed and leaves the list empty,
                    ' which is the same result as a receipt with no errors.
                    Dim probleme_json As ReceiptError = JsonConvert.DeserializeObject(Of ReceiptError)(IO.File.ReadAllText(fisier))
                    If Not probleme_json.success AndAlso probleme_json.errorMessages IsNot Nothing AndAlso probleme_json.errorMessages.Count > 0 Then
                        For Each problema As ReceiptErrorMessage In probleme_json.errorMessages
                            Dim problema_locala As New LinieCuProbleme
                            ' Example: message "X" with errorCode 5 gives "X (errNo: 5)".
                            ' NumarLinie stays 0 for problems read from JSON.
                            problema_locala.Continut = problema.message & " (errNo: " & problema.errorCode & ")"
                            probleme.Add(problema_locala)
                        Next
                    End If
                Catch ex As Exception
                End Try
            Else
                ' Blocks the calling thread for half a second before the text answer is read.
                System.Threading.Thread.Sleep(500)
                '''Citim toate liniile
                dateRaspuns = My.Computer.FileSystem.ReadAllText(fisier)
                '''Daca nu exista nimic in fisierul de raspuns bonul poate fi print-at - masina de scris fisc functioneaza cu formatul bonului dat.
                If String.IsNullOrEmpty(dateRaspuns) Then
                    Return probleme
                End If
                '''Template:  MA_FISC;OP_PRINCIPAL,1;ER;+RW_14
                '''Avem, pentru linia 6, eroarea RW_14 (Comanda necunoscuta / invalida / nepermisa)
                liniiFisier = dateRaspuns.Split(vbCrLf)
                Dim nr_linie As Integer = 1
                For Each linie As String In liniiFisier
                    If String.IsNullOrEmpty(linie) Then Continue For
                    If String.Compare(linie, vbLf, True) = 0 Then Continue For
                    '''Eroarea comanda cea mai frecvent
                    If linie.ToLower.Contains(",er;") = True Or linie.ToLower.Contains(",er-") = True Then
                        Dim ob As New LinieCuProbleme
                        ob.Continut = linie.Replace(vbLf, String.Empty)
                        ob.NumarLinie = nr_linie
                        probleme.Add(ob)
                    End If
                    nr_linie += 1
                Next
                ' The OK check runs only when no error line was found. It then reports every
                ' non-blank line that does not end in ;OK.
                If probleme.Count = 0 Then
                    nr_linie = 1
                    '''Verificam faptul ca orice linie este marcata cu ok.
                    '''Template linie:   MA_FISC;CUI;OP_PRINCIPAL,11234567;OK
                    '''Exemplu         : jurnal.log,MA_FISC;CUI;OP_PRINCIPAL,11234567;OK
                    For Each linie As String In liniiFisier
                        If String.IsNullOrEmpty(linie) Or String.Compare(linie, vbCrLf, True) = 0 Then
                            Continue For
                        End If
                        If String.Compare(linie, vbLf, True) = 0 Then Continue For
                        If Not linie.ToLower.EndsWith(";ok") Then
                            Dim ob As New LinieCuProbleme
                            ob.Continut = linie.Replace(vbLf, String.Empty)
                            ob.NumarLinie = nr_linie
                            probleme.Add(ob)
                        End If
                        nr_linie += 1
                    Next
                End If
            End If
        Catch ex As Exception
            probleme.Add(New LinieCuProbleme With {.Continut = ex.Message})
        Finally
            dateRaspuns = Nothing
            liniiFisier = Nothing
        End Try
        ' After an exception, the problems collected up to that point are returned, followed by a
        ' line with the exception's message.
        Return probleme
    End Function

    ''' <summary>
    ''' Daca exista o eroare critica din cauza careia driverul nu mai poate functiona - cu solutia afisata in system tray.
    ''' </summary>
    ''' <remarks>
    ''' Eroarea - endpoint Tichete:
    ''' "2022-01-28T13:36:34+02:00 ERR Failed at job-id=8000, file=0.txt error=\"Response: 500 Internal Server Error\" errNo=20100"
    ''' Eroarea in format JSON:
    ''' "2022-01-28T12:50:27+02:00 ERR ERROR_BON: {"error": "403 - forbidden"} {"bon" : {"device" : {"id" : "1234567890"}, "data" : "LLUwAw=="}}"
    ''' Nu este o eroare legata de casa, iar bonul poate fi printat:
    ''' "INF Message accepted and input queued to processing folder: bon"
    ''' O eroare tipica de casa care nu exista in fisierul JSON de eroare.
    ''' "INF SERIALTX ESC 0 L Imprimanta este OCUPATA! Urmatoarea incercare de tiparire va fi peste 2 secunde!\", // 20553"
    ''' </remarks>
    ''' <param name="notify">Notificarea investigata</param>
    ''' <param name="mesaj">Mesajul preluat din fisierul selectat</param>
    Public Sub AfisareMesajSystemTrayPentruEroareCasa(ByVal notify As NotifyIcon, ByVal mesaj As String)
        Dim info As String = ExtrageMesajEroareDinLogJson(mesaj)
        '''"Lipsa hartie! Va rugam schimbati rola! Urmatoarea incercare de tiparire va fi peste 5 secunde!"
        '''"Capacul este deschis! Urmatoarea incercare de tiparire va fi peste 5 secunde!"
        '''"Problema la extragerea informatiilor de identificare casa"
        If info.Contains("Lipsa hartie! Va rugam schimbati rola! Urmatoarea incercare de tiparire va fi peste 5 secunde!") Then
            '''Avertisment pentru utilizator.
            ShowBallonMessage(notify, "Printare oprita", info, 1000)
            Exit Sub
        End If
        If info.Contains("Capacul este deschis! Urmatoarea incercare de tiparire va fi peste 5 secunde!") Then
            '''Avertisment pentru utilizator.
            ShowBallonMessage(notify, "Printare oprita", info, 1000)
            Exit Sub
        End If
        If info.Contains("Problema la extragerea informatiilor de identificare casa") Then
            '''Avertisment pentru utilizator.
            ShowBallonMessage(notify, "Bonul nu poate fi printat", info, 1000)
            Exit Sub
        End If
        ' This check looks at the raw line, not at info. The JSON test needs the exact text
        ' "lvl":"error" with no spaces, and the log test needs a non-empty quoted error value. A
        ' line that matches none of the checks shows no balloon.
        If mesaj.Contains("""lvl"":""error""") OrElse Text.RegularExpressions.Regex.IsMatch(mesaj, "\berror=""[^""]+""") Then
            '''Erori fatale care nu opresc SYSTEM TRAY 
            ShowBallonMessage(notify, "Eroare driver TalraTor", info, 5000)
        End If
    End Sub

    ''' <summary>
    ''' Extrage mesajul citibil din linia de log a driverului. Liniile json sunt frecvent asa: <c>{"msg":"Formatul BONCOD32 nu este valid!","time":"2021-02-08T17:14:30+02:00","lvl":"warn"}</c>.
    ''' </summary>
    ''' <param name="linie">Linia de log, ca text</param>
    ''' <returns>Mesajul specific liniei de log</returns>
    Private Function ExtrageMesajEroareDinLogJson(ByVal linie As String) As String
        '''Procesare standard de linii log de eroare.
        Dim campEroare As String = ExtrageCampEroareDinLog(linie)
        ' A non-empty error field wins over msg, so for a JSON line carrying both, the balloon
        ' shows the error text.
        If Not String.IsNullOrEmpty(campEroare) Then Return campEroare
        ''' Vom incerca sa procesam linia.
        If String.IsNullOrEmpty(linie) OrElse Not linie.TrimStart.StartsWith("{") Then Return linie
        Try
            Dim jObj As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(linie)
            If jObj IsNot Nothing Then
                If jObj.ContainsKey("msg") AndAlso jObj("msg") IsNot Nothing Then
                    Dim msg As String = Convert.ToString(jObj("msg"))
                    If Not String.IsNullOrEmpty(msg) Then Return msg
                End If
            End If
        Catch ex As Exception
        End Try
        Return linie
    End Function

    ''' <summary>
    ''' Extrage mesajul de eroare dintr-o linie de log a driverului, inclusiv liniile in format JSON. De exemplu:
    ''' <c>{"bon":{"device":{"id":"123"},"data":"..."},"msg":"Error details","error":"Error details","time":"2025-03-17T08:04:31+02:00","lvl":"error"}</c>
    ''' <c>2022-07-29T15:50:17+03:00 ERR Failed at job-id=8000, file=tmp/files/talrator/2022072915/0.txt error="Response: 500 Internal Server Error" errNo=20100</c>
    ''' </summary>
    ''' <param name="linie">Linia de log, ca text</param>
    ''' <returns>Mesajul specific liniei de log</returns>
    Public Function ExtrageCampEroareDinLog(ByVal linie As String) As String
        If String.IsNullOrEmpty(linie) Then Return String.Empty
        If linie.TrimStart.StartsWith("{") Then
            Try
                Dim jObj As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(linie)
                ' An error key holding an empty string returns an empty string, which callers
                ' treat as no error.
                If jObj IsNot Nothing AndAlso jObj.ContainsKey("error") AndAlso jObj("error") IsNot Nothing Then
                    Return Convert.ToString(jObj("error"))
                End If
            Catch ex As Exception
            End Try
        End If
        '''Linii log obisnuite.
        Dim match As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(linie, "\berror=""([^""]*)""")
        If match.Success Then Return match.Groups(1).Value
        Return String.Empty
    End Function

    ''' <summary>
    ''' Scoate toate codurile ANSI
    ''' </summary>
    ''' <param name="input">Text de verificat</param>
    ''' <returns></returns>
    Public Function CurataCoduriAnsi(input As String) As String
        If String.IsNullOrEmpty(input) Then Return ""
        ' Only CSI sequences are removed: ESC and [, any bytes outside @ to ~, then one final byte
        ' from @ to ~. For example, ESC[31mERR ESC[0m becomes ERR. Other escape forms stay in
        ' place.
        Return Text.RegularExpressions.Regex.Replace(input, "\x1B\[[^@-~]*[@-~]", "")
    End Function

#Region "Loguri"
    ''' <summary>
    ''' Extrage un mesaj din liniile de log ale driverului. Atat formatul JSON cat si formatul CLI sunt suportate, de exemplu:
    ''' <c>{"bon":{"device":{"id":"123"},"data":"..."},"msg":"Error details","error":"Error details","time":"2025-03-17T08:04:31+02:00","lvl":"error"}</c>
    ''' <c>2022-07-29T15:50:17+03:00 ERR Failed at job-id=8000, file=tmp/files/talrator/2022072915/0.txt error="Response: 500 Internal Server Error" errNo=20100</c>
    ''' </summary>
    ''' <param name="linie">Linia curenta de log de procesat, ca text</param>
    ''' <param name="nivel">Returneaza nivelul liniei de log</param>
    ''' <returns>Mesajul liniei curente, intr-o forma prezentabila. Altfel, linia curatata de codurile ANSI.</returns>
    Public Function MesajDinLinieLog(linie As String, ByRef nivel As String) As String
        nivel = String.Empty
        Dim input As String = CurataCoduriAnsi(linie).Trim
        ' Empty or whitespace-only input returns an empty string, with nivel empty.
        If input.Length = 0 Then Return CurataCoduriAnsi(linie).Trim
        '''Format log JSON
        If input.StartsWith("{") Then
            Try
                Dim jObj As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(input)
                If jObj IsNot Nothing Then
                    ' JSON levels are shortened to the same three-letter codes as the text format,
                    ' so callers can compare both kinds of line against INF or DBG.
                    If jObj.ContainsKey("lvl") AndAlso jObj("lvl") IsNot Nothing Then nivel = NivelScurtLog(Convert.ToString(jObj("lvl")))
                    '''Cautam in msg
                    Dim msg As String = String.Empty
                    If jObj.ContainsKey("msg") AndAlso jObj("msg") IsNot Nothing Then msg = Convert.ToString(jObj("msg"))
                    If jObj.ContainsKey("error") AndAlso jObj("error") IsNot Nothing Then
                        ' With msg "Error details" and error "Error details" the result is "Error
                        ' details: Error details". With only an error field, the result starts
                        ' with ": ".
                        msg &= ": " & Convert.ToString(jObj("error"))
                    End If
                    If msg.Length > 0 Then Return msg
                End If
            Catch ex As Exception
            End Try
            ' Invalid JSON, or JSON without msg and error, falls back to the cleaned line. By then
            ' nivel may already be set.
            Return CurataCoduriAnsi(linie).Trim
        End If
        ' Matches a first token such as the timestamp, then an upper-case level code, then the
        ' message. Lower-case codes or other levels do not match, and nivel stays empty.
        Dim match As Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(input, "^\S+\s+(DBG|INF|WRN|ERR|FTL|PNC)\s+(.*)$")
        If Not match.Success Then Return CurataCoduriAnsi(linie).Trim
        nivel = match.Groups(1).Value
        Dim mesaj As String = match.Groups(2).Value
        Dim eroareLog As String = ExtrageCampEroareDinLog(mesaj)
        ' The leading space is required. When error= starts the message, index is -1 and the
        ' message comes back whole. Example: Failed at job-id=8000, file=0.txt error="Response:
        ' 500 Internal Server Error" errNo=20100 becomes Failed at job-id=8000, file=0.txt:
        ' Response: 500 Internal Server Error, and the errNo part is dropped.
        Dim index As Integer = mesaj.IndexOf(" error=")
        If eroareLog.Length > 0 AndAlso index >= 0 Then
            mesaj = mesaj.Substring(0, index).Trim() & ": " & eroareLog
        End If
        Return mesaj
    End Function

    Private Function NivelScurtLog(nivel As String) As String
        Select Case nivel.ToLower
            Case "debug"
                Return "DBG"
            Case "info"
                Return "INF"
            Case "warn"
                Return "WRN"
            Case "error"
                Return "ERR"
            Case "fatal"
                Return "FTL"
            Case Else
                ' Unknown levels pass through upper-cased, so "panic" becomes "PANIC", not "PNC".
                Return nivel.ToUpper
        End Select
    End Function
    ''' <summary>
    ''' Mesaj afisat in UI pentru o comanda efectuata din submeniul Manual.
    ''' Selecteaza intai liniile de eroare care nu au nivel INF sau DBG. Daca lipsesc, foloseste liniile de continut curatate.
    ''' </summary>
    ''' <param name="rezultat">Rezultatul efectuarii ultimei comenzi.</param>
    ''' <returns>Mesajele comenzii, cate unul pe linie</returns>
    Public Function MesajEroareComanda(ByVal rezultat As StatusExecutie) As String
        Dim lista As New List(Of String)
        If rezultat.Erori IsNot Nothing Then
            For Each linie As String In rezultat.Erori
                Dim nivel As String = String.Empty
                Dim mesaj As String = MesajDinLinieLog(linie, nivel)
                ' Only INF and DBG lines are dropped. A line whose level could not be read keeps
                ' an empty nivel and is shown.
                If mesaj.Length = 0 OrElse nivel = "INF" OrElse nivel = "DBG" Then Continue For
                lista.Add(mesaj)
            Next
        End If
        If lista.Count = 0 AndAlso rezultat.Continut IsNot Nothing Then
            For Each linie As String In rezultat.Continut
                Dim mesaj As String = CurataCoduriAnsi(linie).Trim
                ' The trial warning is skipped only when a trimmed line equals the constant
                ' exactly.
                If mesaj.Length = 0 OrElse mesaj = AvertismentTrialFaraCloud Then Continue For
                lista.Add(mesaj)
            Next
        End If
        ' Example: exit code 1 with no usable lines gives "Driverul s-a oprit cu codul 1."
        If lista.Count = 0 Then Return "Driverul s-a oprit cu codul " & rezultat.CodIesire & "."
        Return String.Join(vbCrLf, lista.ToArray)
    End Function

    ''' <summary>
    ''' Verifica daca in rezultatul curent exista un mesaj care incepe cu o anumita valoare.
    ''' </summary>
    ''' <param name="linii">Rezultatul cautat</param>
    ''' <param name="inceput">Mesajul care trebuie sa inceapa linia cautata</param>
    ''' <returns>True - daca mesajul exista / False daca nu exista</returns>
    Public Function ContineLinia(ByVal linii As List(Of String), ByVal inceput As String) As Boolean
        If linii Is Nothing Then Return False
        For Each linie In linii
            If String.IsNullOrEmpty(linie) Then Continue For
            ' The comparison is case-sensitive and runs after ANSI codes and surrounding spaces
            ' are removed.
            If CurataCoduriAnsi(linie).Trim.StartsWith(inceput, StringComparison.Ordinal) Then Return True
        Next
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Închide procesul trimițând CTRL + C în consola acestuia.
    ''' </summary>
    Public Function OpresteCuCtrlC(ByVal proces As Process) As Boolean
        ' A process can be attached to only one console, and AttachConsole fails while one is
        ' already attached, so any current console is released first.
        FreeConsole()
        ' This fails when the driver has no console or has already exited. The function then
        ' returns False without sending anything.
        Dim amConectatLaConsola As Boolean = AttachConsole(CUInt(proces.Id))
        If Not amConectatLaConsola Then Return False
        Try
            '''Dezactivam CTRL + C pentru procesul nostru, nu vrem sa moara.
            SetConsoleCtrlHandler(IntPtr.Zero, True)
            ' Process group 0 sends the event to every process attached to the console, so both
            ' the driver and this process receive it.
            Dim amTrimisCommand As Boolean = GenerateConsoleCtrlEvent(CTRL_C_EVENT, 0)
            If Not amTrimisCommand Then Return False
            ' Returns True once the driver exits within 75 seconds, and False if it is still
            ' running after that.
            Return AsteaptaIesirea(proces, TimeSpan.FromSeconds(SecundeAsteptareOprire))
        Finally
            ' Detach first, so this process is no longer on the driver's console when it stops
            ' ignoring CTRL+C.
            FreeConsole()
            '''Restauram functionalitatea default a CTRL + C imediat dupa ce am terminat treaba.
            SetConsoleCtrlHandler(IntPtr.Zero, False)
        End Try
    End Function

    ''' <summary>
    ''' În WinForms fiecare control UI are un mesaj <c>WM_SETREDRAW</c>; punând pe <c>FALSE</c> (<c>0</c>) mesajul dezactivăm (re)desenarea
    ''' controlului, pentru ca apoi să o reactivăm punând mesajul pe <c>TRUE</c> (<c>1</c>). Astfel, cât timp desenarea controlului e inactivă,
    ''' proprietățile schimbate programatic nu sunt automat puse în UI.
    ''' </summary>
    ''' <remarks>
    ''' Prin asta putem evita scăderea perceptibilă a performanței atunci când modificăm în bloc multe proprietăți ale unor elemente
    ''' ale interfeței utilizator (redesenăm doar la final, când avem modificate toate proprietățile în cauză).
    ''' <br/>
    ''' Prin apelarea metodei cu <c>False</c> se invalidează (forțează redesenarea) controlului ca să nu rămână pixeli
    ''' reminiscenți pe ecran.
    ''' </remarks>
    ''' <param name="control">Controlul care trebuie "blocat temporar" (blocarea redesenării lui)</param>
    ''' <param name="oprit"><c>True</c> - dacă vrem să blocăm acum redesenarea controlului / <c>False</c> - dacă vrem să o reactivăm</param>
    Public Sub OpresteRedesenarea(ByVal control As Control, ByVal oprit As Boolean)
        If oprit Then
            ' wParam 0 turns drawing off. Every call with True needs a matching call with False,
            ' or the control stays frozen. Reading Handle creates the window handle if it does not
            ' exist yet.
            SendMessage(control.Handle, WM_SETREDRAW, IntPtr.Zero, IntPtr.Zero)
        Else
            SendMessage(control.Handle, WM_SETREDRAW, New IntPtr(1), IntPtr.Zero)
            ' Invalidate forces a repaint, so changes made while drawing was off appear on screen.
            control.Invalidate()
        End If
    End Sub

    Private Function AsteaptaIesirea(ByVal proces As Process, ByVal timpMaxim As TimeSpan) As Boolean
        Dim oraStop As DateTime = DateTime.Now.Add(timpMaxim)
        While DateTime.Now < oraStop
            '''Verifica starea procesului fara sa blocheze UI.
            If proces.WaitForExit(100) Then Return True
            ' DoEvents handles pending UI messages during the wait, so event handlers, including
            ' the one that started this stop, can run again before this returns.
            Application.DoEvents()
        End While
        '''Timpul maxim a expirat; raportam daca procesul s-a oprit intre timp.
        Return proces.HasExited
    End Function

    Public Sub ShowBallonMessage(ByRef notify As NotifyIcon, title As String, message As String, Optional timeout As Integer = 10000)
        ' Makes the tray icon visible as a side effect. Every balloon uses the Error icon.
        notify.Visible = True
        notify.BalloonTipIcon = ToolTipIcon.Error
        notify.BalloonTipTitle = title
        notify.BalloonTipText = message
        notify.ShowBalloonTip(timeout)
    End Sub

#Region "System"
    Public Function GetSerialPortNames() As List(Of String)
        Dim lista As New List(Of String)
        ' The list follows the order the system reports and is empty when there is no serial port.
        For Each port_name As String In My.Computer.Ports.SerialPortNames
            lista.Add(port_name)
        Next
        Return lista
    End Function
#End Region

    ''' <summary>
    ''' Daca nu este specificata o cale se va folosi folder-ul aplicatiei: pentru folder-ul aplicatiei <c>C:\TalraTor</c> si nume fisier <c>license.txt</c>:
    ''' <example>
    ''' - Daca nu exista folder concatenat: C:\TalraTor\license.txt</example>
    ''' <example>
    ''' - Daca exista folder concatenat: C:\Keys\license.txt</example>
    ''' </summary>
    ''' <param name="dir">Calea ce trebuie testata</param>
    ''' <returns></returns>
    Public Function CaleDirector(ByVal dir As String) As String
        ' Only a backslash marks a path. "license.txt" or "keys/license.txt" is combined with the
        ' startup folder, while "keys\license.txt" is returned unchanged and later resolves
        ' against the current directory. Null input throws.
        If Not dir.Contains("\") Then Return IO.Path.Combine(Application.StartupPath, dir)
        Return dir
    End Function

    ''' <summary>
    ''' Proceseaza informatiile primite de la driver in urma comenzii de status.
    ''' </summary>
    ''' <param name="statusPrimit">Ce s-a primit de la driverul TalraTor in urma comenzii -c status</param>
    ''' <returns></returns>
    Public Function ProcesareStatusPrimit(ByVal statusPrimit As List(Of String)) As ResponseStatusWithErrorMessage
        ' Null or empty input yields neither device data nor an error message.
        If statusPrimit Is Nothing OrElse statusPrimit.Count = 0 Then Return New ResponseStatusWithErrorMessage(Nothing, Nothing)
        ' The prefix test is case-insensitive. Any other first line is treated as an error
        ' message, and all lines are joined into it, each followed by CRLF.
        If Not statusPrimit(0).ToLower.StartsWith("informatii echipament") Then
            Dim content As String = String.Empty
            For Each it In statusPrimit
                content &= it & vbCrLf
            Next
            Return New ResponseStatusWithErrorMessage(Nothing, content)
        Else
            Dim cote_tva, unitati_masura As New List(Of String)
            Dim info_casa As New StatusDevice
            For Each linie As String In statusPrimit
                ' Each label is matched case-insensitively at the start of the line. The value is
                ' lower-cased to remove the label and then upper-cased, so "Nume: Casa 1" gives
                ' "CASA 1".
                If linie.ToLower.StartsWith("nume") Then
                    info_casa.Nume = linie.ToLower.Replace("nume:", "").ToUpper.Trim
                End If
                If linie.ToLower.StartsWith("numar serial") Then
                    info_casa.NumarSerial = linie.ToLower.Replace("numar serial:", "").ToUpper.Trim
                End If
                If linie.ToLower.StartsWith("firmware revision") Then
                    info_casa.FirmwareVersion = linie.ToLower.Replace("firmware revision:", "").ToUpper.Trim
                End If
                If linie.ToLower.StartsWith("data curenta") Then
                    info_casa.DataCurentaEchipament = linie.ToLower.Replace("data curenta:", "").ToUpper.Trim
                End If
                If linie.ToLower.StartsWith("raport z necesar") Then
                    info_casa.RaportZNecesar = linie.ToLower.Replace("raport z necesar:", "").ToUpper.Trim
                End If
                If linie.ToLower.StartsWith("mod ecr") Then
                    ' Unlike the other fields, this one keeps the original case, and the label is
                    ' removed only when written exactly as Mod ECR:.
                    info_casa.ModEcr = linie.Replace("Mod ECR:", "").Trim
                End If
                If linie.ToLower.StartsWith("viteza comunicatie") Then
                    info_casa.VitezaComunicatie = linie.ToLower.Replace("viteza comunicatie:", "").ToUpper.Trim
                End If
                If linie.ToLower.StartsWith("fiscalizat") Then
                    info_casa.Fiscalizat = linie.ToLower.Replace("fiscalizat:", "").ToUpper.Trim
                End If
                If linie.ToLower.StartsWith("numar fiscal") Then
                    info_casa.NumarFiscal = linie.ToLower.Replace("numar fiscal:", "").ToUpper.Trim
                End If
                If linie.ToLower.StartsWith("cif") Then
                    info_casa.CodFiscal = linie.ToLower.Replace("cif:", "").ToUpper.Trim
                End If
                If linie.ToLower.StartsWith("antet linia 1") Then
                    info_casa.AntetLinia1 = linie.ToLower.Replace("antet linia 1:", "").ToUpper.Trim
                End If
                If linie.ToLower.StartsWith("antet linia 2") Then
                    info_casa.AntetLinia2 = linie.ToLower.Replace("antet linia 2:", "").ToUpper.Trim
                End If
                ' Raw "pozitia" lines containing % go to CoteTva, and all other "pozitia" lines go
                ' to UnitatiMasura.
                If linie.ToLower.StartsWith("pozitia") And linie.ToLower.Contains("%") Then cote_tva.Add(linie)
                If linie.ToLower.StartsWith("pozitia") And Not linie.ToLower.Contains("%") Then unitati_masura.Add(linie)
                If linie.ToLower.StartsWith("versiune driver") Then
                    Dim driver_version As String = linie.ToLower.Replace("versiune driver:", "").ToUpper.Trim
                    ' Only the text before the first slash is kept, so "A / B" gives "A".
                    If driver_version.Contains("/") Then driver_version = driver_version.Substring(0, driver_version.IndexOf("/")).Trim
                    info_casa.VersiuneDriver = driver_version
                End If
                ' These three fields are cut from the original line by label length, so they keep
                ' their case.
                If linie.ToLower.StartsWith("tip licenta:") Then
                    info_casa.LicentaTip = linie.Substring("tip licenta:".Length).Trim
                End If
                If linie.ToLower.StartsWith("data expirare:") Then
                    info_casa.LicentaExpirare = linie.Substring("data expirare:".Length).Trim
                End If
                If linie.ToLower.StartsWith("cloud inclus in licenta:") Then
                    info_casa.LicentaCloud = linie.Substring("cloud inclus in licenta:".Length).Trim
                End If
            Next
            info_casa.CoteTva = cote_tva
            info_casa.UnitatiMasura = unitati_masura
            Return New ResponseStatusWithErrorMessage(info_casa, Nothing)
        End If
    End Function
End Module

''' <summary>
''' Informatiile de licenta afisate de TalraTor in Manager.
''' </summary>
Public Class InformatiiLicenta
    ''' <summary>
    ''' Tipul licentei raportat de driver prin status sau AFISARE_LICENTA.
    ''' </summary>
    Public Property Tip As TipLicenta = TipLicenta.Neconfigurata
    ''' <summary>
    ''' Daca licenta include functionalitate Cloud.
    ''' </summary>
    Public Property IncludeCloud As Boolean = False
    ''' <summary>
    ''' Data expirarii unei licente trial sau anuale; <c>Date.MinValue</c> daca driverul nu a raportat data.
    ''' </summary>
    Public Property Expirare As Date = Date.MinValue

    ''' <summary>
    ''' Daca licenta are perioada si data de expirare.
    ''' </summary>
    Public ReadOnly Property ArePerioada As Boolean
        Get
            Return Tip = TipLicenta.Trial OrElse Tip = TipLicenta.Anuala
        End Get
    End Property

    ''' <summary>
    ''' Daca licenta este valida: permanenta, sau cu perioada care nu a expirat.
    ''' </summary>
    Public ReadOnly Property EsteValida As Boolean
        Get
            If Tip = TipLicenta.Permanenta Then Return True
            ' Neconfigurata and TemporaraNecunoscuta are never valid.
            If Not ArePerioada Then Return False
            ' A period licence with no reported expiry date counts as valid. The comparison uses
            ' local time.
            Return Expirare = Date.MinValue OrElse Expirare > Date.Now
        End Get
    End Property

    ''' <summary>
    ''' Citeste informatiile de licenta din output-ul de status sau din raspunsul complet al comenzii AFISARE_LICENTA.
    ''' </summary>
    Public Shared Function Citeste(licenta As String) As InformatiiLicenta
        Dim rezultat As New InformatiiLicenta
        If licenta Is Nothing Then Return rezultat
        licenta = licenta.Trim
        ' Empty text, or text containing the site address, leaves the type as Neconfigurata.
        If licenta.Length = 0 OrElse licenta.Contains("www.talrator.example") Then Return rezultat
        ' Text with no dot is taken as a permanent licence.
        If Not licenta.Contains(".") Then
            rezultat.Tip = TipLicenta.Permanenta
            Return rezultat
        End If

        rezultat.Tip = TipLicenta.TemporaraNecunoscuta
        Dim parts() As String = licenta.Split("."c)
        ' Anything other than exactly two dot-separated parts stays TemporaraNecunoscuta.
        If parts.Length <> 2 Then Return rezultat
        Try
            ' FromBase64String accepts only the standard alphabet with padding. Other encodings
            ' throw and end in TemporaraNecunoscuta.
            Dim payloadJson As String = Text.Encoding.UTF8.GetString(Convert.FromBase64String(parts(0).Trim()))
            Dim payload As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(payloadJson)
            If payload Is Nothing Then Return rezultat
            ' Once the payload parses, Trial is the default, and is_annual_licence changes it to
            ' Anuala.
            rezultat.Tip = TipLicenta.Trial
            If CitesteBool(payload, "is_annual_licence") Then rezultat.Tip = TipLicenta.Anuala
            rezultat.IncludeCloud = CitesteBool(payload, "is_cloud_licence")
            If payload.ContainsKey("expirare") AndAlso payload("expirare") IsNot Nothing Then
                Dim expirare As Date
                ' Only the exact pattern yyyy-MM-dd HH:mm:ss is accepted. Any other format leaves
                ' Expirare at MinValue, which EsteValida treats as not expired.
                If Date.TryParseExact(Convert.ToString(payload("expirare")), "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, expirare) Then
                    rezultat.Expirare = expirare
                End If
            End If
        Catch ex As Exception
            rezultat.Tip = TipLicenta.TemporaraNecunoscuta
        End Try
        Return rezultat
    End Function

    Private Shared Function CitesteBool(payload As Dictionary(Of String, Object), cheie As String) As Boolean
        If Not payload.ContainsKey(cheie) OrElse payload(cheie) Is Nothing Then Return False
        Try
            ' Booleans and "true"/"false" strings convert directly. JSON integers arrive as Int64,
            ' so any non-zero number gives True. A string such as "1" throws and gives False.
            Return Convert.ToBoolean(payload(cheie))
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Descriere scurta, afisabila in MsgBox.
    ''' </summary>
    Public Function Descriere() As String
        ' Trial and Anuala fall through to the text built below.
        Select Case Tip
            Case TipLicenta.Neconfigurata
                Return "Licenta neconfigurata"
            Case TipLicenta.Permanenta
                Return "Licenta permanenta"
            Case TipLicenta.TemporaraNecunoscuta
                Return "Licenta temporara necunoscuta"
        End Select
        Dim rezultat As String = "Licenta trial"
        If Tip = TipLicenta.Anuala Then rezultat = "Licenta anuala"
        If IncludeCloud Then
            rezultat &= " cu Cloud"
        Else
            rezultat &= " fara Cloud"
        End If
        ' Example: an annual licence with Cloud gives "Licenta anuala cu Cloud, expira la "
        ' followed by the date as dd.MM.yyyy. Past dates use "expirata la" instead.
        If Expirare <> Date.MinValue Then
            If Expirare > Date.Now Then
                rezultat &= ", expira la " & Expirare.ToString("dd.MM.yyyy")
            Else
                rezultat &= ", expirata la " & Expirare.ToString("dd.MM.yyyy")
            End If
        End If
        Return rezultat
    End Function
End Class

''' <summary>
''' Tip simplificat pentru o linie de bon care contine o eroare raportata in fisierul <c>date_raspuns.txt</c>. Altfel, daca o comanda returneaza <c>OK</c> nu exista mesaj propagat in fisier.
''' </summary>
Public Class LinieCuProbleme
    ''' <summary>
    ''' Numarul liniei de bon cu probleme
    ''' </summary>
    Public Property NumarLinie As Integer
    ''' <summary>
    ''' Continutul problemei
    ''' </summary>
    Public Property Continut As String
End Class
