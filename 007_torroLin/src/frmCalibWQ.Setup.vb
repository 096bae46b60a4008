Imports MapWindow.Interfaces
Imports atcData
Imports ZedGraph
Imports System.Windows.Forms
Imports System.Data
Imports System.IO
Imports atcUtility
Imports MapWinUtility
Partial Public Class frmCalibWQ
    Inherits System.Windows.Forms.Form

    'LSPC Output File
    Private LSPCOutFile As String = String.Empty
    'LSPC Landuse Output File
    Private LSPCLanduseOutFile As String = String.Empty
    'LSPC Stream Output File
    Private LSPCStreamOutFile As String = String.Empty

    Public Sub New(ByVal _aMapWin As IMapWin, ByRef _Hydro As frmCalib)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        'Hydro calibration form
        pMapWin = _aMapWin
        Hydro = _Hydro
        
        InitializeVarsAndControls()

        ' The R check runs during construction, so its message box can appear before the form is
        ' shown.
        RPath = CheckIfRExist()

        
    End Sub

    ''' <summary>
    ''' Returns bin\Rscript.exe under the R install path found in the registry, or the RScript.exe
    ''' path the user picks, or an empty string when neither is found. It also sets isRexist and
    ''' turns the NWIS option and gage box on or off to match.
    ''' </summary>
    Private Function CheckIfRExist() As String
        Dim RegRPath As String = String.Empty
        Dim Rexist As Boolean = False

        'subroutine checks if R is istalled and connects to database for specfied NWIS gage.

        Rexist = RInstalled(RegRPath)

        If (Not (Rexist)) Then
            isRexist = False
            RegRPath = String.Empty
            If Not isRexist Then
                Dim msg As String = "Calibration routine uses the option to query NWIS gage data. Please install R and the USGS dataRetrieval/EGRET packages to use this option." + vbCrLf + vbCrLf + "Without R, calibration routines needs flow in a wdm or wrdb sqlite database!"
                Dim caption As String = ""
                MessageBox.Show(msg, caption, MessageBoxButtons.OK, MessageBoxIcon.Information)

            End If
        Else
            isRexist = True
        End If

        If isRexist Then
            optNWIS.Enabled = True
            txtGage.Enabled = True
        Else
            ' Keeps the returned path empty whenever NWIS is disabled, so RPath is non-empty only
            ' when R was found.
            RegRPath = String.Empty

            optNWIS.Enabled = False
            txtGage.Enabled = False
        End If

        Return RegRPath
    End Function

    ''' <summary>
    ''' Searches HKLM\SOFTWARE for an R-core key and reads InstallPath, whose bin\Rscript.exe it
    ''' hands on. If none is found, it asks the user to locate RScript.exe. RPath is written only on
    ''' success.
    ''' </summary>
    Private Function RInstalled(ByRef RPath As String) As Boolean
        Dim blnInstalled As Boolean = False

        Try

            ' Opened read-only. OpenSubKey returns Nothing for a missing key, and the loop then
            ' fails into the Catch below.
            Dim rKeys As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", False)
            For Each key As String In rKeys.GetSubKeyNames()
                If key.Contains("R-core") Then ' to check if R is installed
                    ' Once an R-core key is seen, the file prompt below is skipped, even if no
                    ' InstallPath is read later.
                    blnInstalled = True
                    Debug.WriteLine("R-core found!")
                    Dim rcoreKeys As Microsoft.Win32.RegistryKey = rKeys.OpenSubKey(key)
                    For Each subkey As String In rcoreKeys.GetSubKeyNames()
                        Debug.WriteLine("keys = " & subkey)
                    Next
                    Dim rcoreSubkeys As Microsoft.Win32.RegistryKey
                    Dim RUser As Microsoft.Win32.RegistryKey
                    Dim Rversion As String
                    For Each subkey2 As String In rcoreKeys.GetSubKeyNames()
                        Debug.WriteLine("keys = " & subkey2)
                        ' Any subkey name containing "R" passes this test, so R64 and R32 keys
                        ' both match, and so do other names with an R in them.
                        If subkey2.Contains("R64") Or subkey2.Contains("R32") Or subkey2.Contains("R") Then

                            Debug.WriteLine("keys in if block = " & subkey2)
                            rcoreSubkeys = rcoreKeys.OpenSubKey(subkey2)

                            ' The first user subkey under the first matching key wins. A matching
                            ' key with no user subkeys falls through to the next subkey2.
                            For Each RCoreUser As String In rcoreSubkeys.GetSubKeyNames()

                                Debug.WriteLine("R : user subkey =" & RCoreUser)
                                RUser = rcoreSubkeys.OpenSubKey(RCoreUser)
                                ' GetValue returns Nothing when InstallPath is absent; Path.Combine
                                ' then throws into the Catch below, and R counts as not installed.
                                Rversion = RUser.GetValue("InstallPath")
                                Debug.WriteLine("R Path =" & Rversion)
                                RPath = Path.Combine(Rversion, "bin", "Rscript.exe")
                                blnInstalled = True
                                Return True

                            Next
                        End If
                    Next
                End If


            Next
            If Not blnInstalled Then
                Dim rPathStr As String = String.Empty
                ' An empty result, as when the user picks nothing, counts as R not installed.
                rPathStr = FindFile("Please specify path to R", "RScript.exe", "", "", False, False, 1)
                If String.IsNullOrEmpty(rPathStr) Then
                    blnInstalled = False
                    Return False
                Else
                    Debug.WriteLine("Rpath from findfile: frmCalibWQ =" & rPathStr)
                    RPath = rPathStr
                    blnInstalled = True
                    Return True
                End If
            End If

        Catch ex As Exception
            ' Any registry or access error counts as R not installed, so the NWIS option is
            ' disabled instead of the form failing to open.
            MessageBox.Show("Error in checking Registry for path of R!" & vbCrLf & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try
        ' Reached only when an R-core key existed but no path was returned, so the result is True
        ' and RPath keeps the value it came in with.
        Return blnInstalled
    End Function


End Class
