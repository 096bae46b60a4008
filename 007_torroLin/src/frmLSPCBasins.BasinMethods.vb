' Builds the subbasin-level input tables of LSPCDataSet from GIS layers and keeps the form's layer
' pickers in step with the Calculate menu. SetGISLayers needs every picker set, calls
' CopyInputSubbasinReachLayers and then makes sure the working layer LSPCSubbasins has a SUBBASIN
' id field. CalculateLSPCGisParameters then fills the subbasin, reach, land use, physical and TMDL
' tables in a fixed sequence. Climate assignment runs a proximity assignment for each constituent,
' reads the station fields back from the subbasin layer, and groups subbasins that share the same
' station combination into one weather file. Most routines rely on shared form state: LSPCDataSet
' table positions, lstSUBBASINS, lstDELUID, numBasins and numModelLanduse.
Option Strict Off
Option Explicit On

Imports System.io
Imports System.Collections.Generic
Imports atcUtility
Imports atcData
Imports atcMwGisUtility
Imports atcMwGisUtility.GisUtil
Imports atcWDM
Imports atcWdmVb
Imports ZedGraph
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports OfficeOpenXml
Imports OfficeOpenXml.Table
Imports System.Drawing
Imports System.Drawing.Printing
Imports MapWinUtility
Imports MapWindow.Interfaces
Imports MapWinGIS
Imports System.Linq
Imports MapWindow

Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form
#Region "Basin Methods"

    ''' <summary>
    ''' Returns the distinct weather file names in the order they are added to the WEAFILENUM
    ''' lookup, or Nothing after showing a message box on any exception, so callers must handle
    ''' Nothing.
    ''' </summary>
    Private Function AssignClimateStationsOLD() As List(Of String)
        'assign met station to subbasin -- updates data grid of LSPCDataSet.tVWeather
        Debug.WriteLine("Entering AssignClimateStations...")
        Dim ClimateStationLayerFileName As String = "Select Met Stations Layer Shapefile"
        Dim SubbasinLayerName As String = "LSPC Model Segmentation"
        Dim SubbasinLayerFileName As String = "LSPCSubbasins"
        Dim SubbasinLayerIndex As Integer

        Try
            SubbasinLayerIndex = LayerIndex(SubbasinLayerFileName)
            ' Clone copies only the column layout of table 9. The rows built below are shown in
            ' dgvMet and are never put back into LSPCDataSet.
            Dim nwTable As DataTable = LSPCDataSet.Tables(9).Clone
            Dim numSubbasins As Integer = NumFeatures(SubbasinLayerIndex)
            Dim ClimLayerName As String = cboMetStations.Items(cboMetStations.SelectedIndex)
            Dim ClimLayerIndex As Integer = LayerIndex(ClimLayerName)

            Dim NLDASLayerName As String = cboNLDASgage.Items(cboNLDASgage.SelectedIndex)
            Dim NLDASLayerIndex As Integer = LayerIndex(NLDASLayerName)

            ' Rain source choice: if the NLDAS layer lacks a CONSTITUEN field, rain comes from
            ' that layer as NLDAS. Otherwise it is NCDC from the met station layer. optionRain is
            ' kept so the NLDAS weather branch below can pass it on.
            If IsField(NLDASLayerIndex, "CONSTITUEN") = False Then
                optionRain = "NLDAS"
                Call AssignMetStationsByProximity(optionRain, SubbasinLayerFileName, NLDASLayerName, "PREC", PeriodFrom, PeriodTo)
            Else
                optionRain = "NCDC"
                Call AssignMetStationsByProximity(optionRain, SubbasinLayerFileName, ClimLayerName, "PREC", PeriodFrom, PeriodTo)
            End If

            ' The met station layer having CONSTITUEN selects NCDC and the plain proximity call
            ' for all six weather constituents. Otherwise the Rev variant is used, which also
            ' receives the rain option.
            If IsField(ClimLayerIndex, "CONSTITUEN") = True Then
                optionWea = "NCDC"
                Call AssignMetStationsByProximity(optionWea, SubbasinLayerFileName, ClimLayerName, "ATEM", PeriodFrom, PeriodTo)
                Call AssignMetStationsByProximity(optionWea, SubbasinLayerFileName, ClimLayerName, "PEVT", PeriodFrom, PeriodTo)
                Call AssignMetStationsByProximity(optionWea, SubbasinLayerFileName, ClimLayerName, "SOLR", PeriodFrom, PeriodTo)
                Call AssignMetStationsByProximity(optionWea, SubbasinLayerFileName, ClimLayerName, "WIND", PeriodFrom, PeriodTo)
                Call AssignMetStationsByProximity(optionWea, SubbasinLayerFileName, ClimLayerName, "DEWP", PeriodFrom, PeriodTo)
                Call AssignMetStationsByProximity(optionWea, SubbasinLayerFileName, ClimLayerName, "CLOU", PeriodFrom, PeriodTo)
            Else
                optionWea = "NLDAS"
                Call AssignMetStationsByProximityRev(optionRain, optionWea, SubbasinLayerFileName, ClimLayerName, "ATEM", PeriodFrom, PeriodTo)
                Call AssignMetStationsByProximityRev(optionRain, optionWea, SubbasinLayerFileName, ClimLayerName, "PEVT", PeriodFrom, PeriodTo)
                Call AssignMetStationsByProximityRev(optionRain, optionWea, SubbasinLayerFileName, ClimLayerName, "SOLR", PeriodFrom, PeriodTo)
                Call AssignMetStationsByProximityRev(optionRain, optionWea, SubbasinLayerFileName, ClimLayerName, "WIND", PeriodFrom, PeriodTo)
                Call AssignMetStationsByProximityRev(optionRain, optionWea, SubbasinLayerFileName, ClimLayerName, "DEWP", PeriodFrom, PeriodTo)
                Call AssignMetStationsByProximityRev(optionRain, optionWea, SubbasinLayerFileName, ClimLayerName, "CLOU", PeriodFrom, PeriodTo)
            End If


            Dim lFIDField As Integer = FieldIndex(SubbasinLayerIndex, "SUBBASIN")
            Dim ls As String = ""
            Dim lP As String = ""
            Dim lt As String
            Dim lA As String
            Dim lSolr As String
            Dim lw As String
            Dim DF As String
            Dim WS As String

            Dim sName As String
            ' Features are read by zero-based position j - 1, while j runs 1..n. Each column is
            ' read from the field of the same name that the proximity calls above are expected to
            ' have set.
            For j As Integer = 1 To NumFeatures(SubbasinLayerIndex)
                ls = FieldValue(SubbasinLayerIndex, j - 1, lFIDField)
                lP = ""
                lP = FieldValue(SubbasinLayerIndex, j - 1, FieldIndex(SubbasinLayerIndex, "PREC"))
                lt = FieldValue(SubbasinLayerIndex, j - 1, FieldIndex(SubbasinLayerIndex, "ATEM"))
                lA = FieldValue(SubbasinLayerIndex, j - 1, FieldIndex(SubbasinLayerIndex, "PEVT"))
                lSolr = FieldValue(SubbasinLayerIndex, j - 1, FieldIndex(SubbasinLayerIndex, "SOLR"))
                lw = FieldValue(SubbasinLayerIndex, j - 1, FieldIndex(SubbasinLayerIndex, "DEWP"))
                DF = FieldValue(SubbasinLayerIndex, j - 1, FieldIndex(SubbasinLayerIndex, "CLOU"))
                WS = FieldValue(SubbasinLayerIndex, j - 1, FieldIndex(SubbasinLayerIndex, "WIND"))


                ' The file name joins the seven station ids in the order PREC, PEVT, ATEM, WIND,
                ' SOLR, DEWP, CLOU. For example, P1, E1, T1, W1, S1, D1, C1 gives
                ' P1_E1_T1_W1_S1_D1_C1.air, so subbasins with the same seven stations share one
                ' file.
                sName = lP + "_" + lA + "_" + lt + "_" + WS + "_" + lSolr + "_" + lw + "_" + DF

                nwTable.Rows.Add(CInt(ls), lP, lA, lt, WS, lSolr, lw, DF, sName & ".air", 1)
            Next


            ' Collapses the subbasins to one entry per unique AIRFILE. lfNames is the list whose
            ' positions become the weather file numbers.
            Dim uniqueAir = From dr As DataRow In nwTable.Rows Select dr("AIRFILE") Distinct
            Dim lfNames As New List(Of String)
            Dim lname As Object
            For Each lname In uniqueAir
                lfNames.Add(lname.ToString())
            Next

            Dim lsname As String
            Dim lndx As Integer
            ' WEAFILENUM is the 1-based position of the row's AIRFILE in lfNames. If lfNames holds
            ' A then B, rows using A get 1 and rows using B get 2.
            For Each mdr As DataRow In nwTable.Rows
                lsname = mdr("AIRFILE").ToString
                lndx = lfNames.IndexOf(lsname)
                mdr("WEAFILENUM") = lndx + 1
            Next

            'update the display
            dgvMet.DataSource = Nothing
            dgvMet.DataSource = nwTable
            Dim nwIsTable As DataTable = LSPCDataSet.Tables(10)
            nwIsTable.Clear()
            For Each mdr As DataRow In nwTable.Rows
                sName = mdr("AIRFILE").ToString
                Dim r As Single = 0.0
                ' Scans every feature (numBasins of them) for the one whose SUBBASIN matches the
                ' row. If several match, the last one's MEANELEV wins. If none match, r stays 0.
                For j As Integer = 0 To numBasins - 1
                    Dim uniqueIndex As Integer = CInt(FieldValue(SubbasinLayerIndex, j, FieldIndex(SubbasinLayerIndex, "SUBBASIN")))
                    If uniqueIndex = CInt(mdr("SUBBASIN")) Then
                        r = FieldValue(SubbasinLayerIndex, j, FieldIndex(SubbasinLayerIndex, "MEANELEV"))
                    End If
                Next
                ' The elevation column is (r + 2) * 3.28. For example, r = 100 gives 334.56, and
                ' no match gives 6.56.
                nwIsTable.Rows.Add(CInt(mdr("SUBBASIN")), mdr("WEAFILENUM"), 1, 1, (r + 2) * 3.28, sName)
            Next


            'Fill the Weather Filename Table (LSPCDataSet.Tables("WeaFilenameTable")
            nwIsTable = LSPCDataSet.Tables(11)
            nwIsTable.Rows.Clear()

            Dim lMyfile As String
            ' Tables(11) gets one row per unique file: its 1-based number, the name and a constant
            ' 1. IndexOf works as the number here because lfNames has no duplicates.
            For Each lMyfile In lfNames
                sName = lMyfile.ToString()
                lndx = lfNames.IndexOf(sName)
                nwIsTable.Rows.Add(lndx + 1, sName, 1)
            Next
            nwIsTable = Nothing

            nwIsTable = LSPCDataSet.Tables(13) 'add weather links
            nwIsTable.Rows.Clear()
            ' One link row per weather file, of the form (n, 1, n) for n = 1..count.
            For lndx = 0 To lfNames.Count - 1
                nwIsTable.Rows.Add(lndx + 1, 1, lndx + 1)
            Next

            'Fill the WDM Name Table (LSPCDataSet.Tables("WdmNameTable")
            nwIsTable = LSPCDataSet.Tables(12) 'add wdm filenames here
            nwIsTable.Rows.Clear()
            ' Seven fixed rows (1, k, k) for k = 1 to 7, rebuilt on every call regardless of the
            ' stations found.
            For lndx = 1 To 7
                nwIsTable.Rows.Add(1, lndx, lndx)
            Next

            nwIsTable = LSPCDataSet.Tables(14)
            nwIsTable.Rows.Clear()

            Dim nwTable2 As DataTable = LSPCDataSet.Tables(10)

            ' Distinct runs over ELEVFT, WSTNUM and SUBBASIN together. Because SUBBASIN is part of
            ' the key, two subbasins sharing a weather file still give two rows in Tables(14),
            ' even though only WSTNUM and ELEVFT are written.
            Dim uniqueWea = From dr As DataRow In nwTable2.Rows Select ELEVFT = dr("ELEVFT"), WSTNUM = dr("WSTNUM"), SUBBASIN = dr("SUBBASIN") Distinct
            For Each lWeaRow In uniqueWea
                nwIsTable.Rows.Add(lWeaRow.WSTNUM, lWeaRow.ELEVFT)
            Next


            Return lfNames
        Catch ex As Exception
            MessageBox.Show("Error in assigning weather stations!" & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' True when PREC_NLDAS exists on its own, or when PREC_NCDC exists together with ATEM, PEVT
    ''' and SOLR. Only field presence is tested, not the values.
    ''' </summary>
    Public Function CheckIfMetAssignedOLD(lSubbasinLayerIndex) As Boolean
        Dim lFIDField As Integer = FieldIndex(lSubbasinLayerIndex, "SUBBASIN")

        If IsField(lSubbasinLayerIndex, "PREC_NLDAS") = True Or (IsField(lSubbasinLayerIndex, "PREC_NCDC") = True AndAlso _
                                                          IsField(lSubbasinLayerIndex, "ATEM") = True AndAlso IsField(lSubbasinLayerIndex, "PEVT") = True _
                                                          AndAlso IsField(lSubbasinLayerIndex, "SOLR") = True) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Requires PREC, ATEM, PEVT and SOLR fields all to exist. WIND, DEWP and CLOU are not checked,
    ''' so a layer missing them still returns True.
    ''' </summary>
    Public Function CheckIfMetAssigned(lSubbasinLayerIndex) As Boolean
        Dim lFIDField As Integer = FieldIndex(lSubbasinLayerIndex, "SUBBASIN")

        If IsField(lSubbasinLayerIndex, "PREC") = True AndAlso (IsField(lSubbasinLayerIndex, "ATEM") = True AndAlso IsField(lSubbasinLayerIndex, "PEVT") = True _
                                                          AndAlso IsField(lSubbasinLayerIndex, "SOLR") = True) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Copies each subbasin's station id from alstStation into the PrecSta of the clsWeather at the
    ''' same index. Both collections need at least aNumSubbasins items, and index lsub must mean the
    ''' same subbasin in both.
    ''' </summary>
    Private Sub FillWeatherTable(ByRef alstStation As atcUtility.atcCollection, ByRef alstClimateStaByBasin As atcCollection, ByVal aNumSubbasins As Integer, ByVal aFieldIndex As Integer)
        For lsub As Integer = 0 To aNumSubbasins - 1
            Dim lWeather As New clsWeather(Nothing, Nothing, Nothing, Nothing, Nothing)
            ' The object created on the line above is replaced right away by the collection's
            ' existing item. That item is changed and stored back at the same index.
            lWeather = DirectCast(alstClimateStaByBasin.Item(lsub), clsWeather)
            lWeather.PrecSta = CStr(alstStation.Item(lsub))
            alstClimateStaByBasin.Item(lsub) = lWeather
            lWeather = Nothing
        Next
    End Sub
    ''' <summary>
    ''' Adds one row per subbasin feature and model land use, so 3 subbasins with 4 land uses add 12
    ''' rows. Returns the table's total row count, which includes any rows already present, so
    ''' callers clear it first.
    ''' </summary>
    Friend Function FillWatershedPhysical(ByRef aDataTable As DataTable, ByVal lSubbasinLayerIndex As Integer, ByVal lReachLayerIndex As Integer) As Integer
        Try
            Dim lSlope As Single
            Dim lAvgElev As Single
            Dim lElevFieldIndex As Integer
            Dim lSlope1FieldIndex As Integer
            'fill default water state variables and initial concentrations
            For LSPCSubbasinID As Integer = 0 To NumFeatures(lSubbasinLayerIndex) - 1
                ' The field indexes are looked up again on every feature. lstSUBBASINS must list
                ' the subbasins in the same order as the layer's features.
                lElevFieldIndex = FieldIndex(lSubbasinLayerIndex, "MEANELEV")
                lSlope1FieldIndex = FieldIndex(lSubbasinLayerIndex, "SLO1")
                lAvgElev = FieldValue(lSubbasinLayerIndex, LSPCSubbasinID, lElevFieldIndex) * 3.28
                lSlope = FieldValue(lSubbasinLayerIndex, LSPCSubbasinID, lSlope1FieldIndex)

                For lLandProgramID As Integer = 0 To numModelLanduse - 1
                    ' The slope comes from SLO1 and 300.0 is fixed for every row. MEANELEV (m), in
                    ' feet, fills both elevation columns.
                    aDataTable.Rows.Add(lstSUBBASINS(LSPCSubbasinID), lstDELUID(lLandProgramID), lSlope, _
                        300.0, lAvgElev, lAvgElev)
                Next
            Next
            ' On an exception, 0 is returned after the message box, and any rows added before the
            ' failure stay in the table.
            Return aDataTable.Rows.Count
        Catch ex As Exception
            Dim msg As String = "Error in FillWatershedPhysical routine!" & vbCrLf & ex.Message & vbCrLf & ex.StackTrace
            MessageBox.Show(msg, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Seeds numBasins × numModelLanduse rows with zero values, giving one row per subbasin and
    ''' land use pair. Returns the table's total row count.
    ''' </summary>
    Friend Function FillEMC(ByRef aDataTable As DataTable) As Integer
        For lSubbasinId As Integer = 0 To numBasins - 1
            For lLandProgramID As Integer = 0 To numModelLanduse - 1
                aDataTable.Rows.Add(lstSUBBASINS(lSubbasinId), lstDELUID(lLandProgramID), 0, 0.0, 0.0, 0.0)
            Next
        Next
        Return aDataTable.Rows.Count
    End Function
    ''' <summary>
    ''' Each subbasin and land use pair gets a row with constituent 0 plus one row per entry of
    ''' lstDWQID. For example, 2 subbasins × 3 land uses × (1 + 4 parameters) gives 30 rows.
    ''' </summary>
    Friend Function FillTMDLTable(ByRef aDataTable As DataTable) As Integer
        For lSubbasinId As Integer = 0 To numBasins - 1
            For lLandProgramID As Integer = 0 To numModelLanduse - 1
                aDataTable.Rows.Add(lstSUBBASINS(lSubbasinId), lstDELUID(lLandProgramID), 0, 0.0)
                For lQual As Integer = 0 To numWQParam - 1
                    aDataTable.Rows.Add(lstSUBBASINS(lSubbasinId), lstDELUID(lLandProgramID), lstDWQID(lQual), 0.0)
                Next
            Next
        Next
        Return aDataTable.Rows.Count
    End Function
    ''' <summary>
    ''' Clearing WCSForm and removing the GisUtil.Progress handler stops later progress events from
    ''' reaching UpdProg on this form after Dispose.
    ''' </summary>
    Private Sub frmLSPCBasins_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        WCSForm = Nothing
        RemoveHandler GisUtil.Progress, AddressOf UpdProg
        Me.Dispose()
    End Sub
    Private Sub cboDEM_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDEM.SelectedIndexChanged
        ' Calculate is enabled only when both a DEM and a reach layer are chosen. The second test
        ' overrides the first assignment.
        If cboDEM.SelectedIndex = -1 Then
            mnuCalculate.Enabled = False
        Else
            mnuCalculate.Enabled = True
            If cboReach.SelectedIndex = -1 Then
                mnuCalculate.Enabled = False
            Else
                mnuCalculate.Enabled = True
            End If
            Dim lDEMLayerKey As String = cboDEM.Items(cboDEM.SelectedIndex)
            Dim lDEMLayerIndx As Integer = LayerIndex(lDEMLayerKey)
            Dim lDEMFileName As String = GisUtil.LayerFileName(lDEMLayerIndx)

            ' A DEM path containing \ned\ or \elev_cm selects unit item 2. Any other path selects
            ' item 1, and the user can still change it.
            If lDEMFileName.IndexOf("\ned\") > -1 Or lDEMFileName.IndexOf("\elev_cm") > -1 Then
                cboUnits.SelectedIndex = 2
            Else
                cboUnits.SelectedIndex = 1
            End If
        End If
    End Sub
    ''' <summary>
    ''' Besides gating Calculate on a DEM being chosen, this records the chosen layer name in
    ''' SubbasinLayer and fixes SubbasinField to SUBBASIN.
    ''' </summary>
    Private Sub cboLayer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLayer.SelectedIndexChanged
        If cboLayer.SelectedIndex = -1 Then
            mnuCalculate.Enabled = False
            Exit Sub
        Else
            If cboDEM.SelectedIndex = -1 Then
                mnuCalculate.Enabled = False
            Else
                mnuCalculate.Enabled = True
                SubbasinLayer = cboLayer.Text
                SubbasinField = "SUBBASIN"
            End If
        End If
    End Sub
    Private Sub cboReach_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboReach.SelectedIndexChanged
        If cboReach.SelectedIndex = -1 Then
            mnuCalculate.Enabled = False
            Exit Sub
        Else
            If cboDEM.SelectedIndex = -1 Then
                mnuCalculate.Enabled = False
            Else
                mnuCalculate.Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Works on the layers named LSPCSubbasins and LSPCReaches rather than the combo choices, so
    ''' SetGISLayers must have produced them first. cboLayer is checked only for having a selection.
    ''' </summary>
    Private Sub CalculateLSPCGisParameters()
        'check and add SUBBASIN and StreamLink field
        Debug.WriteLine("Entering CalculateLSPCGisParameters...")
        Dim lSubbasinLayerName As String = "LSPCSubbasins"
        Dim lDEMLayerKey As String = cboDEM.Items(cboDEM.SelectedIndex)
        Dim lDEMLayerIndx As Integer

        Dim lUnitsFactor As String = cboUnits.Items(cboUnits.SelectedIndex)

        Dim ReachLayer As String = "LSPCReaches"
        Dim lSubbasinLayerIndx As Integer = LayerIndex(lSubbasinLayerName)
        Dim lReachLayerIndx As Integer = LayerIndex(ReachLayer)

        lDEMLayerIndx = LayerIndex(lDEMLayerKey)

        Dim nSubbasins As Integer = NumFeatures(lSubbasinLayerIndx)
        Dim FID As Integer
        SubbasinLayer = LayerFileName(lSubbasinLayerIndx)
        Debug.WriteLine("SubbasinLayer in CalcLSPCGisParameters =" & SubbasinLayer)
        pProgressStatus.ProgressLabel = lblDefine
        If cboLayer.SelectedIndex > -1 Then
            'check if the basin layer has SUBBASIN field, if not add it
            If IsField(lSubbasinLayerIndx, "SUBBASIN") Then
                FID = FieldIndex(lSubbasinLayerIndx, "SUBBASIN")
            Else
                ' A newly added SUBBASIN field is numbered 1..n in feature order. An existing
                ' field is used as it is.
                FID = AddField(lSubbasinLayerIndx, "SUBBASIN", 0, 10)
                'assign the unique FID for the subbasin
                Dim n As Integer = NumFeatures(lSubbasinLayerIndx)
                For j As Integer = 1 To n
                    Logger.Status("Assigning Subbasin Numbers (" & j.ToString & " of " & nSubbasins.ToString & ")")
                    SetFeatureValue(lSubbasinLayerIndx, FID, j - 1, j)
                Next
            End If
        Else
            Logger.Msg("No Subbasin Layer To Calculate Parameters For!")
            Exit Sub
        End If

        ' Table 0 is cleared and filled by CalculateSubbasinParameters, then passed again to
        ' FillSubbasinTable after the reaches are computed.
        Dim nwTable As DataTable = LSPCDataSet.Tables(0) 'add parameters here
        nwTable.Clear()

        If cboLayer.SelectedIndex > -1 Then
            CalculateSubbasinParameters(nwTable, lSubbasinLayerName, lDEMLayerKey, lUnitsFactor)
            dgvBasins.DataSource = nwTable
            pnlBasins.Dock = DockStyle.Fill
            pnlBasins.BringToFront()
        Else
            Logger.Msg("No Subbasin Layer To Calculate Parameters For")
            Exit Sub
        End If

        Dim nwTable1 As DataTable
        Dim errMsg As String = ""

        nwTable1 = LSPCDataSet.Tables(LSPCDataSet.Tables.IndexOf("dtReach"))
        nwTable1.Clear()
        ' Reach parameters go into the dtReach table, looked up by name, using the project's
        ' stream layer and the same units choice as the subbasins.
        CalculateReaches(nwTable1, lSubbasinLayerName, ReachLayer, cboDEM.Items(cboDEM.SelectedIndex), False, False, errMsg, Project.StreamLayer, lUnitsFactor)
        dgvReach.DataSource = nwTable1


        'Fill the LSPC Input Tables
        nwTable = LSPCDataSet.Tables(0)
        ' The subbasin layer index is looked up again rather than reused from the top of the
        ' method.
        lSubbasinLayerIndx = LayerIndex(lSubbasinLayerName)
        FillSubbasinTable(nwTable, lSubbasinLayerIndx)

        Cursor.Current = Cursors.WaitCursor

        'fill everything
        GenerateSubbasinLanduseSoils()

        Cursor.Current = Cursors.Default

        If tabWCS.TabPages.Contains(TabLSPCTable) = False Then
            tabWCS.TabPages.Add(TabLSPCTable)
        End If
        tabWCS.SelectedTab = TabLSPCTable

        treeLSPC.ExpandAll()
        ' The physical and TMDL fills below read lstSUBBASINS, lstDELUID, numModelLanduse,
        ' numBasins and numWQParam. These must already describe the current subbasins and land
        ' uses.
        SetModelParameters(LSPCDataSet)

        'fill the basin physical table
        Dim lPhyDataTable As DataTable = LSPCDataSet.Tables(5)
        ' The copied layer, as above: selecting the table tab has set SubbasinLayer to the chosen layer.
        lSubbasinLayerIndx = LayerIndex(lSubbasinLayerName)
        lReachLayerIndx = LayerIndex(Project.StreamLayer)
        lPhyDataTable.Clear()
        FillWatershedPhysical(lPhyDataTable, lSubbasinLayerIndx, lReachLayerIndx)
        lPhyDataTable = Nothing

        Dim lTmdlDt As DataTable = LSPCDataSet.Tables(19)
        lTmdlDt.Clear()
        FillTMDLTable(lTmdlDt)
        lTmdlDt = Nothing
    End Sub

    ''' <summary>
    ''' Reloads land use and soil results from OutputFolder\&lt;project name&gt;_LanduseSoil.txt.
    ''' The file holds three blocks, each a count line followed by that many tab-separated lines: 4
    ''' fields for Tables(3), 3 for Tables(2) and 3 for Tables(9).
    ''' </summary>
    Private Function IsPreviousProcessedLULCSoils() As Boolean
        IsPreviousProcessedLULCSoils = False
        Dim lLULCSoilFileName As String = System.IO.Path.GetFileNameWithoutExtension(GisUtil.ProjectFileName) & "_LanduseSoil.txt"
        Dim lFileName As String = OutputFolder & "\" & lLULCSoilFileName
        ' The feature count comes from the layer chosen in cboLayer, not from LSPCSubbasins.
        Dim lSubbasinLayerName As String = cboLayer.Items(cboLayer.SelectedIndex)
        Dim lSubbasinLayerIndex As Integer = LayerIndex(lSubbasinLayerName)
        Dim lNumFeature As Integer = NumFeatures(lSubbasinLayerIndex)
        If Not File.Exists(lFileName) Then
            Return False
        Else
            'import file
            Dim SR As StreamReader = New StreamReader(lFileName)
            'LanduseSoil
            Dim lLUTable As DataTable = LSPCDataSet.Tables(3)
            'Area each subbasin LanduseTable
            Dim lAreaLNDTable As DataTable = LSPCDataSet.Tables(2)
            'Subbasin Percent Impervious Area Table
            Dim lPERTable As DataTable = LSPCDataSet.Tables(9)
            ' The three tables are cleared before the file is validated, so a False return leaves
            ' them empty or partly filled.
            lLUTable.Clear()
            lAreaLNDTable.Clear()
            lPERTable.Clear()

            Logger.Status("Importing pre-processed soil/landuse data from " & lFileName)
            Try
                Dim lNumLue As Integer = CInt(SR.ReadLine())
                ' The first block's count must equal the feature count. For example, 24 lines in
                ' the file against a 25-feature layer returns False, and the data is then computed
                ' again instead.
                If Not lNumLue = lNumFeature Then
                    SR.Close()
                    Return False
                End If
                For lline As Integer = 0 To lNumLue - 1
                    ' A line with fewer tab-separated fields than the block expects throws here.
                    ' The Catch reports it and the result stays False.
                    Dim pline() As String = SR.ReadLine.Split(vbTab)
                    lLUTable.Rows.Add(pline(0), pline(1), pline(2), pline(3))
                Next
                lNumLue = CInt(SR.ReadLine())
                For lline As Integer = 0 To lNumLue - 1
                    Dim pline() As String = SR.ReadLine.Split(vbTab)
                    lAreaLNDTable.Rows.Add(pline(0), pline(1), pline(2))
                Next

                lNumLue = CInt(SR.ReadLine())
                For lline As Integer = 0 To lNumLue - 1
                    Dim pline() As String = SR.ReadLine.Split(vbTab)
                    lPERTable.Rows.Add(pline(0), pline(1), pline(2))
                Next

                IsPreviousProcessedLULCSoils = True
            Catch ex As Exception
                modLSPC.ErrorMsg("Unable to read GIS processed landuse/soil file: " & lFileName, ex)
                IsPreviousProcessedLULCSoils = False
            End Try

            SR.Close()
            SR.Dispose()
            Return IsPreviousProcessedLULCSoils
        End If
    End Function

    ''' <summary>
    ''' Removing any existing Outlets layer first keeps repeated runs from stacking duplicate
    ''' layers. The subbasin .prj is copied next to the outlet shapefile so the new layer gets the
    ''' same projection.
    ''' </summary>
    Private Sub AddOutletsLayer(ByVal lSubbasinThemeName As String, ByVal lOutletShapeFileName As String)
        'take the subbasin layer prj file and output to the lOutletShapeFileName prj file
        Dim lSubbasinLayerIndx As Integer = LayerIndex(lSubbasinThemeName)
        If IsLayer("Outlets") Then RemoveLayer(LayerIndex("Outlets"))
        Dim strPrjFile As String = FilenameSetExt(LayerFileName(lSubbasinLayerIndx), "prj")
        If FileExists(strPrjFile, False, True) Then
            FileCopy(strPrjFile, FilenameSetExt(lOutletShapeFileName, "prj"))
        End If

        Dim lNewLayer As MapWindow.Interfaces.Layer = pMapWin.Layers.Add(lOutletShapeFileName, "Outlets")
        If lNewLayer IsNot Nothing Then
            With lNewLayer
                .Color = Color.Cyan
                .OutlineColor = .Color
                .LineOrPointSize = 5
            End With
        End If
    End Sub
    Private Sub SetGISLayers()
        ' All six pickers must be set: subbasin, DEM, units, reach, met stations and NLDAS gauge.
        If Not cboLayer.SelectedIndex > -1 OrElse Not cboDEM.SelectedIndex > -1 OrElse _
            Not cboUnits.SelectedIndex > -1 OrElse Not cboReach.SelectedIndex > -1 OrElse _
             Not cboMetStations.SelectedIndex > -1 OrElse Not cboNLDASgage.SelectedIndex > -1 Then
            MsgBox("Please specify missing layer!")
            Exit Sub
        End If
        ' The copy must come first, because CheckIfHaveSubbasinField looks up the layer named
        ' LSPCSubbasins.
        CopyInputSubbasinReachLayers()
        CheckIfHaveSubbasinField()
    End Sub

    ''' <summary>
    ''' When SUBBASIN is missing, it is added and filled from StreamLink per feature, or numbered
    ''' 1..n in feature order when StreamLink is also missing. CInt throws on
    ''' a non-numeric value, and nothing here catches it.
    ''' </summary>
    Private Sub CheckIfHaveSubbasinField()
        Debug.WriteLine("CheckIfHaveSubbasinField ...")
        Dim lSubbasinLayerName As String = "LSPCSubbasins"
        Dim lSubbasinLayerIndx As Integer = LayerIndex(lSubbasinLayerName)
        Dim nSubbasins As Integer = NumFeatures(lSubbasinLayerIndx)
        Dim lStreamLinkFieldIndex As Integer
        Dim lSUBBASINFieldIndex As Integer
        Dim lHasStreamLink As Boolean = IsField(lSubbasinLayerIndx, "StreamLink")
        If lHasStreamLink Then
            'subbasins come from the automatic delineation
            lStreamLinkFieldIndex = FieldIndex(lSubbasinLayerIndx, "StreamLink")
            Logger.Status("Subbasins auto delineated Import Taudem routines ...")
            Debug.WriteLine("Subbasins auto delineated Import Taudem routines ...")
        End If

        ' An existing SUBBASIN field is left untouched, even when StreamLink is also present.
        If IsField(lSubbasinLayerIndx, "SUBBASIN") Then
            lSUBBASINFieldIndex = FieldIndex(lSubbasinLayerIndx, "SUBBASIN")
        Else
            lSUBBASINFieldIndex = AddField(lSubbasinLayerIndx, "SUBBASIN", 0, 10)
            Dim n As Integer = NumFeatures(lSubbasinLayerIndx)
            For j As Integer = 1 To n
                Logger.Progress("Assigning Subbasin from delineated basin", j, n)
                ' With StreamLink, a feature whose StreamLink is 17 gets SUBBASIN 17. Without it,
                ' the third feature gets 3.
                Dim subBasinValue As String = If(lHasStreamLink, FieldValue(lSubbasinLayerIndx, j - 1, lStreamLinkFieldIndex), j.ToString)
                SetFeatureValue(lSubbasinLayerIndx, lSUBBASINFieldIndex, j - 1, CInt(subBasinValue))
            Next
        End If

    End Sub
#End Region 'Basin Methods

End Class
