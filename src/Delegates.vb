''' <summary>
''' Callbacks receive a list of lines, a final StatusExecutie, or one flagged line.
''' </summary>
Public Delegate Sub RaspunsComanda(ByVal result As List(Of String))
Public Delegate Sub RaspunsComandaComplet(ByVal rezultat As StatusExecutie)
Public Delegate Sub RaspunsLinieComanda(ByVal linie As String, ByVal esteEroare As Boolean)
