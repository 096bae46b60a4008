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

#Region "Calculate, upload and weather steps (issues of those jobs)"

    Private Sub SetModelParameters(ByVal aDataSet As DataSet)
    End Sub

    Private Sub GenerateSubbasinLanduseSoils()
    End Sub

    Private Sub FillSoilMappingTable(ByVal aSoilTable As DataTable, ByVal aHydGroupTable As DataTable, ByVal aSubbasinLayerIndex As Integer)
    End Sub

    Private Sub AppendPCSTable(ByVal hb As clsHTMLBuilder)
    End Sub

    Private Sub CalculateReaches(ByVal aReachTable As DataTable, ByVal aSubbasinLayer As String, ByVal aReachLayer As String, ByVal aDEMLayer As Object,
                                 ByVal aTaudem As Boolean, ByVal aUseDefault As Boolean, ByRef aErrMsg As String, ByRef aStreamLayer As String, ByVal aUnits As String)
    End Sub

    Private Function AssignClimateStations() As List(Of String)
        Return Nothing
    End Function

    Private Sub AssignMetStationsByProximity(ByVal aOptionRain As String, ByVal aSubbasinLayer As String, ByVal aStationLayer As String,
                                             ByVal aConstituent As String, ByVal aYearFrom As Integer, ByVal aYearTo As Integer)
    End Sub

    Private Sub AssignMetStationsByProximityRev(ByVal aOptionRain As String, ByVal aOptionWea As String, ByVal aSubbasinLayer As String, ByVal aStationLayer As String,
                                                ByVal aConstituent As String, ByVal aYearFrom As Integer, ByVal aYearTo As Integer)
    End Sub

    Private Sub GetDMRData(ByVal aDMRDatabase As String)
    End Sub

    Private Function InsertRecordsToLSPCTable(ByVal aConnection As DbConnection, ByVal aTableName As String, ByVal aTable As DataTable) As Integer
        Return 0
    End Function

#End Region

End Class
