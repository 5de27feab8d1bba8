Imports System.Reflection

''' <summary>
''' Bibliotecile incluse ca resurse in WelnoRix.exe, incarcate la pornire si servite prin AppDomain.AssemblyResolve.
''' </summary>
Public Class EmbeddedAssembly
    Private Shared ReadOnly incarcate As New Dictionary(Of String, Assembly)

    ''' <summary>
    ''' Incarca biblioteca din resursa data si o pastreaza. O resursa care nu este inclusa in exe este ignorata.
    ''' </summary>
    ''' <param name="resourceName">Numele resursei, de ex. WelnoRix.Newtonsoft.Json.dll</param>
    ''' <param name="fileName">Numele fisierului bibliotecii, de ex. Newtonsoft.Json.dll</param>
    Public Shared Sub LoadAssembly(resourceName As String, fileName As String)
        Using stream As IO.Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(resourceName)
            If stream Is Nothing Then Exit Sub
            Dim date_dll(CInt(stream.Length) - 1) As Byte
            stream.Read(date_dll, 0, date_dll.Length)
            Dim biblioteca As Assembly = Assembly.Load(date_dll)
            SyncLock incarcate
                incarcate(biblioteca.FullName) = biblioteca
            End SyncLock
        End Using
    End Sub

    ''' <summary>
    ''' Biblioteca incarcata cu numele complet dat; Nothing daca nu a fost incarcata.
    ''' </summary>
    Public Shared Function GetAssembly(assemblyFullName As String) As Assembly
        SyncLock incarcate
            Dim biblioteca As Assembly = Nothing
            incarcate.TryGetValue(assemblyFullName, biblioteca)
            Return biblioteca
        End SyncLock
    End Function
End Class
