''' <summary>
''' Declares two read-write Boolean properties that every implementing class must expose.
''' </summary>
Public Interface IArtistino
    Property gib_Grafica_Abilitata As Boolean
    Property gib_NonCorretto As Boolean
End Interface
