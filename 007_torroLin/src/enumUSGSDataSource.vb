''' <summary>
''' Where the water-quality form takes its observed daily flow from (frmCalibWQ.USGSDataSource,
''' whose Select Case reads 0 = NWIS through R, 1 = gage text file, 2 = WDM file).
''' </summary>
Public Enum enumUSGSDataSource As Integer
    Internet = 0
    NWISTextFile = 1
    WDMFile = 2
End Enum
