' Writes a model setup text file from a DataSet and from ID lists, through one StreamWriter that
' all methods share. The constructor opens the file and writes a header line. OutputSetupData then
' walks a fixed list of section names in order and hands each one to WriteTablesToFile. That
' method writes an "@TABLE=" marker line, an "@" column line, and one comma-separated line per
' record. WriteOtherTablesToFile appends the path and time sections. CloseWriter closes the
' stream, so it belongs after the other calls, because they all write through the same open
' writer.
Option Explicit On

Public Class clsExportSetup
    Dim OutDir, OutFile As String
    Dim aDataTable As DataTable
    Dim ProjDatabase As String
    Dim ProjectFolder As String
    ''' <summary>
    ''' Opened once in the constructor and used by every write method, so sections appear in the
    ''' file in the order the methods are called.
    ''' </summary>
    Public writer As System.IO.StreamWriter
    ''' <summary>
    ''' IDs supplied by the caller; they are written as plain one-column sections, and lstDELUID is
    ''' also used for the weather multiplier rows.
    ''' </summary>
    Private lstDEFID As New List(Of Integer)
    Private lstDELUID As New List(Of Integer)
    Private lstRGID As New List(Of Integer)
    ''' <summary>
    ''' When True, the header line carries the point-source file name and the SelDischarge section
    ''' is written; when False, that section is left out entirely.
    ''' </summary>
    Private WithPS As Boolean = False
    ''' <summary>
    ''' When True, the Withdrawals section is written under the name PS_Withdrawal_Target; when
    ''' False, nothing is written for it.
    ''' </summary>
    Private WithWithdrawal As Boolean = False
    Dim PSFile As String

    ''' <summary>
    ''' Stores the options and lists, creates the output file in _sPath, and writes the first line
    ''' at once, so the file already holds its header before any table is exported.
    ''' </summary>
    Public Sub New(ByVal _sPath As String, ByVal _Filename As String, ByVal _adset As DataSet, ByVal _projDB As String, ByVal _lstDefid As List(Of Integer), _
                   ByVal _lstDeluid As List(Of Integer), ByVal _lstRgid As List(Of Integer), _
                   ByVal _withPS As Boolean, ByVal _psfile As String, _
                   ByVal _withWithdraw As Boolean)

        OutFile = _Filename
        ProjDatabase = _projDB
        ProjectFolder = _sPath
        lstDEFID = _lstDefid
        lstDELUID = _lstDeluid
        lstRGID = _lstRgid

        WithPS = _withPS
        PSFile = _psfile
        WithWithdrawal = _withWithdraw
        ' Builds the full output path from the project folder and file name; the value assigned on
        ' the earlier line is replaced here.
        OutFile = IO.Path.Combine(_sPath, _Filename)

        'open stream writer
        writer = New System.IO.StreamWriter(OutFile)
        ' Each WriteLine reaches the file immediately, so lines written before an exception or a
        ' missing CloseWriter call are not lost in a buffer.
        writer.AutoFlush = True
        ' Header example: ProjDatabase " db1 " and PSFile "ps1" give "db1,ps1" with PS enabled, or
        ' just "db1" without it.
        If WithPS = True Then
            writer.WriteLine(ProjDatabase.Trim & "," & PSFile.Trim)
        Else
            writer.WriteLine(ProjDatabase.Trim)
        End If

    End Sub

    ''' <summary>
    ''' Exports every section in the fixed order of arrStr and returns True regardless of how many
    ''' records were written. Errors inside a section are handled by WriteTablesToFile, so later
    ''' sections are still attempted.
    ''' </summary>
    Public Function OutputSetupData(ByVal aDataSet As DataSet)
        'cycle through data table and stream to csv file

        Dim iRecordsWritten As Integer = 0
        Dim arrStr As New List(Of String)
        ' The order of this list is the order of sections in the file, and each position must line
        ' up with the table names passed to Choose below.
        arrStr.AddRange(New String() {"Landuse", _
                                      "SelWatershed", _
                                      "LandUseCodeMD", _
                                      "ModelMapping", _
                                      "Watershed_Physical", _
                                      "ReachModel", _
                                      "ReachNetwork", _
                                      "DMR", _
                                      "WeatherFileNames", _
                                      "WeatherFileStructure", _
                                      "WeatherCombinations", _
                                      "WeatherElevation", _
                                      "WeatherMapping", _
                                      "SelDischarge", _
                                      "Withdrawals", _
                                      "USERLIST-DEFID", _
                                      "USERLIST-RGID", _
                                      "USERLIST-Landuse", _
                                      "USERLIST-SedClass"})
        For x As Integer = 0 To arrStr.Count - 1
            Dim adsetStr As String = arrStr(x).ToString
            ' Choose is 1-based, so x + 1 picks the DataTable name for position x. For example, x
            ' = 3 gives "dtHydGroup" for the ModelMapping section. Both ReachModel and
            ' ReachNetwork read "dtreach", and the last four positions have no table.
            Dim dsetStr As String = Choose(x + 1, "dtlulc", _
                                              "dtbasin", _
                                              "dtLanduseCode", _
                                              "dtHydGroup", _
                                              "dtwatershed", _
                                              "dtreach", _
                                              "dtreach", _
                                              "dtDMR", _
                                              "dtWEAFILE", _
                                              "dtWEASTRUCT", _
                                              "dtWEACOMBO", _
                                              "dtWEAELEV", _
                                              "dtWEAMAP", _
                                              "dtPCSOUTLET", _
                                              "dtWithdraw", _
                                            "", _
                                            "", _
                                            "", _
                                            "")

            ' The first 15 positions come from DataSet tables; positions 15 to 18 are the user
            ' lists and the sediment classes, which need no table.
            If x < 15 Then
                ' The named table must be in the DataSet, because IndexOf returns -1 for a missing
                ' name and indexing Tables with -1 throws outside any handler here.
                Dim dsetTableIndex As Integer = aDataSet.Tables.IndexOf(dsetStr)
                Debug.WriteLine("adsetTable=" & dsetStr & ", Index = " & dsetTableIndex.ToString)
                Dim adsettable As New DataTable
                adsettable = aDataSet.Tables(dsetTableIndex)
                Debug.WriteLine("dsettable name =" & adsettable.TableName.ToString)
                ' The returned count is kept only until the next pass, so record counts from
                ' earlier sections are not accumulated.
                iRecordsWritten = WriteTablesToFile(adsetStr, adsettable)
                'dispose dataTable after writing, forces a garbage collection
                'i just want to be sure each table is entirely written to file before moving to next one
                adsettable.Dispose()
            Else
                ' An empty table satisfies the parameter for sections whose rows come from the
                ' lists held by the class rather than from the DataSet.
                Dim tbl As New DataTable
                iRecordsWritten = WriteTablesToFile(adsetStr, tbl)
                tbl.Dispose()

            End If

        Next


        Return True

    End Function

    ''' <summary>
    ''' Writes one section picked by aTableName and returns the number of data lines written,
    ''' including rows written before any failure. Integer columns go through CInt, which rounds to
    ''' the nearest even integer on a tie, and decimals go through CSng. A DBNull in either
    ''' conversion throws and ends the section early.
    ''' </summary>
    Private Function WriteTablesToFile(ByVal aTableName As String, ByVal aDSetTable As DataTable) As Integer
        Dim retCode As Integer
        Dim idx As Integer = 0
        Dim recordsWritten As Integer = 0
        Try
            ' A name with no matching Case writes nothing and returns 0.
            Select Case aTableName
                Case "Landuse"
                    writer.WriteLine("@TABLE=Landuse")
                    writer.WriteLine("@SUBBASIN,LUCODE,LUDESC,AREA_AC")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("SUBBASIN")) & ",")
                        strB.Append(CInt(dr.Item("LUCODE")) & ",")
                        strB.Append("'" & dr.Item("LUDESC").ToString & "',")
                        ' Invariant culture keeps the decimal point as "." so a machine set to a
                        ' comma decimal separator does not add extra fields to the comma-separated
                        ' line.
                        strB.Append(CSng(dr.Item("AREA_AC")).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next
                Case "SelWatershed"
                    writer.WriteLine("@TABLE=SelWatershed")
                    writer.WriteLine("@SUBBASIN")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("SUBBASIN")))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next
                Case "LandUseCodeMD"
                    ' The section is read from the table passed for LandUseCodeMD but written
                    ' under the name LandUseReclass.
                    writer.WriteLine("@TABLE=LandUseReclass")
                    writer.WriteLine("@DELUID,DELUNAME,LUCODE,LUDESC,LU_PCT,PERIMP")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("DELUID")) & ",")
                        strB.Append("'" & dr.Item("DELUNAME").ToString & "',")
                        strB.Append(CInt(dr.Item("LUCODE")) & ",")
                        strB.Append("'" & dr.Item("LUDESC").ToString & "',")
                        strB.Append(CSng(dr.Item("LU_PCT")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("PERIMP")).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next
                Case "ModelMapping"
                    writer.WriteLine("@TABLE=ModelMapping")
                    writer.WriteLine("@SUBBASIN,DEFID,COMMENT")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("SUBBASIN")) & ",")
                        strB.Append(CInt(dr.Item("DEFID")) & ",")
                        ' The SOILGROUP column is written in the position the header labels
                        ' COMMENT.
                        strB.Append("'" & dr.Item("SOILGROUP").ToString & "'")
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next
                Case "Watershed_Physical"
                    writer.WriteLine("@TABLE=Watershed_Physical")
                    writer.WriteLine("@SUBBASIN,DELUID,SLSUR,LSUR,MELEV,RMELEV")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("SUBBASIN")) & ",")
                        strB.Append(CInt(dr.Item("DELUID")) & ",")
                        strB.Append(CSng(dr.Item("SLSUR")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("LSUR")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        ' The header says MELEV and RMELEV, but the values come from the MELEVFT
                        ' and RMELEVFT columns.
                        strB.Append(CSng(dr.Item("MELEVFT")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("RMELEVFT")).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next
                Case "ReachModel"
                    writer.WriteLine("@TABLE=ReachModel")
                    writer.WriteLine("@SUBBASIN,RCHID,RGID,TRGID,CONTROL,LAKEFG,DEPINIT_M,LEN_M,SLOPE,WID_M,DEP_M,R1,R2,W1,MANNING_N,CRRAT,KS,IrrigWD,IrrigDEP")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        ' The REACH column fills the field headed SUBBASIN, and INITDEPTH, LENGHT,
                        ' WIDTH, DEPTH and MANNINGSN fill the metre-labelled and Manning fields in
                        ' header order.
                        strB.Append(CInt(dr.Item("REACH")) & ",")
                        strB.Append(CInt(dr.Item("RCHID")) & ",")
                        strB.Append(CInt(dr.Item("RGID")) & ",")
                        strB.Append(CInt(dr.Item("TRGID")) & ",")
                        strB.Append(CInt(dr.Item("CONTROL")) & ",")
                        strB.Append(CInt(dr.Item("LAKEFLG")) & ",")
                        strB.Append(CSng(dr.Item("INITDEPTH")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("LENGHT")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("SLOPE")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("WIDTH")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("DEPTH")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("R1")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("R2")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("W1")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("MANNINGSN")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("CRRAT")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CSng(dr.Item("KS")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        ' The last two header fields, IrrigWD and IrrigDEP, are not read from the
                        ' table and are always written as zeros, giving 19 fields to match the
                        ' header.
                        strB.Append("0.0, 0.0")
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next
                Case "ReachNetwork"
                    writer.WriteLine("@TABLE=ReachNetwork")
                    writer.WriteLine("@RCHID,OUTLET,TARGETRCH")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("RCHID")) & ",")
                        strB.Append(CInt(dr.Item("OUTLET")) & ",")
                        strB.Append(CInt(dr.Item("OUTLETRCH")))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next
                Case "WeatherCombinations"
                    writer.WriteLine("@TABLE=WeatherCombinations")
                    writer.WriteLine("@WSTNUM,WFILENUM,WFILEID")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("WSTNUM")) & ",")
                        strB.Append(CInt(dr.Item("WFILENUM")) & ",")
                        strB.Append(CInt(dr.Item("WFILEID")))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next

                Case "WeatherFileStructure"
                    writer.WriteLine("@TABLE=WeatherFileStructure")
                    writer.WriteLine("@WFILETYPE,WCOLUMN,WPARMID")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("WFILETYPE")) & ",")
                        strB.Append(CInt(dr.Item("WCOLUMN")) & ",")
                        strB.Append(CInt(dr.Item("WPARMID")))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next

                Case "WeatherFileNames"
                    writer.WriteLine("@TABLE=WeatherFileNames")
                    writer.WriteLine("@WFILEID,FILENAME,WFILETYPE")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("WFILEID")) & ",")
                        strB.Append("'" & dr.Item("FILENAME").ToString & "',")
                        strB.Append(CInt(dr.Item("WFILETYPE")))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next

                Case "WeatherMapping"
                    writer.WriteLine("@TABLE=WeatherMapping")
                    writer.WriteLine("@SUBBASIN,WSTNUM,FRACTION,WSRANK")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("SUBBASIN")) & ",")
                        strB.Append(CInt(dr.Item("WSTNUM")) & ",")
                        strB.Append(CSng(dr.Item("FRACTION")).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
                        strB.Append(CInt(dr.Item("WSRANK")))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next

                Case "WeatherElevation"
                    writer.WriteLine("@TABLE=WeatherElevation")
                    writer.WriteLine("@WSTNUM,ElevationFt")
                    For Each dr As DataRow In aDSetTable.Rows
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.Item("WSTNUM")) & ",")

                        ' A null elevation is written as 0.0 instead of letting CSng throw on
                        ' DBNull.
                        If dr.Item("ELEVATION_FT") Is DBNull.Value Then
                            strB.Append("0.0")
                        Else
                            strB.Append(CSng(dr.Item("ELEVATION_FT")).ToString(System.Globalization.CultureInfo.InvariantCulture))
                        End If

                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing

                    Next
                    'output temp area to write DELUID and default WEATHER MULTIPLIERS for each DELUID
                    writer.WriteLine("@TABLE=WeatherMultipliers_DELUID")
                    ' A second section is written inside the WeatherElevation case, so it always
                    ' directly follows the elevations in the file. Its lines are added to the same
                    ' returned count.
                    writer.WriteLine("@DELUID,PREMULT,PETMULT")
                    For Each np As Integer In lstDELUID
                        Dim strB As New Text.StringBuilder
                        ' Each DELUID gets default multipliers of 1. For example, the list {11,
                        ' 21} writes "11,1,1" and "21,1,1".
                        strB.Append(CInt(np.ToString) & ",1,1")
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next
                Case "SelDischarge"
                    ' Without point sources this case writes no marker or header line at all, not
                    ' an empty section.
                    If WithPS = True Then
                        writer.WriteLine("@TABLE=SelDischarge")
                        writer.WriteLine("@PERMIT,PIPE,SUBBASIN")
                        For Each dr As DataRow In aDSetTable.Rows
                            Dim strB As New Text.StringBuilder
                            strB.Append("'" & dr.Item("PERMIT").ToString & "',")
                            strB.Append("'" & dr.Item("PIPE").ToString & "',")
                            strB.Append(CInt(dr.Item("SUBBASIN")))
                            recordsWritten += 1
                            writer.WriteLine(strB.ToString)
                            strB = Nothing
                        Next
                    End If
                Case "Withdrawals"
                    If WithWithdrawal = True Then
                        writer.WriteLine("@TABLE=PS_Withdrawal_Target")
                        writer.WriteLine("@SUBBASIN,PERMIT,PIPE,WD_Target")
                        For Each dr As DataRow In aDSetTable.Rows
                            Dim strB As New Text.StringBuilder
                            ' Unlike the other sections, SUBBASIN is written here as a quoted text
                            ' value, while WD_Target is converted to an integer.
                            strB.Append("'" & dr.Item("SUBBASIN").ToString & "',")
                            strB.Append("'" & dr.Item("PERMIT").ToString & "',")
                            strB.Append("'" & dr.Item("PIPE").ToString & "',")
                            strB.Append(CInt(dr.Item("WD_Target")))
                            recordsWritten += 1
                            writer.WriteLine(strB.ToString)
                            strB = Nothing
                        Next
                    End If
                ' This section is matched but writes nothing, so the dtDMR table is looked up and
                ' passed in but produces no output.
                Case "DMR"


                Case "USERLIST-DEFID"
                    writer.WriteLine("@TABLE=USERLIST-DEFID")
                    writer.WriteLine("@DEFID")
                    ' The user-list sections print one ID per line from the lists given to the
                    ' constructor. An empty list leaves only the marker and header lines.
                    For Each dr As Integer In lstDEFID
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.ToString))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next

                Case "USERLIST-Landuse"
                    writer.WriteLine("@TABLE=USERLIST-Landuse")
                    writer.WriteLine("@DELUID")
                    For Each dr As Integer In lstDELUID
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.ToString))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next

                Case "USERLIST-RGID"
                    writer.WriteLine("@TABLE=USERLIST-RGID")
                    writer.WriteLine("@RGID")
                    For Each dr As Integer In lstRGID
                        Dim strB As New Text.StringBuilder
                        strB.Append(CInt(dr.ToString))
                        recordsWritten += 1
                        writer.WriteLine(strB.ToString)
                        strB = Nothing
                    Next
                Case "USERLIST-SedClass"
                    writer.WriteLine("@TABLE=USERLIST-SedClass")
                    writer.WriteLine("@SedClass")
                    ' The sediment classes are fixed at 1, 2 and 3, with no input.
                    For ctr As Integer = 1 To 3
                        recordsWritten += 1
                        writer.WriteLine(ctr.ToString)
                    Next

            End Select
            retCode = recordsWritten
        Catch ex As Exception
            ' The error is shown to the user, and the count written so far is returned. Any
            ' partial section stays in the file because AutoFlush is on, and OutputSetupData
            ' carries on with the next section.
            System.Windows.Forms.MessageBox.Show("Error writing database records ..." & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            retCode = recordsWritten
        End Try

        Return retCode

    End Function
    ''' <summary>
    ''' Appends three fixed sections after the table data: output and weather paths, output period,
    ''' and simulation period. Any exception, such as a date string that CDate cannot parse, is
    ''' swallowed, and lines written before it remain in the file. The returned value is the Integer
    ''' default, 0.
    ''' </summary>
    Public Function WriteOtherTablesToFile(ByVal WeaFolder As String, ByVal BegSim As String, ByVal EndSim As String) As Integer
        Dim retcode As Integer
        Try
            Dim arrStr As New List(Of String)
            arrStr.AddRange(New String() {"[Input-Output File Paths]", "[Output Time]", "[Simulation Time]"})
            For x As Integer = 0 To arrStr.Count - 1
                Dim adsetStr As String = arrStr(x).ToString
                Select Case adsetStr
                    Case "[Input-Output File Paths]"
                        writer.WriteLine("@TABLE=Input-Output File Paths")
                        writer.WriteLine("@OUTPUT_PATH,WEATHER_PATH")
                        ' The output folder is the project folder plus "\output", joined by plain
                        ' concatenation. A project folder that ends in a backslash would give a
                        ' doubled separator.
                        Dim outputfolder As String = ProjectFolder & "\output"
                        writer.WriteLine(outputfolder & "," & WeaFolder)
                    Case "[Output Time]"
                        writer.WriteLine("@TABLE=Output Time")
                        writer.WriteLine("@OUTSTART,OUTEND,OUTOPTION")
                        ' CDate parses BegSim and EndSim with the current culture and
                        ' ToShortDateString formats them the same way, so the written date pattern
                        ' follows the machine settings. The output option is fixed at 1.
                        writer.WriteLine(CDate(BegSim).ToShortDateString & "," & CDate(EndSim).ToShortDateString & "," & "1")
                    Case "[Simulation Time]"
                        writer.WriteLine("@TABLE=Simulation Time")
                        writer.WriteLine("@RUNSTART,RUNEND,DELT_MIN")
                        ' The run covers the same dates as the output period, with a fixed time
                        ' step of 60 minutes.
                        writer.WriteLine(CDate(BegSim).ToShortDateString & "," & CDate(EndSim).ToShortDateString & "," & "60")

                End Select

            Next
        Catch ex As Exception

        End Try
        Return retcode
    End Function

    ''' <summary>
    ''' Ends the export; after this the writer is closed, and any further write call on it throws.
    ''' Returns True.
    ''' </summary>
    Public Function CloseWriter()
        ' This routine is used when you want to finalize the output. This will close the writer.
        writer.Flush()
        ' Flush is not strictly needed with AutoFlush on; closing releases the file so other
        ' programs can open it.
        writer.Close()
        writer.Dispose()
        Return True

    End Function
End Class
