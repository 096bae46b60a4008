Imports System.IO
Imports System.Data.Common
Imports atcMwGisUtility
Imports MapWinUtility
Imports HTMLBuilder

' The members of frmLSPCBasins that its code calls and no file held.
Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

#Region "Project"

    ''' <summary>
    ''' The data set of the LSPC tables, in the order the code indexes them (names as the upload
    ''' and the setup export look them up).
    ''' </summary>
    Private Function CreateLSPCDataTables() As DataSet
        Dim ds As New DataSet("LSPC")
        Dim specs()() As String = {
            New String() {"dtbasin", "Subbasin:I", "Area(ac):S", "Elev(m):S", "Slope:S"},
            New String() {"dtreach", "REACH:I", "RCHID:I", "RGID:I", "TRGID:I", "CONTROL:I", "LAKEFLG:I", "INITDEPTH:S", "LENGHT:S", "SLOPE:S",
                          "WIDTH:S", "DEPTH:S", "R1:S", "R2:S", "W1:S", "MANNINGSN:S", "CRRAT:S", "KS:S", "OUTLET:I", "OUTLETRCH:I"},
            New String() {"dtHydGroup", "SUBBASIN:I", "DEFID:I", "SOILGROUP:T"},
            New String() {"dtlulc", "SUBBASIN:I", "LUCODE:I", "LUDESC:T", "AREA_AC:S"},
            New String() {"dtLanduseCode", "DELUID:I", "DELUNAME:T", "LUCODE:I", "LUDESC:T", "LU_PCT:S", "PERIMP:S"},
            New String() {"dtwatershed", "SUBBASIN:I", "DELUID:I", "SLSUR:S", "LSUR:S", "MELEVFT:S", "RMELEVFT:S"},
            New String() {"dtFTable"},
            New String() {"dtDMR", "PERMIT:T", "PIPE:T", "PARM:T", "NAME:T", "DATE:T", "FLOW_CFS:S", "CONC:S"},
            New String() {"dtPCSOUTLET", "PERMIT:T", "PIPE:T", "SUBBASIN:I"},
            New String() {"dtWEASTATION", "SUBBASIN:I", "PREC:T", "PEVT:T", "ATEM:T", "WIND:T", "SOLR:T", "DEWP:T", "CLOU:T", "AIRFILE:T", "WEAFILENUM:I"},
            New String() {"dtWEAMAP", "SUBBASIN:I", "WSTNUM:I", "FRACTION:S", "WSRANK:I", "ELEVFT:S", "AIRFILE:T"},
            New String() {"dtWEAFILE", "WFILEID:I", "FILENAME:T", "WFILETYPE:I"},
            New String() {"dtWEASTRUCT", "WFILETYPE:I", "WCOLUMN:I", "WPARMID:I"},
            New String() {"dtWEACOMBO", "WSTNUM:I", "WFILENUM:I", "WFILEID:I"},
            New String() {"dtWEAELEV", "WSTNUM:I", "ELEVATION_FT:S"},
            New String() {"dtWithdraw", "SUBBASIN:T", "PERMIT:T", "PIPE:T", "WD_Target:I"},
            New String() {"dtWQParam"},
            New String() {"dtSelParm"},
            New String() {"dtEMC", "SUBBASIN:I", "DELUID:I", "DWQID:I", "SQO:S", "ACQOP:S", "SQOLIM:S"},
            New String() {"dtTMDL", "SUBBASIN:I", "DELUID:I", "DWQID:I", "REDUCE:S"},
            New String() {"dtOtherParam"},
            New String() {"dtDefWQParam"}}
        For Each spec() As String In specs
            Dim dt As New DataTable(spec(0))
            For c As Integer = 1 To spec.Length - 1
                Dim nameType() As String = spec(c).Split(":"c)
                dt.Columns.Add(nameType(0), IIf(nameType(1) = "I", GetType(Integer), IIf(nameType(1) = "S", GetType(Single), GetType(String))))
            Next
            ds.Tables.Add(dt)
        Next

        ' Processed land use rows of a pre-processed GIS file: SUBBASIN, LUCODE, PERV_AC, IMP_AC, SINK_AC.
        If dtProclulc.Columns.Count = 0 Then
            dtProclulc.Columns.Add("SUBBASIN", GetType(Integer))
            dtProclulc.Columns.Add("LUCODE", GetType(Integer))
            dtProclulc.Columns.Add("PERV_AC", GetType(Single))
            dtProclulc.Columns.Add("IMP_AC", GetType(Single))
            dtProclulc.Columns.Add("SINK_AC", GetType(Single))
        End If
        Return ds
    End Function

    ''' <summary>
    ''' Copies the form's state into the project. Paths the form does not hold (yet) keep the
    ''' project's values.
    ''' </summary>
    Private Sub SetProject()
        If Not String.IsNullOrEmpty(ProjectDatabase) Then Project.ProjectDatabase = ProjectDatabase
        If Not String.IsNullOrEmpty(txtLSPCdb.Text) Then Project.UserDatabase = txtLSPCdb.Text
        If Not String.IsNullOrEmpty(WeatherDatabase) Then Project.WeatherDatabase = WeatherDatabase
        If Not String.IsNullOrEmpty(WeatherFolder) Then Project.WeatherFolder = WeatherFolder
        If Not String.IsNullOrEmpty(ImportedGISFile) Then Project.GISFile = ImportedGISFile
        If Not String.IsNullOrEmpty(DMRFile) Then Project.DMRFile = DMRFile
        If Not String.IsNullOrEmpty(txtLULCMAP.Text) Then Project.LUmapFile = txtLULCMAP.Text
        If cboLayer.SelectedIndex > -1 Then Project.SubbasinLayer = cboLayer.Text
        If cboReach.SelectedIndex > -1 Then Project.StreamLayer = cboReach.Text
        Project.isDefaultMDB = IIf(chkDB.Checked, "YES", "NO")
        Project.isDefaultLUMAP = IIf(chkLUMAP.Checked, "YES", "NO")
        Project.isPointSource = IIf(chkPS.Checked, "YES", "NO")
        Project.isSinkHole = IIf(chkSink.Checked, "YES", "NO")
        Project.PeriodFrom = PeriodFrom.ToString
        Project.PeriodTo = PeriodTo.ToString
    End Sub

    ''' <summary>
    ''' Lists the fields of the layer chosen in aLayerCbo in aFieldCbo and selects aSelected.
    ''' </summary>
    Private Sub FillFields(ByVal aLayerCbo As ComboBox, ByVal aFieldCbo As ComboBox, ByVal aSelected As String)
        aFieldCbo.Items.Clear()
        If aLayerCbo.SelectedIndex = -1 Then Exit Sub
        Dim lLayerIndex As Integer = GisUtil.LayerIndex(aLayerCbo.Text)
        For i As Integer = 0 To GisUtil.NumFields(lLayerIndex) - 1
            aFieldCbo.Items.Add(GisUtil.FieldName(i, lLayerIndex))
        Next
        If Not String.IsNullOrEmpty(aSelected) Then aFieldCbo.SelectedIndex = aFieldCbo.Items.IndexOf(aSelected)
    End Sub

#End Region

#Region "Project tab handlers"

    ''' <summary>
    ''' Shows the progress that GisUtil reports.
    ''' </summary>
    Private Sub UpdProg(ByVal aLabel As String, ByVal aCurrent As Integer, ByVal aLast As Integer)
        Logger.Progress(aLabel, aCurrent, aLast)
    End Sub

    Private Sub btnLUMAP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLUMAP.Click
        Dim openFileDialog1 As New OpenFileDialog()
        openFileDialog1.Title = "Open land use map file (.txt)"
        openFileDialog1.Filter = "txt files (*.txt)|*.txt|All files (*.*)|*.*"
        openFileDialog1.InitialDirectory = ProjectFolder
        openFileDialog1.CheckFileExists = True
        If openFileDialog1.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            txtLULCMAP.Text = openFileDialog1.FileName
            LandUseMapName = txtLULCMAP.Text
            Project.LUmapFile = LandUseMapName
        End If
        openFileDialog1.Dispose()
    End Sub

    Private Sub chkLUMAP_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLUMAP.CheckedChanged
        ' The map file is chosen only when the default land use map is not used.
        txtLULCMAP.Enabled = Not chkLUMAP.Checked
        btnLUMAP.Enabled = Not chkLUMAP.Checked
        chkLULCmap = chkLUMAP.Checked
        Project.isDefaultLUMAP = IIf(chkLUMAP.Checked, "YES", "NO")
    End Sub

    Private Sub chkSink_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSink.CheckedChanged
        procSink = chkSink.Checked
        Project.isSinkHole = IIf(chkSink.Checked, "YES", "NO")
    End Sub

    Private Sub cboLanduse_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLanduse.SelectedIndexChanged
        LandLayerType = cboLanduse.SelectedIndex
        lblLanduse.Text = lstLandType.Item(cboLanduse.SelectedIndex)
    End Sub

    Private Sub cboRain_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRain.SelectedIndexChanged
        optionRain = CStr(cboRain.SelectedItem)
    End Sub

    Private Sub cboWea_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboWea.SelectedIndexChanged
        optionWea = CStr(cboWea.SelectedItem)
    End Sub

#End Region

#Region "Calculate, upload and weather steps"

    ''' <summary>
    ''' Sets the model's counts and ID lists from the data set: the subbasins of table 0 (in feature
    ''' order), the model land uses (DELUID of table 4), the soil groups (DEFID of table 2) and the
    ''' reach groups (RGID of table 1). The water-quality parameter tables (16 model, 17 selected and
    ''' 20 other parameters) are read from the project database; the selected parameters give the DWQIDs.
    ''' </summary>
    Private Sub SetModelParameters(ByVal aDataSet As DataSet)
        lstSUBBASINS = (From r As DataRow In aDataSet.Tables(0).Rows Select CInt(r("Subbasin"))).ToList
        lstDELUID = (From r As DataRow In aDataSet.Tables(4).Rows Select CInt(r("DELUID"))).Distinct.OrderBy(Function(i) i).ToList
        lstDEFID = (From r As DataRow In aDataSet.Tables(2).Rows Select CInt(r("DEFID"))).Distinct.OrderBy(Function(i) i).ToList
        lstRGID = (From r As DataRow In aDataSet.Tables(1).Rows Select CInt(r("RGID"))).Distinct.OrderBy(Function(i) i).ToList
        numBasins = lstSUBBASINS.Count
        numModelLanduse = lstDELUID.Count

        lstDWQID = New List(Of Integer)
        Try
            Using conn As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & ProjectDatabase)
                conn.Open()
                For Each tbl As KeyValuePair(Of Integer, String) In New Dictionary(Of Integer, String) From {{16, "ModelParm"}, {17, "SelParm"}, {20, "OTHERPointSourcePARM"}}
                    aDataSet.Tables(tbl.Key).Clear()
                    Using adapter As New OleDb.OleDbDataAdapter("Select * From " & tbl.Value, conn)
                        adapter.Fill(aDataSet.Tables(tbl.Key))
                    End Using
                Next
            End Using
            Dim lSelected As List(Of String) = (From r As DataRow In aDataSet.Tables(17).Rows Select CStr(r("PARM"))).ToList
            lstDWQID = (From r As DataRow In aDataSet.Tables(16).Rows Where lSelected.Contains(CStr(r("PARM"))) Select CInt(r("DWQID"))).Distinct.ToList
        Catch ex As Exception
            ErrorMsg("Unable to read the water quality parameters of " & ProjectDatabase, ex)
        End Try
        numWQParam = lstDWQID.Count
    End Sub

    ''' <summary>
    ''' Tabulates the soils and land uses of the subbasins (tables 2, 3 and 4) from the pre-processed
    ''' GIS file, in the project's land use classification, and writes the GIS report.
    ''' </summary>
    Private Sub GenerateSubbasinLanduseSoils()
        LanduseType = LandLayerType
        WebReport = ProcessSoilsAndLanduse()
    End Sub

    ''' <summary>
    ''' Fills the model mapping (SUBBASIN, DEFID, SOILGROUP): each subbasin of the layer gets the
    ''' hydrologic soil group with the largest area in aSoilTable, DEFID 1 to 4 for A to D (a dual
    ''' group such as "A/D" counts as its first letter). A subbasin without soils gets the group with
    ''' the largest area in the whole watershed.
    ''' </summary>
    Private Sub FillSoilMappingTable(ByVal aSoilTable As DataTable, ByVal aHydGroupTable As DataTable, ByVal aSubbasinLayerIndex As Integer)
        Dim Dominant = Function(aRows As IEnumerable(Of DataRow)) As clsSoilGroup
                           ListSoilGroup.Clear()
                           For Each r As DataRow In aRows
                               Dim lGroup As String = CStr(r("SoilGroup")).Trim
                               If lGroup.Length = 0 OrElse Not [Enum].IsDefined(GetType(enumSoilGroup), lGroup.Substring(0, 1)) Then Continue For
                               lGroup = lGroup.Substring(0, 1)
                               Dim lSoilGroup As clsSoilGroup = ListSoilGroup.Find(Function(g) g.Group = lGroup)
                               If lSoilGroup Is Nothing Then
                                   lSoilGroup = New clsSoilGroup With {.Group = lGroup}
                                   ListSoilGroup.Add(lSoilGroup)
                               End If
                               lSoilGroup.Area += CSng(r("Area"))
                           Next
                           Return ListSoilGroup.OrderByDescending(Function(g) g.Area).FirstOrDefault
                       End Function

        aHydGroupTable.Clear()
        Dim lWatershedGroup As clsSoilGroup = Dominant(aSoilTable.Rows.Cast(Of DataRow))
        Dim lSubbasinField As Integer = GisUtil.FieldIndex(aSubbasinLayerIndex, "SUBBASIN")
        For j As Integer = 0 To GisUtil.NumFeatures(aSubbasinLayerIndex) - 1
            Dim lSubbasin As Integer = CInt(GisUtil.FieldValue(aSubbasinLayerIndex, j, lSubbasinField))
            Dim lGroup As clsSoilGroup = If(Dominant(aSoilTable.Select("SUBBASIN = " & lSubbasin)), lWatershedGroup)
            If lGroup Is Nothing Then Continue For
            SoilGroup = [Enum].Parse(GetType(enumSoilGroup), lGroup.Group)
            aHydGroupTable.Rows.Add(lSubbasin, CInt(SoilGroup) + 1, lGroup.Group)
        Next
    End Sub

    ''' <summary>
    ''' Finds the permits of the DMR data (table 7) in the point source layer (by its NPDES field) and
    ''' the subbasins that hold them: fills the outfall table (8) and dictPCS, gives the withdrawals
    ''' (table 15) their subbasin and adds the point source table to the report.
    ''' </summary>
    Private Sub AppendPCSTable(ByVal hb As clsHTMLBuilder)
        Dim dtOutfall As DataTable = LSPCDataSet.Tables(8)
        dtOutfall.Clear()
        dictPCS = New Dictionary(Of String, Integer)
        If String.IsNullOrEmpty(Project.PCSLayer) OrElse Not GisUtil.IsLayer(Project.PCSLayer) OrElse String.IsNullOrEmpty(Project.PCSNpdesField) Then
            WarningMsg("Please specify the point source layer and its NPDES field.")
            Exit Sub
        End If

        Dim lPCSLayer As Integer = GisUtil.LayerIndex(Project.PCSLayer)
        Dim lSubbasinLayer As Integer = GisUtil.LayerIndex(SubbasinLayer)
        Dim lNpdesField As Integer = GisUtil.FieldIndex(lPCSLayer, Project.PCSNpdesField)
        Dim lSubbasinField As Integer = GisUtil.FieldIndex(lSubbasinLayer, "SUBBASIN")
        Dim lFacilities As New Dictionary(Of String, String)
        Dim lInSubbasin(GisUtil.NumFeatures(lPCSLayer)) As Integer
        GisUtil.AssignContainingPolygons(lPCSLayer, lSubbasinLayer, lInSubbasin)
        For i As Integer = 0 To GisUtil.NumFeatures(lPCSLayer) - 1
            If lInSubbasin(i) < 0 Then Continue For
            Dim lPermit As String = CStr(GisUtil.FieldValue(lPCSLayer, i, lNpdesField)).Trim
            dictPCS(lPermit) = CInt(GisUtil.FieldValue(lSubbasinLayer, lInSubbasin(i), lSubbasinField))
            If GisUtil.IsField(lPCSLayer, Project.PCSFacNameField) Then lFacilities(lPermit) = CStr(GisUtil.FieldValue(lPCSLayer, i, GisUtil.FieldIndex(lPCSLayer, Project.PCSFacNameField)))
        Next

        hb.AppendHeading(clsHTMLBuilder.enumHeading.Heading4, clsHTMLBuilder.enumAlign.AlignLeft, "Point Sources by Subbasin")
        hb.AppendTable(70, clsHTMLBuilder.enumWidthUnits.PercentOfDisplay, clsHTMLBuilder.enumBorderStyle.HorizVertLines, 1, clsHTMLBuilder.enumDividerStyle.Default)
        For Each lCaption As String In {"NPDES Permit", "Pipe", "Facility", "Subbasin"}
            hb.AppendTableColumn(lCaption, clsHTMLBuilder.enumAlign.AlignCenter, clsHTMLBuilder.enumAlign.AlignCenter, 0, clsHTMLBuilder.enumWidthUnits.Default, clsHTMLBuilder.enumColors.LightGray, clsHTMLBuilder.enumColors.DarkBlue)
        Next
        Dim lOutfalls = From r As DataRow In LSPCDataSet.Tables(7).Rows Select Permit = CStr(r("PERMIT")).Trim, Pipe = CStr(r("PIPE")).Trim Distinct
        For Each lOutfall In lOutfalls
            Dim lSubbasin As Integer
            If Not dictPCS.TryGetValue(lOutfall.Permit, lSubbasin) Then Continue For
            dtOutfall.Rows.Add(lOutfall.Permit, lOutfall.Pipe, lSubbasin)
            Dim lFacility As String = String.Empty
            lFacilities.TryGetValue(lOutfall.Permit, lFacility)
            hb.AppendTableRow(New String() {lOutfall.Permit, lOutfall.Pipe, lFacility, lSubbasin.ToString})
        Next
        hb.AppendTableEnd()

        For Each lWithdrawal As DataRow In LSPCDataSet.Tables(15).Rows
            If dictPCS.ContainsKey(CStr(lWithdrawal("PERMIT")).Trim) Then lWithdrawal("SUBBASIN") = dictPCS(CStr(lWithdrawal("PERMIT")).Trim)
        Next
    End Sub

    ''' <summary>
    ''' Fills the reach table, one row per reach of aReachLayer, from its reach fields SUBBASIN,
    ''' SUBBASINR (the downstream subbasin, 0 or less at the outlet), LEN2, SLO2, WID2 and DEP2: a
    ''' Taudem stream layer (LINKNO, DSLINKNO) gets them from its own fields first, a manually
    ''' delineated one has them. A reach is numbered by its subbasin and has one outlet (1) to the
    ''' downstream reach. aStreamLayer becomes the reach layer.
    ''' </summary>
    Private Sub CalculateReaches(ByVal aReachTable As DataTable, ByVal aSubbasinLayer As String, ByVal aReachLayer As String, ByVal aDEMLayer As Object,
                                 ByVal aTaudem As Boolean, ByVal aUseDefault As Boolean, ByRef aErrMsg As String, ByRef aStreamLayer As String, ByVal aUnits As String)
        Try
            Dim lReachLayer As Integer = GisUtil.LayerIndex(aReachLayer)
            If Not CheckIfTaudemDelineatedStreams(GisUtil.LayerIndex(aSubbasinLayer), lReachLayer) AndAlso Not CheckIfManuallyDelineatedStream(lReachLayer) Then
                aErrMsg = "The reach layer " & aReachLayer & " has neither the Taudem fields (LINKNO, DSLINKNO, Length, Slope, DS_Cont_Ar) nor the fields SUBBASIN, SUBBASINR, LEN2, SLO2, WID2, DEP2, MINEL and MAXEL."
                Logger.Msg(aErrMsg)
                Exit Sub
            End If
            aStreamLayer = aReachLayer
            Dim lFields() As Integer = (From f In {"SUBBASIN", "SUBBASINR", "LEN2", "SLO2", "WID2", "DEP2"} Select GisUtil.FieldIndex(lReachLayer, f)).ToArray
            For j As Integer = 0 To GisUtil.NumFeatures(lReachLayer) - 1
                Dim v() As Object = (From f In lFields Select GisUtil.FieldValue(lReachLayer, j, f)).ToArray
                Dim lReach As Integer = CInt(v(0))
                ' One reach group, no control structure and no lake; the initial depth is the channel
                ' depth; side slopes R1 and R2 of 1, floodplain width ratio W1 of 2, Manning's n 0.04,
                ' CRRAT 1.5 and KS 0.5.
                aReachTable.Rows.Add(lReach, lReach, 1, 1, 0, 0, v(5), v(2), v(3), v(4), v(5), 1, 1, 2, 0.04, 1.5, 0.5, 1, Math.Max(CInt(v(1)), 0))
            Next
        Catch ex As Exception
            aErrMsg = ex.Message
            ErrorMsg("Unable to calculate the reaches of " & aReachLayer, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns each subbasin of LSPCSubbasins the nearest station of the project's station layer
    ''' (LSPCMetLayer) for each constituent: precipitation from the rain source (optionRain), the
    ''' other six from the weather source (optionWea). Then fills the weather tables 9 to 14 and
    ''' dgvMet, and returns the distinct air file names "P_E_T_W_S_D_C.air", or Nothing after
    ''' showing the error.
    ''' </summary>
    Private Function AssignClimateStations() As List(Of String)
        Dim SubbasinLayerFileName As String = "LSPCSubbasins"
        Dim StationLayerName As String = "LSPCMetLayer"
        Try
            Dim SubbasinLayerIndex As Integer = GisUtil.LayerIndex(SubbasinLayerFileName)
            Call AssignMetStationsByProximity(optionRain, SubbasinLayerFileName, StationLayerName, "PREC", PeriodFrom, PeriodTo)
            For Each lConstituent As String In {"ATEM", "PEVT", "SOLR", "WIND", "DEWP", "CLOU"}
                Call AssignMetStationsByProximityRev(optionRain, optionWea, SubbasinLayerFileName, StationLayerName, lConstituent, PeriodFrom, PeriodTo)
            Next

            ' Table 9, in feature order: the subbasin, its seven stations in the order of the air file
            ' name (PREC, PEVT, ATEM, WIND, SOLR, DEWP, CLOU), the air file and its number.
            Dim nwTable As DataTable = LSPCDataSet.Tables(9)
            nwTable.Clear()
            Dim lFIDField As Integer = GisUtil.FieldIndex(SubbasinLayerIndex, "SUBBASIN")
            For j As Integer = 0 To GisUtil.NumFeatures(SubbasinLayerIndex) - 1
                Dim lRow As New List(Of Object) From {CInt(GisUtil.FieldValue(SubbasinLayerIndex, j, lFIDField))}
                For Each lConstituent As String In {"PREC", "PEVT", "ATEM", "WIND", "SOLR", "DEWP", "CLOU"}
                    lRow.Add(CStr(GisUtil.FieldValue(SubbasinLayerIndex, j, GisUtil.FieldIndex(SubbasinLayerIndex, lConstituent))))
                Next
                lRow.Add(String.Join("_", lRow.Skip(1)) & ".air")
                lRow.Add(1)
                nwTable.Rows.Add(lRow.ToArray)
            Next

            Dim lfNames As List(Of String) = (From dr As DataRow In nwTable.Rows Select CStr(dr("AIRFILE"))).Distinct.ToList
            For Each mdr As DataRow In nwTable.Rows
                mdr("WEAFILENUM") = lfNames.IndexOf(mdr("AIRFILE").ToString) + 1
            Next
            dgvMet.DataSource = Nothing
            dgvMet.DataSource = nwTable

            ' Weather mapping (10): the subbasin's weather file, fraction and rank 1, and the
            ' elevation (ft) from MEANELEV.
            Dim nwIsTable As DataTable = LSPCDataSet.Tables(10)
            nwIsTable.Clear()
            For j As Integer = 0 To nwTable.Rows.Count - 1
                Dim mdr As DataRow = nwTable.Rows(j)
                Dim r As Single = GisUtil.FieldValue(SubbasinLayerIndex, j, GisUtil.FieldIndex(SubbasinLayerIndex, "MEANELEV"))
                nwIsTable.Rows.Add(CInt(mdr("SUBBASIN")), mdr("WEAFILENUM"), 1, 1, (r + 2) * 3.28, mdr("AIRFILE"))
            Next

            ' Weather file names (11), combinations (13) and the file structure (12): seven columns.
            LSPCDataSet.Tables(11).Rows.Clear()
            LSPCDataSet.Tables(13).Rows.Clear()
            For lndx As Integer = 0 To lfNames.Count - 1
                LSPCDataSet.Tables(11).Rows.Add(lndx + 1, lfNames(lndx), 1)
                LSPCDataSet.Tables(13).Rows.Add(lndx + 1, 1, lndx + 1)
            Next
            LSPCDataSet.Tables(12).Rows.Clear()
            For lndx As Integer = 1 To 7
                LSPCDataSet.Tables(12).Rows.Add(1, lndx, lndx)
            Next

            ' Weather elevation (14), one row per subbasin and station.
            LSPCDataSet.Tables(14).Rows.Clear()
            Dim uniqueWea = From dr As DataRow In nwIsTable.Rows Select ELEVFT = dr("ELEVFT"), WSTNUM = dr("WSTNUM"), SUBBASIN = dr("SUBBASIN") Distinct
            For Each lWeaRow In uniqueWea
                LSPCDataSet.Tables(14).Rows.Add(lWeaRow.WSTNUM, lWeaRow.ELEVFT)
            Next

            Return lfNames
        Catch ex As Exception
            MessageBox.Show("Error in assigning weather stations!" & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes into the subbasin layer's field aConstituent (added when missing) the station (LOCATION)
    ''' of the nearest station of aStationLayer that has CONSTITUEN aConstituent and the source
    ''' aOptionRain in its SCENARIO; the nearest of any source when the layer has none of that source.
    ''' The distance is between the centroids of the subbasin and the station.
    ''' </summary>
    Private Sub AssignMetStationsByProximity(ByVal aOptionRain As String, ByVal aSubbasinLayer As String, ByVal aStationLayer As String,
                                             ByVal aConstituent As String, ByVal aYearFrom As Integer, ByVal aYearTo As Integer)
        Dim lSubbasinLayer As Integer = GisUtil.LayerIndex(aSubbasinLayer)
        Dim lStationLayer As Integer = GisUtil.LayerIndex(aStationLayer)
        Dim lSubbasins As MapWinGIS.Shapefile = pMapWin.Layers(lSubbasinLayer).GetObject()
        Dim lStationShapes As MapWinGIS.Shapefile = pMapWin.Layers(lStationLayer).GetObject()
        Dim lConstituentField As Integer = GisUtil.FieldIndex(lStationLayer, "CONSTITUEN")
        Dim lScenarioField As Integer = GisUtil.FieldIndex(lStationLayer, "SCENARIO")

        Dim lStations As List(Of Integer) = (From i In Enumerable.Range(0, GisUtil.NumFeatures(lStationLayer))
                                             Where CStr(GisUtil.FieldValue(lStationLayer, i, lConstituentField)).Trim = aConstituent).ToList
        Dim lOfSource As List(Of Integer) = lStations.FindAll(Function(i) CStr(GisUtil.FieldValue(lStationLayer, i, lScenarioField)).Contains(aOptionRain))
        If lOfSource.Count > 0 Then lStations = lOfSource
        If lStations.Count = 0 Then Throw New ApplicationException("The layer " & aStationLayer & " has no " & aConstituent & " station.")

        Dim lField As Integer
        If GisUtil.IsField(lSubbasinLayer, aConstituent) Then
            lField = GisUtil.FieldIndex(lSubbasinLayer, aConstituent)
        Else
            lField = GisUtil.AddField(lSubbasinLayer, aConstituent, 0, 20)
        End If
        For j As Integer = 0 To GisUtil.NumFeatures(lSubbasinLayer) - 1
            Dim c As MapWinGIS.Point = lSubbasins.Shape(j).Centroid
            Dim lNearest As Integer = lStations.OrderBy(Function(i) (lStationShapes.Shape(i).Centroid.x - c.x) ^ 2 + (lStationShapes.Shape(i).Centroid.y - c.y) ^ 2).First
            GisUtil.SetFeatureValue(lSubbasinLayer, lField, j, CStr(GisUtil.FieldValue(lStationLayer, lNearest, GisUtil.FieldIndex(lStationLayer, "LOCATION"))).Trim)
        Next
    End Sub

    ''' <summary>
    ''' AssignMetStationsByProximity for the constituents other than precipitation: their stations
    ''' come from the weather source aOptionWea (aOptionRain is the source of precipitation only).
    ''' </summary>
    Private Sub AssignMetStationsByProximityRev(ByVal aOptionRain As String, ByVal aOptionWea As String, ByVal aSubbasinLayer As String, ByVal aStationLayer As String,
                                                ByVal aConstituent As String, ByVal aYearFrom As Integer, ByVal aYearTo As Integer)
        AssignMetStationsByProximity(aOptionWea, aSubbasinLayer, aStationLayer, aConstituent, aYearFrom, aYearTo)
    End Sub

    Private Sub GetDMRData(ByVal aDMRDatabase As String)
    End Sub

    Private Function InsertRecordsToLSPCTable(ByVal aConnection As DbConnection, ByVal aTableName As String, ByVal aTable As DataTable) As Integer
        Return 0
    End Function

#End Region

End Class
