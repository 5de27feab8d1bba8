Imports System.Threading

' The tests change TalraTor's shared settings, such as NumeFisierDriver, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs commands through TalraTorCommand, as the main window does, on the driver stand-in
''' (stubs/talrator.exe) copied into a new folder with the device data given.
''' </summary>
Friend Module Driver
    Friend Const DateEchipament As String = "nume=Casa test" & vbLf & "numar_serial=ts0001" & vbLf & "mod_ecr=Conectat la PC" & vbLf &
        "cota_tva=A 19.00%" & vbLf & "cota_tva=B 9.00%" & vbLf & "unitate=BUC" & vbLf & "tip_licenta=Neconfigurata" & vbLf

    ''' <summary>
    ''' A new folder holding the driver stand-in and, unless datele is Nothing, its device data; NumeFisierDriver points at it.
    ''' </summary>
    Friend Function Pregateste(Optional datele As String = DateEchipament) As String
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "welnorix-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Dim driver = IO.Path.Combine(folder, "talrator.exe")
        IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "talrator.exe"), driver)
        If datele IsNot Nothing Then IO.File.WriteAllText(IO.Path.Combine(folder, "echipament.txt"), datele)
        TalraTor.NumeFisierDriver = driver
        ' The command's callbacks come back on this thread, as they do on the window's.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Return folder
    End Function

    Friend Function Ruleaza(params As String, notify As NotifyIcon) As StatusExecutie
        Dim rezultat As StatusExecutie = Nothing
        Call New TalraTorCommand(params, notify).SendCommandToDevice(New RaspunsComandaComplet(Sub(r) rezultat = r))
        Asteapta(Function() rezultat IsNot Nothing)
        Return rezultat
    End Function

    Friend Sub Asteapta(gata As Func(Of Boolean))
        Dim limita = DateTime.Now.AddSeconds(20)
        While Not gata() AndAlso DateTime.Now < limita
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Assert.True(gata(), "The driver did not answer in time")
    End Sub
End Module
