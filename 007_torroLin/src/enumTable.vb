''' <summary>
''' The LSPC tables of the project data set, in its order.
''' </summary>
Public Enum enumTable
    SelWatershed
    ReachModel
    ModelMapping
    Landuse
    LandUseCodeMD
    Watershed_Physical
    DischargeTable
    DMR
    SelDischarge
    WeatherAssignment
    WeatherMapping
    WeatherFileNames
    WeatherFileStructure
    WeatherCombinations
    WeatherElevation
    PS_Withdrawal_Target
End Enum
