''' <summary>
''' Checks the system helpers against a real process and against the system. The driver is started
''' without a command, and once it has logged that it started, OpresteCuCtrlC must end it with exit
''' code 0. The serial port list must equal SerialPort.GetPortNames.
''' </summary>
Public Class SistemTests
    <Fact>
    Public Sub OprireDriverOpresteDriverulRezidentCuCtrlC()
        Dim jurnal = IO.Path.Combine(Driver.Pregateste(), "talrator.log")
        Using proces = Process.Start(New ProcessStartInfo(TalraTor.NumeFisierDriver) With {.UseShellExecute = False})
            Driver.Asteapta(Function() IO.File.Exists(jurnal) AndAlso IO.File.ReadAllText(jurnal).Contains("Driverul a pornit"))
            ' Matching on the PID keeps any other driver process running on the machine out of the
            ' test.
            Dim driverul = Process.GetProcessesByName(TalraTor.NumeProcesDriver).FirstOrDefault(Function(p) p.Id = proces.Id)
            Assert.NotNull(driverul)

            Assert.True(TalraTor.OpresteCuCtrlC(driverul))
            Assert.True(proces.WaitForExit(5000))
            Assert.Equal(0, proces.ExitCode)
            Assert.Contains("Driverul s-a oprit la CTRL+C", IO.File.ReadAllText(jurnal))
            ' A driver that has ended has no console to attach to.
            Assert.False(TalraTor.OpresteCuCtrlC(driverul))
        End Using
    End Sub

    <Fact>
    Public Sub PorturileSerialeSuntCeleAleSistemului()
        Assert.Equal(IO.Ports.SerialPort.GetPortNames(), TalraTor.GetSerialPortNames())
    End Sub
End Class
