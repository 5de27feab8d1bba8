' Runs an external driver program from the application's startup folder on a BackgroundWorker
' thread, passing it the argument string given to the constructor, and collects its standard
' output and standard error line by line. Each non-empty line is reported as progress and handled
' on the caller's thread. When the process ends, a StatusExecutie holding the exit code, the
' output lines and the cleaned error lines goes to whichever completion callback
' SendCommandToDevice received. Each instance runs one command only, because completion discards
' the worker.
Imports System.ComponentModel
Imports System.Text

Public Class TalraTorCommand
    ''' <summary>
    ''' Set to Nothing when the run completes, which is what makes each instance single-use.
    ''' </summary>
    Private WithEvents bwComanda As BackgroundWorker
    Private notify As NotifyIcon
    Private params As String
    Private outputLine As RaspunsLinieComanda
    ''' <summary>
    ''' When outputLine is Nothing, progress lines go only to the tray notification.
    ''' </summary>
    Public Sub New(params As String, ByRef notify As NotifyIcon, Optional outputLine As RaspunsLinieComanda = Nothing)
        Me.params = params
        Me.notify = notify
        Me.outputLine = outputLine

        bwComanda = New BackgroundWorker()
        bwComanda.WorkerReportsProgress = True
        ' WorkerReportsProgress must be True, or the ReportProgress calls in DoWork would throw
        ' InvalidOperationException.
        bwComanda.WorkerSupportsCancellation = False
    End Sub

    Public Sub SendCommandToDevice(ev As RaspunsComanda)
        ' A second call while a command is running, or after it has finished, is ignored, and its
        ' callback never fires.
        If bwComanda Is Nothing OrElse bwComanda.IsBusy Then
            Exit Sub
        End If

        Dim prm As New ThParam()
        prm.Params = params
        prm.raspuns = ev
        bwComanda.RunWorkerAsync(prm)
    End Sub
    ''' <summary>
    ''' Works like the other overload, but on completion the callback receives the whole
    ''' StatusExecutie, including exit code and errors, instead of just the output lines.
    ''' </summary>
    Public Sub SendCommandToDevice(ev As RaspunsComandaComplet)
        If bwComanda Is Nothing OrElse bwComanda.IsBusy Then
            Exit Sub
        End If

        Dim prm As New ThParam()
        prm.Params = params
        prm.raspunsComplet = ev
        bwComanda.RunWorkerAsync(prm)
    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread, so lines leave through ReportProgress and the result through
    ''' e.Result rather than touching UI objects directly.
    ''' </summary>
    Private Sub bwComanda_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles bwComanda.DoWork
        Dim status = New StatusExecutie()
        status.Succes = True
        Dim prm = TryCast(e.Argument, ThParam)
        ' Both overloads always pass a ThParam, so this branch only turns an unexpected argument
        ' into a failed status instead of an exception.
        If prm Is Nothing Then
            status.Succes = False
            status.Continut = New List(Of String)(New String() {"Nu au fost primite informatiile de param"})
            e.Result = status
            Exit Sub
        End If

        ' The delegates travel inside the result, so RunWorkerCompleted can choose between them
        ' without reading fields.
        status.DelegateFunction = prm.raspuns
        status.DelegateComplet = prm.raspunsComplet

        Try
            Dim filename = IO.Path.Combine(Application.StartupPath, TalraTor.NumeFisierDriver)
            Dim proc = New Process()
            proc.StartInfo.WorkingDirectory = Application.StartupPath
            proc.StartInfo.FileName = filename
            proc.StartInfo.Arguments = prm.Params
            ' UseShellExecute must be False for stream redirection to be allowed.
            proc.StartInfo.UseShellExecute = False
            proc.StartInfo.RedirectStandardOutput = True
            proc.StartInfo.RedirectStandardError = True
            proc.StartInfo.StandardOutputEncoding = Encoding.UTF8
            proc.StartInfo.StandardErrorEncoding = Encoding.UTF8
            proc.StartInfo.CreateNoWindow = True
            Dim outputLines = New List(Of String)
            Dim erori = New List(Of String)
            Dim outputWaitHandle = New Threading.ManualResetEvent(initialState:=False)
            Dim errorWaitHandle = New Threading.ManualResetEvent(initialState:=False)
            ' Runs on another thread for each line. A Nothing Data marks end of stream and
            ' releases the wait handle. Empty lines are dropped entirely, neither stored nor
            ' reported.
            Dim outputHandler As DataReceivedEventHandler = Sub(processSender, args)
                                                                If args.Data Is Nothing Then
                                                                    outputWaitHandle.Set()
                                                                    Return
                                                                End If

                                                                If String.IsNullOrEmpty(args.Data) Then
                                                                    Return
                                                                End If

                                                                ' The lock is needed because the handlers write
                                                                ' while DoWork later copies the list.
                                                                SyncLock outputLines
                                                                    outputLines.Add(args.Data)
                                                                End SyncLock

                                                                bwComanda.ReportProgress(0, New LinieIesireComanda(args.Data, False))
                                                            End Sub
            Dim errorHandler As DataReceivedEventHandler = Sub(processSender, args)
                                                               If args.Data Is Nothing Then
                                                                   errorWaitHandle.Set()
                                                                   Return
                                                               End If

                                                               If String.IsNullOrEmpty(args.Data) Then
                                                                   Return
                                                               End If
                                                               SyncLock erori
                                                                   ' The stored error passes through
                                                                   ' TalraTor.CurataCoduriAnsi, while progress gets the
                                                                   ' raw line.
                                                                   erori.Add(TalraTor.CurataCoduriAnsi(args.Data))
                                                               End SyncLock
                                                               bwComanda.ReportProgress(0, New LinieIesireComanda(args.Data, True))
                                                           End Sub
            AddHandler proc.OutputDataReceived, outputHandler
            AddHandler proc.ErrorDataReceived, errorHandler
            proc.Start()
            proc.BeginOutputReadLine()
            proc.BeginErrorReadLine()
            ' WaitForExit can return before the last asynchronous lines are delivered, so both
            ' end-of-stream handles are awaited too; without them trailing lines could be missing
            ' from Continut and Erori.
            proc.WaitForExit()
            outputWaitHandle.WaitOne()
            errorWaitHandle.WaitOne()
            outputWaitHandle.Close()
            errorWaitHandle.Close()
            RemoveHandler proc.OutputDataReceived, outputHandler
            RemoveHandler proc.ErrorDataReceived, errorHandler

            ' Succes stays True for any nonzero exit code, so callers must check CodIesire.
            ' ExitCode must be read before Close releases the process.
            status.CodIesire = proc.ExitCode
            proc.Close()

            SyncLock outputLines
                ' The status gets copies, not the lists the handlers wrote to.
                status.Continut = New List(Of String)(outputLines)
            End SyncLock
            SyncLock erori
                status.Erori = New List(Of String)(erori)
            End SyncLock
        Catch ex As Exception
            ' Any exception, for example Start failing because the driver file is missing, gives
            ' exit code -1 and the message as the only output line and the only error line, and
            ' also reports it as an error progress line.
            status.Succes = False
            status.CodIesire = -1
            status.Continut = New List(Of String)(New String() {ex.Message})
            status.Erori = New List(Of String)(New String() {ex.Message})
            bwComanda.ReportProgress(0, New LinieIesireComanda(ex.Message, True))
        End Try

        e.Result = status
    End Sub

    Private Sub bwComanda_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles bwComanda.ProgressChanged
        ' Progress that does not carry a LinieIesireComanda is ignored.
        Dim linie = TryCast(e.UserState, LinieIesireComanda)
        If linie Is Nothing Then
            Exit Sub
        End If
        ' Every non-empty output line goes here, not only error lines. It runs on the caller's
        ' thread, the only one on which Mono draws the balloon.
        If Not linie.EsteEroare Then TalraTor.AfisareMesajSystemTrayPentruEroareCasa(notify, linie.Text)
        If outputLine Is Nothing Then
            Exit Sub
        End If

        outputLine.Invoke(linie.Text, linie.EsteEroare)

    End Sub

    Private Sub bwComanda_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bwComanda.RunWorkerCompleted
        ' The worker is cleared before the callbacks run, so a callback that calls
        ' SendCommandToDevice again on this instance is ignored.
        bwComanda = Nothing
        Dim status = TryCast(e.Result, StatusExecutie)
        If status Is Nothing Then
            Exit Sub
        End If

        ' Each overload fills only one delegate. DelegateFunction receives only the output lines:
        ' a driver printing "A", an empty line and "B" yields a two-item list, "A" and "B".
        If Not status.DelegateComplet Is Nothing Then
            status.DelegateComplet.Invoke(status)
        ElseIf Not status.DelegateFunction Is Nothing Then
            status.DelegateFunction.Invoke(status.Continut)
        End If
    End Sub

End Class

''' <summary>
''' Carries one line and whether it came from standard error, passed as the user state of
''' ReportProgress.
''' </summary>
Friend Class LinieIesireComanda
    Public Sub New(text As String, esteEroare As Boolean)
        Me.Text = text
        Me.EsteEroare = esteEroare
    End Sub
    Public Property Text As String
    Public Property EsteEroare As Boolean
End Class

''' <summary>
''' Argument passed to RunWorkerAsync; each SendCommandToDevice call fills exactly one of the two
''' callbacks.
''' </summary>
Public Class ThParam
    Public Property Params As String
    Public Property raspuns As RaspunsComanda
    Public Property raspunsComplet As RaspunsComandaComplet
End Class
