' Builds the watershed characterization report as one HTML file and refills the soil and land use
' grids as it goes. ProcessSoilsAndLanduse drives the run: AppendSoilTable writes soil rows per
' subbasin, ProcessLanduseTable tabulates land use areas and rebuilds the dtlulc table,
' AppendLanduseTable turns those areas into a detail table and a summary table, and the point
' source table is added last when enabled. The methods share form state such as LSPCDataSet,
' dictLanduse, SubbasinLayer, SubbasinField and DistFactor. ProcessLanduseTable must run before
' AppendLanduseTable, because it fills the area dictionary and sets SubbasinField. Subbasin areas
' come from the polygon layer in acres, and every percentage is a share of that polygon area.
Imports MapWinGIS
Imports System.IO
Imports atcUtility
Imports atcData
Imports MapWinUtility
Imports OfficeOpenXml
Imports MapWinInterfaces
Imports System.Data.SQLite
Imports atcMwGisUtility
Imports HTMLBuilder
Imports MathNet
Imports System.Math

Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

#Region "Variable Declarations"

#End Region

#Region "HTML/Log Methods"
    ''' <summary>
    ''' Returns the full path of the saved .htm file, or Nothing when any step throws. The exception
    ''' is shown in a message box with its stack trace and is not rethrown, so callers must test for
    ''' Nothing.
    ''' </summary>
    Friend Function ProcessSoilsAndLanduse() As String

        'Create the HTML file
        Dim hb As New clsHTMLBuilder

        hb.AppendHeading(clsHTMLBuilder.enumHeading.Heading2, clsHTMLBuilder.enumAlign.AlignCenter, "Watershed Characterization")
        ' Opens a borderless full-width layout table, and each section below appends its own
        ' tables to the same builder after it.
        hb.AppendTable(100, clsHTMLBuilder.enumWidthUnits.PercentOfDisplay, clsHTMLBuilder.enumBorderStyle.NoBorder, 1, clsHTMLBuilder.enumDividerStyle.NoDivider)
        hb.AppendTableColumn("", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignDefault, 200, clsHTMLBuilder.enumWidthUnits.Pixels, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue) 'first column sets row headings, which needs wider column width 
        hb.AppendTableColumn("", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignDefault, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue) 'subsequent columns are the same, so the width here is set to 0

        Dim strFile As String
        Try
            'Generate soil group table
            Debug.WriteLine("Generating soil groups ...")
            ' AppendSoilTable catches and reports its own errors, so a soil failure does not stop
            ' the land use tables from being written.
            Call AppendSoilTable(hb)

            'Generate landuse group tables
            Debug.WriteLine("Generating landuse groups ...")
            ' Filled through the ByRef parameter of ProcessLanduseTable, keyed by subbasin ID and
            ' then by land use ID, with the area that the land use tables print in the acre
            ' columns.
            Dim lssubArea As New SortedDictionary(Of String, SortedDictionary(Of String, Single))
            ' This call must come first: it fills lssubArea and sets SubbasinField, which
            ' AppendLanduseTable checks before doing any work.
            Call ProcessLanduseTable(lssubArea)
            Call AppendLanduseTable(hb, lssubArea)

            If WithPointSources = True Then
                ' Point source rows are appended only when WithPointSources is set, after all soil
                ' and land use tables.
                Call AppendPCSTable(hb)
            End If

            'Save the HTML file
            If Not My.Computer.FileSystem.DirectoryExists(OutputFolder) Then My.Computer.FileSystem.CreateDirectory(OutputFolder)
            ' The report name comes from the project file name, so each run for the same project
            ' overwrites the earlier report in OutputFolder.
            Dim lsFilename As String = System.IO.Path.GetFileNameWithoutExtension(GisUtil.ProjectFileName) & ".htm"
            strFile = OutputFolder & "\" & lsFilename
            hb.Save(strFile)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Error in Processing Soils and Landuse" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
        Return strFile

    End Function

    ''' <summary>
    ''' Writes one HTML row per subbasin and soil with positive area, plus a totals row for each
    ''' subbasin. It collects the same rows in dtSoil for FillSoilMappingTable and then shows the
    ''' hydrologic group table in dgvSoils.
    ''' </summary>
    Private Sub AppendSoilTable(ByVal hb As clsHTMLBuilder)

        'Add soil group tables
        Logger.Status("Generating soil groups ...")

        ' Holds one row per subbasin and soil (integer subbasin, hydrologic group, area, percent),
        ' and exists only to feed FillSoilMappingTable.
        Dim dtSoil As New DataTable 'To hold soil table for soil mapping

        dtSoil.Columns.Add("SUBBASIN", GetType(Integer))
        dtSoil.Columns.Add("SoilGroup", GetType(String))
        dtSoil.Columns.Add("Area", GetType(Single))
        dtSoil.Columns.Add("PercentArea", GetType(Single))
        dtSoil.TableName = "dtsoil"

        Dim ls As String
        ' The table is found by name. If dtHydGroup is missing, IndexOf gives -1 and Item throws
        ' outside the Try, so the error reaches the caller's message box.
        Dim IndexHydGroupTable As Integer = LSPCDataSet.Tables.IndexOf("dtHydGroup")
        Dim DatatableHydGroupTable As DataTable = LSPCDataSet.Tables.Item(IndexHydGroupTable)
        Dim lssubSoil As New SortedDictionary(Of String, SortedDictionary(Of String, Single))

        ' Sets the shared field name that the land use methods also rely on.
        SubbasinField = "SUBBASIN"

        Try
            GisUtil.Cancel = False

            ls = "Soil Characteristics by Soil Map Units" 'Change the tilte

            hb.AppendHeading(clsHTMLBuilder.enumHeading.Heading4, clsHTMLBuilder.enumAlign.AlignLeft, ls)
            hb.AppendTable(70, clsHTMLBuilder.enumWidthUnits.PercentOfDisplay, clsHTMLBuilder.enumBorderStyle.HorizVertLines, 1, clsHTMLBuilder.enumDividerStyle.Default)
            hb.AppendTableColumn("Subbasin Name", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignCenter, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
            hb.AppendTableColumn("Soil ID", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignCenter, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
            hb.AppendTableColumn("Soil Name", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignLeft, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
            hb.AppendTableColumn("Hyd. Soil Group", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignCenter, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
            hb.AppendTableColumn("Area (ac)", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignRight, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
            hb.AppendTableColumn("Portion of Watershed (%)", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignRight, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)

            ' Layer and field indices are resolved once and reused for every FindFeatureIndex
            ' lookup below.
            Dim lSubbasinLayerIndex As Integer = GisUtil.LayerIndex(SubbasinLayer)
            Dim lSubbasinFieldIndex As Integer = GisUtil.FieldIndex(lSubbasinLayerIndex, SubbasinField)

            ' Returns subbasin ID, then soil ID, then area. On Nothing the sub leaves at once, and
            ' Finally still clears the status text.
            lssubSoil = Me.TabulateProcessedSoils(SubbasinLayer)
            If lssubSoil Is Nothing Then Exit Sub

            Dim lsubbasinID As String
            For Each ksubSoil As KeyValuePair(Of String, SortedDictionary(Of String, Single)) In lssubSoil
                lsubbasinID = ksubSoil.Key
                Dim feature As Integer = GisUtil.FindFeatureIndex(lSubbasinLayerIndex, lSubbasinFieldIndex, lsubbasinID)
                ' Polygon area in map units squared is divided by DistFactor squared and by
                ' 4046.86 square meters per acre. For example, with DistFactor 1 a polygon of
                ' 809,372 gives 809372 / 4046.86 = 200 ac.
                Dim Area_ac As Single = GisUtil.FeatureArea(lSubbasinLayerIndex, feature) / (DistFactor ^ 2 * 4046.86) 'convert m^2 to acre
                Dim lsoilarea As Single = 0.0
                For Each ksoil As KeyValuePair(Of String, Single) In ksubSoil.Value
                    Dim lAtt As String = ksoil.Key          'Soil ID from parameter table
                    Dim lSoilname As String = ""
                    Dim SoilHyrdGroup As String = ""
                    Dim lsoil As clsSoil = Nothing
                    ' Soil IDs missing from dictSoil are still listed, with a blank name and a
                    ' blank hydrologic group.
                    If dictSoil.TryGetValue(lAtt, lsoil) Then
                        lSoilname = lsoil.Name
                        SoilHyrdGroup = lsoil.Group
                    End If

                    lsoilarea = ksoil.Value
                    ' Zero or negative soil areas are left out of both the HTML table and dtSoil.
                    If lsoilarea > 0 Then
                        ' The percent is the soil area over the polygon area, so 50 ac in a 200 ac
                        ' subbasin prints 25.00. The dtSoil row converts the subbasin ID with
                        ' CInt, which throws on a non-numeric ID; the Catch below then reports it.
                        hb.AppendTableRow(New String() {lsubbasinID, lAtt, lSoilname, SoilHyrdGroup, lsoilarea.ToString("0.0"), (lsoilarea * 100.0F / Area_ac).ToString("0.00")})
                        'Add the Soil Hydrologic group data
                        dtSoil.Rows.Add(CInt(lsubbasinID), SoilHyrdGroup, lsoilarea, (lsoilarea * 100.0F / Area_ac))
                    End If
                Next

                ' The totals row shows the polygon area and a fixed 100.00, not the sum of the
                ' soil rows above, so the soil rows need not add up to it.
                hb.AppendTableRow(New String() {lsubbasinID, "", "Totals", "", Area_ac.ToString("0.0"), "100.00"})
            Next

            hb.AppendTableEnd()

            ' The per-soil rows and the hydrologic group table are both passed in, and the grid is
            ' bound to the hydrologic group table afterwards.
            Call FillSoilMappingTable(dtSoil, DatatableHydGroupTable, lSubbasinLayerIndex)

            dtSoil = Nothing

            dgvSoils.DataSource = DatatableHydGroupTable

        Catch ex As Exception
            ' Errors are reported and swallowed, so the caller goes on to the land use steps.
            ErrorMsg("", ex)
        Finally
            Logger.Status("")
        End Try
    End Sub

    ''' <summary>
    ''' Regroups the land use areas by description and then writes two tables. The first lists every
    ''' subbasin and description with area and percent; the second is a matrix with one row per
    ''' subbasin and one column per description. IDs never seen before are also added to
    ''' dictLanduse.
    ''' </summary>
    Private Sub AppendLanduseTable(ByVal hb As clsHTMLBuilder, ByRef dictAreaSum As SortedDictionary(Of String, SortedDictionary(Of String, Single)))

        Dim lsubFieldIndex As Integer
        Dim lSubLayerIndex As Integer
        Dim ls As String

        Try

            GisUtil.Cancel = False

            ' SubbasinField is normally set by ProcessLanduseTable, which the caller runs first.
            If String.IsNullOrEmpty(SubbasinLayer) Or String.IsNullOrEmpty(SubbasinField) Then
                WarningMsg("One or more layers or fields have not been specified.")
                Exit Sub
            End If

            lSubLayerIndex = GisUtil.LayerIndex(SubbasinLayer)
            lsubFieldIndex = GisUtil.FieldIndex(lSubLayerIndex, SubbasinField) 'Index of ID from subbasin layer

            'dictAreaSum contains all the landuse information (and area)
            'so, read in the area sum information for the landuse.
            'We will use dictAreaSum to create plsubDescr for subbasin name and area
            Dim plsubDescr As New SortedDictionary(Of String, SortedDictionary(Of String, clsLanduse))

            'plsubDescr has landuse name and area
            For Each ksubArea As KeyValuePair(Of String, SortedDictionary(Of String, Single)) In dictAreaSum
                ' Despite its name, this key is the subbasin ID.
                Dim plslandname As String = ksubArea.Key 'lsubID()
                Dim plsLanduses As New SortedDictionary(Of String, clsLanduse)
                For Each kLand As KeyValuePair(Of String, Single) In ksubArea.Value
                    ' Angle brackets become parentheses before the lookup and before printing, so
                    ' a dictLanduse key that still contains < or > will not match.
                    Dim plslanduseID As String = kLand.Key.Replace("<", "(").Replace(">", ")")
                    Dim larea As Single = kLand.Value 'in square unit

                    Dim ldescr As String 'decriptor is not posted
                    ' The fallback description is the ID in proper case, so "open water" becomes
                    ' "Open Water".
                    ldescr = StrConv(plslanduseID, VbStrConv.ProperCase)

                    Dim modeldescr As clsLanduse = Nothing
                    ' A non-empty name from dictLanduse for the current LanduseType replaces the
                    ' fallback.
                    If dictLanduse(LanduseType).TryGetValue(plslanduseID, modeldescr) Then
                        If Not String.IsNullOrEmpty(modeldescr.Name) Then ldescr = modeldescr.Name
                    End If

                    'add only positive valued area
                    If larea > 0 Then
                        ' Rows are grouped by description. For example, IDs "41" with 10 ac and
                        ' "43" with 5 ac, both named Forest, become one entry with ID "41; 43" and
                        ' 15 ac.
                        If plsLanduses.ContainsKey(ldescr) Then
                            plsLanduses.Item(ldescr).ID &= "; " & plslanduseID
                            plsLanduses.Item(ldescr).Area += larea
                        Else
                            'Add new one
                            Dim plslanduse = New clsLanduse(plslanduseID, ldescr, larea)
                            plsLanduses.Add(ldescr, plslanduse)
                        End If
                    End If

                    'add the landuse not in the data dictionary, if there is the landuse observed in the land use layer
                    If Not dictLanduse(LanduseType).ContainsKey(plslanduseID) Then
                        ' Any ID not yet in the shared dictionary is added with its description
                        ' and zero area, even when its area here was zero, so dictLanduse grows
                        ' with each new code.
                        dictLanduse(LanduseType).Add(plslanduseID, New clsLanduse(plslanduseID, ldescr, 0))
                    End If
                Next

                plsubDescr.Add(plslandname, plsLanduses)

            Next

            'Add area table
            ls = "Land Use Distribution by Subbasin & Landuse"

            hb.AppendHeading(clsHTMLBuilder.enumHeading.Heading4, clsHTMLBuilder.enumAlign.AlignLeft, ls)
            hb.AppendTable(100, clsHTMLBuilder.enumWidthUnits.PercentOfDisplay, clsHTMLBuilder.enumBorderStyle.HorizVertLines, 1, clsHTMLBuilder.enumDividerStyle.Default)
            hb.AppendTableColumn("Subbasin Name", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignCenter, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
            ' LanduseIDShown controls both this header and the row layouts below, and the two must
            ' agree in column count.
            If LanduseIDShown Then
                hb.AppendTableColumn("Land Use ID", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignLeft, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
            End If
            hb.AppendTableColumn("Description", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignLeft, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
            hb.AppendTableColumn("Area (ac)", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignRight, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
            hb.AppendTableColumn("Portion of Watershed (%)", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignRight, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)

            Dim lsubID As String

            'Loop subbasin, Land use will be placed in the row and subbasin is in the row
            For Each ksubArea As KeyValuePair(Of String, SortedDictionary(Of String, clsLanduse)) In plsubDescr
                lsubID = ksubArea.Key
                Dim feature As Integer = GisUtil.FindFeatureIndex(lSubLayerIndex, lsubFieldIndex, lsubID)
                Dim Area_ac As Single = GisUtil.FeatureArea(lSubLayerIndex, feature) / (DistFactor ^ 2 * 4046.86) 'convert m^2 to acre

                ' Rows come out in description order because the inner dictionary is keyed by
                ' description. A merged entry shows all its IDs in the ID column.
                For Each kLand As KeyValuePair(Of String, clsLanduse) In ksubArea.Value
                    Dim lAtt As String = kLand.Value.ID          'Landuse ID from parameter table
                    Dim pestApp_lbs As Double, lPestArea As Double

                    Dim lDescr As String

                    lDescr = kLand.Value.Name
                    pestApp_lbs = kLand.Value.Area
                    ' Despite its name, pestApp_lbs holds the land use area. The percent is that
                    ' area over the polygon area, so 15 of 200 ac prints 7.50.
                    lPestArea = pestApp_lbs * 100 / Area_ac

                    If LanduseIDShown Then
                        hb.AppendTableRow(New String() {lsubID, lAtt, lDescr, pestApp_lbs.ToString("0.0"), lPestArea.ToString("0.00")})
                    Else
                        hb.AppendTableRow(New String() {lsubID, lDescr, pestApp_lbs.ToString("0.0"), lPestArea.ToString("0.00")})
                    End If
                Next

                If LanduseIDShown Then
                    hb.AppendTableRow(New String() {lsubID, "", "Totals", Area_ac.ToString("0.0"), "100.00"})
                Else
                    hb.AppendTableRow(New String() {lsubID, "Totals", Area_ac.ToString("0.0"), "100.00"})
                End If
            Next
            hb.AppendTableEnd()


            'Reconstruct sunmary table (summarize the landuse data by subbasin)
            ls = "Land Use Area (ac) by Subbasin"

            ' Gathers the distinct descriptions across all subbasins; these become the matrix
            ' columns.
            Dim lLUName As New List(Of String)
            Dim lLU As String

            'Load land use list.
            For Each ksubArea As KeyValuePair(Of String, SortedDictionary(Of String, clsLanduse)) In plsubDescr
                For Each kLand As KeyValuePair(Of String, clsLanduse) In ksubArea.Value
                    lLU = kLand.Key 'landuse descripter
                    If Not lLUName.Contains(lLU) Then lLUName.Add(lLU) 'If new landuses added.
                Next
            Next

            ' Sorting fixes the column order, and each row below fills its cells in this same
            ' order.
            lLUName.Sort() 'Sort land use

            hb.AppendHeading(clsHTMLBuilder.enumHeading.Heading4, clsHTMLBuilder.enumAlign.AlignLeft, ls)
            hb.AppendTable(100, clsHTMLBuilder.enumWidthUnits.PercentOfDisplay, clsHTMLBuilder.enumBorderStyle.HorizVertLines, 1, clsHTMLBuilder.enumDividerStyle.Default)
            hb.AppendTableColumn("Subbasin Name", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignCenter, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)

            For Each lLUAddColumn As String In lLUName
                ' A space after each slash lets long headers wrap in the browser.
                hb.AppendTableColumn(lLUAddColumn.Replace("/", "/ "), clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignRight, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
            Next

            hb.AppendTableColumn("Totals", clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignRight, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)

            'Loop subbasin, Land use will be placed in the row and subbasin is in the row
            For Each ksubArea As KeyValuePair(Of String, SortedDictionary(Of String, clsLanduse)) In plsubDescr
                lsubID = ksubArea.Key
                Dim feature As Integer = GisUtil.FindFeatureIndex(lSubLayerIndex, lsubFieldIndex, lsubID)
                Dim Area_ac As Single = GisUtil.FeatureArea(lSubLayerIndex, feature) / (DistFactor ^ 2 * 4046.86) 'convert m^2 to acre
                ' The row is built cell by cell: the subbasin ID, one cell per entry in lLUName,
                ' then the total. That count must match the columns added above.
                hb.AppendTableRow()

                hb.AppendTableCell(lsubID)

                Dim larea As Single = 0.0
                Dim lLandUseID As Integer = 0

                For Each itemDescr As String In lLUName
                    For Each kLand As KeyValuePair(Of String, clsLanduse) In dictLanduse(cboLanduse.SelectedIndex)
                        Dim lConversedLUName As String = kLand.Value.Name
                        If lConversedLUName.Contains(itemDescr) Then
                            lLandUseID = CInt(kLand.Value.ID)
                        End If
                    Next
                    ' A subbasin without a given description gets an empty cell, which keeps the
                    ' columns aligned.
                    If ksubArea.Value.ContainsKey(itemDescr) Then
                        larea = ksubArea.Value(itemDescr).Area
                        hb.AppendTableCell(larea.ToString("0.0"))
                    Else
                        hb.AppendTableCell("")
                    End If
                Next

                ' The total is the polygon area, not the sum of this row's cells.
                hb.AppendTableCell(Area_ac.ToString("0.0"))
                hb.AppendTableRowEnd()
            Next

            hb.AppendTableEnd()
        Catch ex As Exception
            ' Errors are reported and swallowed, and Finally resets the progress display in every
            ' case.
            ErrorMsg("", ex)
        Finally
            Logger.Progress("", 1, 1)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Tabulates land use area per subbasin into the ByRef dictionary, then rebuilds dtlulc from
    ''' dtProclulc and binds it to dgvLULC. Each input row becomes a pervious row and an impervious
    ''' row, plus a sinkhole row when procSink is set.
    ''' </summary>
    Private Sub ProcessLanduseTable(ByRef dictAreaSum As SortedDictionary(Of String, SortedDictionary(Of String, Single)))

        Dim LSPCDataTable As DataTable
        Dim LSPCDataRow As DataRow
        Dim LandUseDataTable As DataTable
        Dim IndexLanduseDataTable As Integer
        Dim IndexLSPCDataTable As Integer
        Dim lcname As String = String.Empty
        Dim lPerv_Area As Single
        Dim lImp_area As Single
        Dim lSinkhole_area As Single

        ' Both tables are found by name. There is no Try here, so a missing table makes Item throw
        ' up to the caller's message box.
        IndexLSPCDataTable = LSPCDataSet.Tables.IndexOf("dtlulc")
        IndexLanduseDataTable = LSPCDataSet.Tables.IndexOf("dtLanduseCode")

        LSPCDataTable = LSPCDataSet.Tables.Item(IndexLSPCDataTable)
        LandUseDataTable = LSPCDataSet.Tables.Item(IndexLanduseDataTable)

        SubbasinField = "SUBBASIN"

        LoadLanduseMap(LandUseDataTable)

        Dim dictTest As New SortedDictionary(Of String, SortedDictionary(Of String, Single))
        ' The returned dictionary becomes the caller's area table. On Nothing the sub leaves
        ' before dtlulc is cleared, so the grid keeps its earlier rows.
        dictAreaSum = TabulateProcessedNLCDFile(SubbasinLayer, dictTest)
        If dictAreaSum Is Nothing Then Exit Sub


        ' Clearing first makes each run replace the dtlulc rows instead of adding to them.
        LSPCDataTable.Clear()

        Dim lSubbasinIndex As Integer = 0
        Dim lLanduseIndex As Integer = 0

        'Find impervious and sinkhole landuse
        'NOTE: to find imp/sib landuse we need to understand the range of handled landuse type
        'as well as the range of ids 
        Dim lluse As clsLanduse = Nothing
        Dim luseimp As Integer = 0
        Dim luseSib As Integer = 0
        Dim mlucode As Integer = MaxLUCODE

        ' The offsets keep the derived codes clear of the real codes. With MaxLUCODE 95, code 41
        ' gives impervious 141 and sinkhole 541. With MaxLUCODE 2500, code 2100 gives 12100 and
        ' 52100. Outside both ranges the offsets stay 0, and the derived rows reuse the pervious
        ' code.
        If mlucode >= 0 AndAlso mlucode <= 99 Then
            'The range of handled landuse type is 0 to 99
            luseimp = 100
            luseSib = 500
        ElseIf mlucode >= 100 AndAlso mlucode <= 9999 Then
            'The range of handled landuse type is 100 to 9999
            luseimp = 10000
            luseSib = 50000
        End If


        ' Columns are read by position: subbasin, land use code, pervious area, impervious area,
        ' sinkhole area. CInt and CSng throw on a null cell.
        For Each LSPCDataRow In dtProclulc.Rows

            lSubbasinIndex = CInt(LSPCDataRow(0))
            lLanduseIndex = CInt(LSPCDataRow(1))
            lPerv_Area = CSng(LSPCDataRow(2))
            lImp_area = CSng(LSPCDataRow(3))
            lSinkhole_area = CSng(LSPCDataRow(4))

            ' Codes are matched to the String keys by their plain integer text, so a key stored as
            ' "021" misses code 21. A miss uses the code text as the name.
            If dictLanduse(LandLayerType).TryGetValue(lLanduseIndex, lluse) Then
                lcname = lluse.Name.ToString
            Else
                ' The Rows.Add calls below pass values in dtlulc column order: subbasin, code,
                ' name, area. The impervious and sinkhole names are this name with a prefix.
                lcname = lLanduseIndex.ToString
            End If

            'Add pervious area
            LSPCDataTable.Rows.Add(lSubbasinIndex, lLanduseIndex, lcname, lPerv_Area)

            'add impervious area
            'index numbers depend on LULC input codes.  For NLCD codes they are above
            LSPCDataTable.Rows.Add(lSubbasinIndex, lLanduseIndex + luseimp, "Impervious " & lcname, lImp_area)

            'add sinkhole area
            If procSink Then LSPCDataTable.Rows.Add(lSubbasinIndex, lLanduseIndex + luseSib, "Sinkhole " & lcname, lSinkhole_area)

        Next
        ' The grid shows the rebuilt dtlulc table, including the offset impervious and sinkhole
        ' codes.
        dgvLULC.DataSource = LSPCDataTable

    End Sub

End Class
