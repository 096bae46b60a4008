''' <summary>
''' Hydrologic soil groups.
''' </summary>
Public Enum enumSoilGroup
    A
    B
    C
    D
End Enum
