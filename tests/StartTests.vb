Imports Newtonsoft.Json

''' <summary>
''' Loads Newtonsoft.Json from the executable's resources and checks that it can be looked up by the
''' same full name as the referenced assembly.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub NewtonsoftJsonEsteServitDinResurseleLuiWelnoRix()
        EmbeddedAssembly.LoadAssembly("WelnoRix.Newtonsoft.Json.dll", "Newtonsoft.Json.dll")
        ' Resursa COM care lipseste este ignorata, iar pornirea continua.
        EmbeddedAssembly.LoadAssembly("WelnoRix.Interop.IWshRuntimeLibrary.dll", "Interop.IWshRuntimeLibrary.dll")

        Dim biblioteca = EmbeddedAssembly.GetAssembly(GetType(JsonConvert).Assembly.FullName)
        Assert.NotNull(biblioteca)
        Assert.NotNull(biblioteca.GetType("Newtonsoft.Json.JsonConvert"))
        ' A resource that is not in the executable stores nothing, so looking it up gives Nothing.
        Assert.Null(EmbeddedAssembly.GetAssembly("Interop.IWshRuntimeLibrary, Version=1.0.0.0, Culture=neutral, PublicKeyToken=null"))
    End Sub
End Class
