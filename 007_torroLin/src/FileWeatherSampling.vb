''' <summary>
''' Time step of the weather files.
''' </summary>
Public Enum FileWeatherSampling
    Hourly
    Daily
End Enum
