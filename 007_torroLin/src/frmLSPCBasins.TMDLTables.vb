' Rebuilds four working tables (TMDLTable, PS_Timeseries, WeatherMultipliers and TMDLTablePS) from
' the current mapping, selection and parameter tables. InitializeTMDLTables runs every step on one
' shared OleDb command bound to one transaction. Each table is emptied first, then filled by one
' or more INSERT…SELECT statements that append to each other. If any step fails, the whole
' transaction is rolled back, the error is shown and rethrown. Otherwise all the changes are
' committed together, so callers see either the complete rebuild or the previous contents.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports System.Data.Common

Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

    Private Sub InitializeTMDLTables(ByRef dbconn As DbConnection)
        ' With Option Strict Off the connection's transaction and the connection itself are
        ' converted to OleDb types at run time, so dbconn must really be an OleDbConnection. This
        ' call sits outside the Try, so if it fails there is no rollback and no message box.
        Dim trans As System.Data.OleDb.OleDbTransaction = dbconn.BeginTransaction
        Dim cmd As New OleDbCommand()
        cmd.Connection = dbconn
        cmd.Transaction = trans
        Dim rowsaffected As Integer = 0

        Try
            'Initialize TMDLTable 
            Dim sql As New System.Text.StringBuilder("DELETE TMDLTable.* FROM TMDLTable ")
            ' Each table is cleared before it is refilled, so repeated runs replace rows instead
            ' of piling them up.
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery

            ' Adds one base row per distinct SUBBASIN/DELUID pair, with DWQID and reduce both 0.
            ' The constants in the GROUP BY do not split the groups.
            sql = New System.Text.StringBuilder("" & _
                                                "INSERT INTO TMDLTable ( SUBBASIN, DELUID, DWQID, reduce ) " & _
                                                "Select Modelmapping.SUBBASIN, LandUseMap.DELUID, 0 As DWQID, 0 As REDUCE " & _
                                                "FROM Modelmapping INNER JOIN LandUseMap On Modelmapping.DEFID = LandUseMap.DEFID  " & _
                                                "GROUP BY Modelmapping.SUBBASIN, LandUseMap.DELUID, 0, 0  " & _
                                                "ORDER BY Modelmapping.SUBBASIN" & _
                                                "")
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery

            ' The comma makes a cross join, so every SUBBASIN/DELUID pair gets one row per DWQID
            ' of the selected parameters. For example, 3 pairs and 2 selected parameters give 6
            ' rows, on top of the 3 zero rows from the previous step.
            sql = New System.Text.StringBuilder("" & _
                                                "INSERT INTO TMDLtable ( SUBBASIN, DELUID, DWQID, reduce ) " & _
                                                "Select Modelmapping.SUBBASIN, LandUseMap.DELUID, ModelParm.DWQID, 0 As reduce " & _
                                                "From SelParm INNER Join ModelParm On SelParm.PARM = ModelParm.PARM, " & _
                                                "Modelmapping INNER Join LandUseMap On Modelmapping.DEFID = LandUseMap.DEFID " & _
                                                "Group By Modelmapping.SUBBASIN, LandUseMap.DELUID, ModelParm.DWQID " & _
                                                "Order By Modelmapping.SUBBASIN, LandUseMap.DELUID, ModelParm.DWQID " & _
                                                "")
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery

            ' Works like the previous step, but uses the other point-source PSQIDs and stores them
            ' in the DWQID column. The HAVING keeps only groups whose PSQID is below 104.
            sql = New System.Text.StringBuilder("" & _
                                                "INSERT INTO TMDLtable ( SUBBASIN, DELUID, DWQID, reduce ) " & _
                                                "Select Modelmapping.SUBBASIN, LandUseMap.DELUID, OTHERPointSourcePARM.PSQID, 0 As reduce " & _
                                                "From OTHERPointSourcePARM, " & _
                                                "Modelmapping INNER Join LandUseMap On Modelmapping.DEFID = LandUseMap.DEFID " & _
                                                "Group By Modelmapping.SUBBASIN, LandUseMap.DELUID, OTHERPointSourcePARM.PSQID " & _
                                                "HAVING(((OTHERPointSourcePARM.PSQID) < 104)) " & _
                                                "ORDER BY Modelmapping.SUBBASIN, LandUseMap.DELUID" & _
                                                "")
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery


            'Intialize the PS_time
            sql = New System.Text.StringBuilder("" & _
                                                "Delete PS_Timeseries.* " & _
                                                "FROM PS_Timeseries" & _
                                                "")
            ' The point-source time series is rebuilt from scratch inside the same transaction.
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery

            ' Only DMR records whose PERMIT and PIPE both match a selected discharge are copied.
            ' LOAD is FLOW_CFS times CONC, and it is forced to 0 when CONC is null. For example, a
            ' flow of 2.5 with a CONC of 4 gives 10. A null FLOW_CFS with a non-null CONC still
            ' yields a null LOAD.
            sql = New System.Text.StringBuilder("" & _
                                                "INSERT INTO PS_Timeseries ( SUBBASIN, PERMIT, PIPE, PARM, Name, FLOW, LOAD, [Date]) " & _
                                                "Select SelDischarge.SUBBASIN, SelDischarge.PERMIT, SelDischarge.PIPE, DMR.PARM, " & _
                                                "DMR.NAME, DMR.FLOW_CFS As FLOW, IIf([CONC] Is Null,0,[FLOW_CFS]*[CONC]) As LOAD, DMR.Date " & _
                                                "From SelDischarge INNER Join DMR On " & _
                                                "(SelDischarge.[PERMIT] = DMR.[PERMIT]) And (SelDischarge.[PIPE] = DMR.[PIPE])" & _
                                                "")
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery

            'InitializeWeatherMultiplier
            sql = New System.Text.StringBuilder("" & _
                                                "Delete WeatherMultipliers.* FROM WeatherMultipliers" & _
                                                "")
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery

            ' Every station number is paired with each weather parameter defined for the file
            ' types of its weather files. Each pair starts with WMULT = 1, and the GROUP BY keeps
            ' one row per pair.
            sql = New System.Text.StringBuilder("" & _
                                                "INSERT INTO WeatherMultipliers ( WSTNUM, WPARMID, WMULT ) " & _
                                                "Select WeatherCombinations.WSTNUM, WeatherFileStructure.WPARMID, 1 As WMULT " & _
                                                "From WeatherFileStructure INNER Join (WeatherCombinations INNER Join WeatherFileNames On " & _
                                                "WeatherCombinations.WFILEID = WeatherFileNames.WFILEID) On WeatherFileStructure.WFILETYPE = " & _
                                                "WeatherFileNames.WFILETYPE " & _
                                                "GROUP BY WeatherCombinations.WSTNUM, WeatherFileStructure.WPARMID" & _
                                                "")
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery


            'Initialize TMDL PointSource Table
            sql = New System.Text.StringBuilder("" & _
                                                "Delete TMDLTablePS.* FROM TMDLTablePS" & _
                                                "")
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery

            ' Each distinct selected discharge (SUBBASIN, PERMIT, PIPE) gets a base row with PSQID
            ' 0.
            sql = New System.Text.StringBuilder("" & _
                                                "INSERT INTO tmdltableps ( SUBBASIN, PERMIT, PIPE, PSQID ) " & _
                                                "Select DISTINCT SelDischarge.SUBBASIN, SelDischarge.PERMIT, SelDischarge.PIPE, 0 As PSQID " & _
                                                "From SelDischarge Order By SelDischarge.SUBBASIN" & _
                                                "")
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery

            'Process Type 1
            sql = New System.Text.StringBuilder("" & _
                                                "INSERT INTO tmdltableps ( SUBBASIN, PERMIT, PIPE, PSQID ) " & _
                                                "Select DISTINCT SelDischarge.SUBBASIN, SelDischarge.PERMIT, SelDischarge.PIPE, ModelParm.DWQID " & _
                                                "FROM SelDischarge, ListOfPOINT_GQUAL INNER JOIN ModelParm On ListOfPOINT_GQUAL.PARM " & _
                                                "= ModelParm.PARM ORDER BY SelDischarge.SUBBASIN" & _
                                                "")
            ' This is a cross join: every selected discharge gets one row per DWQID of the
            ' parameters in ListOfPOINT_GQUAL. DISTINCT drops repeats when several listed
            ' parameters share a DWQID.
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery

            'Processtype 2
            sql = New System.Text.StringBuilder("" & _
                                                "INSERT INTO tmdltableps ( SUBBASIN, PERMIT, PIPE, PSQID ) " & _
                                                "Select DISTINCT SelDischarge.SUBBASIN, SelDischarge.PERMIT, SelDischarge.PIPE, OTHERPointSourcePARM.PSQID " & _
                                                "FROM SelDischarge, ListOfPOINT_OTHER INNER JOIN OTHERPointSourcePARM On " & _
                                                "ListOfPOINT_OTHER.PSQID = OTHERPointSourcePARM.PSQID " & _
                                                "GROUP BY SelDischarge.SUBBASIN, SelDischarge.PERMIT, SelDischarge.PIPE, OTHERPointSourcePARM.PSQID" & _
                                                "")
            ' Works like the previous step, but uses the PSQIDs listed in ListOfPOINT_OTHER that
            ' exist in OTHERPointSourcePARM. Unlike the TMDLTable step, there is no 104 limit
            ' here.
            cmd.CommandText = sql.ToString
            rowsaffected = cmd.ExecuteNonQuery

        Catch ex As Exception
            ' The rollback also undoes the earlier DELETEs, so every table keeps its previous rows
            ' when any step fails.
            trans.Rollback()
            trans.Dispose()
            cmd.Dispose()
            MsgBox("Error In Initialzing TMDL/Weather Multiplier tables!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace)
            ' A bare Throw passes the original exception, with its stack trace, on to the caller
            ' after the message has been shown.
            Throw
        Finally
        End Try

        ' The commit is reached only when every statement succeeded, because the Catch always
        ' rethrows.
        trans.Commit()
        trans.Dispose()
        cmd.Dispose()
    End Sub

End Class
