' Fetches a streamflow series for one reach id and date range, and caches it as a text file under
' the application's Plugins\LSPC\cache\nwm folder. The constructor derives the cache file name.
' Only when that file is absent does it write nwm.ini and run the external client
' LSPCnwmClient.exe on it, waiting for the client to exit. It then parses the cache file into
' QFlow. Any failure is shown in a message box and leaves QFlow holding whatever was read,
' possibly nothing.
Imports MapWinUtility
Imports System.IO
Imports LSPCRun
Imports System.IO.Compression
Public Class clsNWM
    Private cacheFolder As String
    Private nwmFolder As String
    Private nwmFile As String
    Private inputFile As String
    ''' <summary>
    ''' Maps each date to its flow text, kept sorted by date; the values are never parsed as
    ''' numbers.
    ''' </summary>
    Private dictQcfs As New SortedDictionary(Of Date, String)
    Private NWMExe As String = "LSPCnwmClient.exe"
    Private NWMProcExe As String

    Public Sub New(ByVal comid As String, ByVal BegDate As Date, ByVal EndDate As Date, ByVal timeres As String, ByVal tzone As String)
        Debug.WriteLine("Executable Path=" & Application.ExecutablePath)
        Dim root As String = Application.StartupPath
        Debug.WriteLine("Startup Path=" & root)

        Try
            cacheFolder = Path.Combine(root, "Plugins", "LSPC", "cache")
            If Not Directory.Exists(cacheFolder) Then
                Directory.CreateDirectory(cacheFolder)
            End If
            Debug.WriteLine("cachefolder= " & cacheFolder)
            nwmFolder = Path.Combine(cacheFolder, "nwm")
            If Not Directory.Exists(nwmFolder) Then
                Directory.CreateDirectory(nwmFolder)
            End If
            Debug.WriteLine("nwmfolder= " & nwmFolder)
            ' The dates appear as OLE Automation numbers, so comid "123" from 1/1/2000 to
            ' 12/31/2000 gives "RCH123.36526.36891dly.txt".
            nwmFile = "RCH" & comid & "." & BegDate.ToOADate.ToString & "." & EndDate.ToOADate.ToString
            nwmFile = Path.Combine(nwmFolder, nwmFile & "dly.txt")
            Debug.WriteLine("nwmFile= " & nwmFile)
            inputFile = Path.Combine(nwmFolder, "nwm.ini")
            ' Removed first because WriteInputFile opens the file with CreateNew, which throws if
            ' it already exists.
            If File.Exists(inputFile) Then
                File.Delete(inputFile)
            End If
            NWMProcExe = Path.Combine(root, "Plugins\LSPC\" & NWMExe)
            Debug.WriteLine("inputFile= " & inputFile)
            Debug.WriteLine("NWMExe= " & NWMProcExe)
            If Not File.Exists(nwmFile) Then
                WriteInputFile(comid, BegDate, EndDate, timeres, tzone)
                ' The client must produce nwmFile; otherwise ReadTimeSeriesFile cannot open it,
                ' and the error is reported below.
                DownloadNWM()
            End If
            ReadTimeSeriesFile()

        Catch ex As Exception
            Dim msg As String = "Error downloading NWM timeseries! " & ex.Message & ex.StackTrace
            MessageBox.Show(msg, "Error!", MessageBoxButtons.OKCancel, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Each line is "date,value", and a repeated date keeps its first value.
    ''' </summary>
    Private Sub ReadTimeSeriesFile()
        Dim fs As New FileStream(nwmFile, FileMode.Open)
        Using rdr As New StreamReader(fs)
            While Not rdr.EndOfStream
                Dim s As String = rdr.ReadLine
                Dim vals() As String = s.Split(",")
                If Not dictQcfs.ContainsKey(CDate(vals(0))) Then
                    dictQcfs.Add(CDate(vals(0)), vals(1))
                End If
            End While
        End Using
    End Sub

    Private Sub WriteInputFile(ByVal comid As String, ByVal BegDate As Date, ByVal EndDate As Date, ByVal timeres As String, ByVal tzone As String)
        Dim fs As New FileStream(inputFile, FileMode.CreateNew)
        Using wtr As New StreamWriter(fs)
            wtr.AutoFlush = True
            wtr.WriteLine("comid=" & comid)
            ' Short date strings follow the current culture settings.
            wtr.WriteLine("begdate=" & BegDate.ToShortDateString)
            wtr.WriteLine("enddate=" & EndDate.ToShortDateString)
            wtr.WriteLine("timeres=" & timeres)
            wtr.WriteLine("tzone=" & tzone)
            wtr.Flush()
        End Using
        fs = Nothing
    End Sub

    Private Sub DownloadNWM()
        Try
            Using NWMproc As Process = New Process
                With NWMproc.StartInfo
                    .FileName = NWMProcExe
                    .Arguments = """" & inputFile & """"
                    .CreateNoWindow = False
                End With
                NWMproc.Start()
                Application.DoEvents()
                ' Exceptions from WaitForExit are swallowed and the wait is retried until the
                ' process reports it has exited.
                Do
                    Try
                        NWMproc.WaitForExit()
                    Catch ex As Exception

                    End Try
                Loop Until NWMproc.HasExited = True
            End Using
        Catch e As ApplicationException
        End Try
    End Sub

    Public ReadOnly Property QFlow() As SortedDictionary(Of Date, String)
        Get
            Return dictQcfs
        End Get
    End Property
End Class
