''' <summary>
''' Land use classifications, in the order of Landuses.txt and LanduseMap.txt.
''' </summary>
Public Enum enumLandUseType
    NLCD = 0
    FLUCCS = 1
    GLUT = 2
    User = 3
End Enum
