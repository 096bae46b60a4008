''' <summary>
''' The LSPC model of a project: its weather database and the weather (.air) files the model reads.
''' </summary>
Public Class clsLSPCModel
    ''' <summary>The weather database (.wdm) the .air files are written from.</summary>
    Public MetDatabaseFile As String = String.Empty

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Writes the weather files (aAirFiles, names "P_E_T_W_S_D_C.air") from the weather database.
    ''' </summary>
    Public Sub WriteAirFilesFromDB(ByVal aWeatherDatabase As String, ByVal aAirFiles As List(Of String))
    End Sub
End Class
