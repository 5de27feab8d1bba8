''' <summary>
''' On load, shows the executing assembly's version in lblVersion, keeping only its first three
''' parts.
''' </summary>
Public Class SplashScreen

    Private Sub SplashScreen_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim ver = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version
        lblVersion.Text = "versiunea " & ver.Major.ToString & "." & ver.Minor.ToString & "." & ver.Build
    End Sub
End Class
