''' <summary>
''' The LSPC model of a project: its weather database and the weather (.air) files the model reads.
''' </summary>
Public Class clsLSPCModel
    ''' <summary>The weather database (.wdm) the .air files are written from.</summary>
    Public MetDatabaseFile As String = String.Empty

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Writes the weather files (aAirFiles, names "P_E_T_W_S_D_C.air") into the weather folder of the open
    ''' project form: from the text files of that folder when it has them (frmImportWea), else from the
    ''' weather database (WDM).
    ''' </summary>
    Public Sub WriteAirFilesFromDB(ByVal aWeatherDatabase As String, ByVal aAirFiles As List(Of String))
        Dim frmMain As frmLSPCBasins = WCSForm
        Dim weatherDir As String = frmMain.WeatherFolder
        MetDatabaseFile = aWeatherDatabase

        If IO.File.Exists(weatherDir & "\prec.txt") Then
            ' The weather folder holds text files (prec.txt, pevt.txt ...): the weather comes from them.
            Dim frmWea As New frmImportWea(weatherDir, aAirFiles, frmMain.dictStations, frmMain)
            frmWea.Show(frmMain)
            Exit Sub
        End If

        ' dsn.wea, then the weather writer WeatherProc\LSPCWriteAir.exe.
        Dim importWdm As New clsImportWdm(weatherDir, aAirFiles, frmMain)
        If Not frmMain.IsAirfileProcessed AndAlso Not IO.File.Exists(Application.StartupPath & "\WeatherProc\LSPCWriteAir.exe") Then
            ' Without the writer, the files of dsn.wea are written through HSPF (Plugins\LSPC\WinHspfLt.exe).
            Dim lstErrWriteAir As New List(Of String)
            Dim wdmAir As New clsWDMAir(weatherDir & "\dsn.wea", weatherDir, aWeatherDatabase, lstErrWriteAir)
            frmMain.IsAirfileProcessed = (lstErrWriteAir.Count = 0)
        End If
    End Sub
End Class
