''' <summary>
''' Plain data holder for a device's reported details; it has no behaviour of its own, and every
''' scalar value is kept as text.
''' </summary>
Public Class StatusDevice
    ''' <summary>
    ''' Every string property starts as String.Empty rather than Nothing, so callers can read them
    ''' without null checks.
    ''' </summary>
    Public Property Nume As String = String.Empty
    Public Property NumarSerial As String = String.Empty
    Public Property NumarFiscal As String = String.Empty
    Public Property CodFiscal As String = String.Empty
    Public Property ModEcr As String = String.Empty
    Public Property FirmwareVersion As String = String.Empty
    Public Property AntetLinia1 As String = String.Empty
    Public Property AntetLinia2 As String = String.Empty
    Public Property VitezaComunicatie As String = String.Empty
    Public Property Fiscalizat As String = String.Empty
    Public Property DataCurentaEchipament As String = String.Empty
    Public Property RaportZNecesar As String = String.Empty
    ''' <summary>
    ''' Both lists are created with each instance, so they start empty and can be appended to
    ''' directly.
    ''' </summary>
    Public Property CoteTva As New List(Of String)
    Public Property UnitatiMasura As New List(Of String)
    Public Property VersiuneDriver As String = String.Empty
    Public Property LicentaTip As String = String.Empty
    Public Property LicentaExpirare As String = String.Empty
    Public Property LicentaCloud As String = String.Empty
End Class
