Option Strict Off
Option Explicit On

Imports MapWinUtility
Imports System.IO
Imports atcData
Imports atcWDM
Imports atcUtility
Imports MapWinGIS
Imports atcMwGisUtility

Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

    'PCS Layer

    'Weather WDM variables

    'Export Data

    'Write other LSPC data files

    'Reach layer

    ''' <summary>
    ''' Wrapper function to do all the GIS Calculation for LSPC parameters
    ''' </summary>
    ''' <returns>Flag to check if calculation done successfully</returns>
    ''' <remarks></remarks>
    Private Function CalculateGIS() As Boolean

        If (cboLayer.SelectedIndex > -1) AndAlso (cboDEM.SelectedIndex > -1) AndAlso (cboUnits.SelectedIndex > -1) AndAlso (cboReach.SelectedIndex > -1) Then
            Cursor.Current = Cursors.WaitCursor
            mnuCalculate.Enabled = False

            'If tab has been generated, remove it, allow user to recalculate or change layer selection
            If tabWCS.TabPages.Contains(TabLSPCTable) Then
                tabWCS.TabPages.Remove(TabLSPCTable)
            End If

            'Update the project with current data
            SetProject()
            ' Saving before the copy keeps the current selections in the project file even if a
            ' later step throws.
            Project.SaveProject(Project.LSPCProject)

            'Step 1: First copy the selected subbasin layer and reach layer to the output folder in 83UTM projection.
            CopyInputSubbasinReachLayers()

            'Step 2: Calculate GIS parameters.
            CalculateLSPCGisParameters()

            'Step 3: Assign Climate stations
            lstUniqueAirFiles = AssignClimateStations()

            ' Nothing means station assignment did not finish. The files from steps 1 and 2 remain
            ' on disk, but no setup file is written and isGISProcessDone stays False.
            If lstUniqueAirFiles Is Nothing Then
                mnuCalculate.Enabled = True
                Return False
            Else
                'new-- for HSPF processing...
                If CheckIfWrittenAirFile(lstUniqueAirFiles) = True Then
                    IsAirfileProcessed = True
                    IsAirFileWritten = True
                    mnuUploadDB.Enabled = True
                    mnuWriteAirFile.Enabled = True
                Else
                    IsAirfileProcessed = False
                    IsAirFileWritten = False
                    mnuWriteAirFile.Enabled = True
                    mnuUploadDB.Enabled = False
                End If
                mnuViewGISReports.Enabled = True

                OutputSetupParameters()
                ' This is set only after the setup file is written. The Assign handler checks it
                ' before enabling the upload.
                isGISProcessDone = True
                Return True

            End If
        Else
            ErrMsg = "Please specify missing layer!"
            MessageBox.Show(ErrMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            mnuCalculate.Enabled = True
            Return False
        End If
    End Function

    ''' <summary>
    ''' Step 1: Copy selected subbasin layer and reach layer to the project output folder in 83UTM projection.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CopyInputSubbasinReachLayers()
        Dim outputShpSub As String = cboLayer.Items(cboLayer.SelectedIndex)
        Dim outputShpRch As String = cboReach.Items(cboReach.SelectedIndex)

        Dim layerIndex1 As Integer = atcMwGisUtility.GisUtil.LayerIndex(outputShpSub)
        Dim layerIndex2 As Integer = atcMwGisUtility.GisUtil.LayerIndex(outputShpRch)

        'Project location
        Dim strSpFile As String
        Dim strSpFile2 As String

        ' The outputs have fixed names, so each run replaces the previous copies in the output
        ' folder. The files are copied as they are, together with the source .prj.
        strSpFile = Me.Project.OutputFolder & "\LSPCsubbasin.shp"
        strSpFile2 = Me.Project.OutputFolder & "\LSPCreaches.shp"
        Debug.Print("project folder..." & Project.OutputFolder)


        Dim subbasinFileName As String = atcMwGisUtility.GisUtil.LayerFileName(layerIndex1)
        Dim reachFileName As String = atcMwGisUtility.GisUtil.LayerFileName(layerIndex2)

        'Remove layers if they exist (since files are also being deleted)
        If atcMwGisUtility.GisUtil.IsLayerByFileName(strSpFile) Then
            ' These layer names must match the names passed to AddLayer below, because the lookup
            ' is by layer name, not by file.
            atcMwGisUtility.GisUtil.RemoveLayer(atcMwGisUtility.GisUtil.LayerIndex("LSPCSubbasins"))
        End If
        If atcMwGisUtility.GisUtil.IsLayerByFileName(strSpFile2) Then
            atcMwGisUtility.GisUtil.RemoveLayer(atcMwGisUtility.GisUtil.LayerIndex("LSPCReaches"))
        End If

        ' Sidecar files are found by the source base name. A missing .dbf, .shx or .prj makes
        ' File.Copy throw FileNotFoundException and stops the calculation.
        Dim rootFileName As String = Path.GetDirectoryName(subbasinFileName) & "\" & Path.GetFileNameWithoutExtension(subbasinFileName)

        'Copy the shapefile to the project output folder for LSPC GIS calculation
        If File.Exists(strSpFile) Then File.Delete(strSpFile)
        File.Copy(subbasinFileName, strSpFile)

        strSpFile = Me.Project.OutputFolder & "\LSPCsubbasin.dbf"
        If File.Exists(strSpFile) Then File.Delete(strSpFile)
        File.Copy(rootFileName & ".dbf", strSpFile)
        strSpFile = Me.Project.OutputFolder & "\LSPCsubbasin.shx"
        If File.Exists(strSpFile) Then File.Delete(strSpFile)
        File.Copy(rootFileName & ".shx", strSpFile)
        strSpFile = Me.Project.OutputFolder & "\LSPCsubbasin.prj"
        If File.Exists(strSpFile) Then File.Delete(strSpFile)
        File.Copy(rootFileName & ".prj", strSpFile)

        rootFileName = Path.GetDirectoryName(reachFileName) & "\" & Path.GetFileNameWithoutExtension(reachFileName)
        'Copy the shapefile to the project output folder for LSPC GIS calculation
        If File.Exists(strSpFile2) Then File.Delete(strSpFile2)
        File.Copy(reachFileName, strSpFile2)
        strSpFile2 = Me.Project.OutputFolder & "\LSPCreaches.dbf"
        If File.Exists(strSpFile2) Then File.Delete(strSpFile2)
        File.Copy(rootFileName & ".dbf", strSpFile2)
        strSpFile2 = Me.Project.OutputFolder & "\LSPCreaches.shx"
        If File.Exists(strSpFile2) Then File.Delete(strSpFile2)
        File.Copy(rootFileName & ".shx", strSpFile2)
        strSpFile2 = Me.Project.OutputFolder & "\LSPCreaches.prj"
        If File.Exists(strSpFile2) Then File.Delete(strSpFile2)
        File.Copy(rootFileName & ".prj", strSpFile2)

        atcMwGisUtility.GisUtil.AddLayer(Me.Project.OutputFolder & "\LSPCsubbasin.shp", "LSPCSubbasins")
        atcMwGisUtility.GisUtil.AddLayer(Me.Project.OutputFolder & "\LSPCreaches.shp", "LSPCReaches")

        ' These output copies, not the layers picked in the combo boxes, are the inputs for the
        ' basin calculation.
        LSPCSubLayer = Me.Project.OutputFolder & "\LSPCsubbasin.shp"
        LSPCRchLayer = Me.Project.OutputFolder & "\LSPCreaches.shp"
    End Sub

    ''' <summary>
    ''' Directly to export data tables into *.txt file, and keep a backup csv file.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OutputSetupParameters()
        'Export data as txt file directly
        TxtSetupFile = Project.ProjectName & ".lspc"
        Logger.Status("Writing database tables to " & TxtSetupFile & "...")

        'Export all tables into *.txt file
        TxtSetup = New clsExportSetup(Project.ProjectFolder, TxtSetupFile, LSPCDataSet, Project.ProjectDatabase, lstDEFID, lstDELUID, lstRGID, WithPointSources, DMRFile, WithWithdrawals)
        TxtSetup.WriteOtherTablesToFile(WeatherFolder, begSim, endSim)
        TxtSetup.OutputSetupData(LSPCDataSet)
        ' A new exporter is created and closed on every run; none is kept between exports.
        TxtSetup.CloseWriter()
        TxtSetup = Nothing

        Logger.Status("")
    End Sub

    ''' <summary>
    ''' Create a new file to write the values for the paarameters
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateExcelSetupBook()
        'Create Excel Book and setup sheets to enter the data
        SetupFile = Path.GetFileNameWithoutExtension(GisUtil.ProjectFileName) & "_Setup.xlsx"
        SetupFileCSV = Path.GetFileNameWithoutExtension(GisUtil.ProjectFileName) & "_Setup.csv"

        ExcelSetup = New clsExcelEPP(Project.ProjectFolder, SetupFile)
        ExportDataTablesToExcel()

        ExcelSetup = Nothing
    End Sub

    Private Sub ExportDataTablesToExcel()
        Dim dt As DataTable = New DataTable
        Dim nameOfTables As List(Of String) = New List(Of String) From {"Landuse", "SelWatershed", "LandUseCodeMD", _
                                                                        "ModelMapping", "Watershed_Physical", "ReachModel", "WeatherMapping"}
        For Each strItem As String In nameOfTables
            Select Case strItem
                Case "Landuse"
                    ' These indexes depend on the order the tables were added to LSPCDataSet.
                    ' Index 10 needs at least eleven tables, or the lookup throws
                    ' IndexOutOfRangeException. A list entry without a Case here would export the
                    ' previous table under its own name.
                    dt = LSPCDataSet.Tables(3)
                Case "SelWatershed"
                    dt = LSPCDataSet.Tables(0)
                Case "LandUseCodeMD"
                    dt = LSPCDataSet.Tables(4)
                Case "ModelMapping"
                    dt = LSPCDataSet.Tables(2)
                Case "Watershed_Physical"
                    dt = LSPCDataSet.Tables(5)
                Case "ReachModel"
                    dt = LSPCDataSet.Tables(1)
                Case "WeatherMapping"
                    dt = LSPCDataSet.Tables(10)
            End Select

            'Export the tables to Excel
            ExcelSetup.FillExcelLSPCSetupData(dt, strItem)
        Next

    End Sub

    Private Function CheckIfWrittenAirFile(ByVal lstUniqueAirFiles) As Boolean
        Dim flagCreatedAirFiles As Boolean = True
        Dim flSize As Long = 0
        Dim ffile As String = String.Empty
        ' This returns False at the first file that is missing or under 5 bytes. An empty list
        ' returns True.
        For Each afile As Object In lstUniqueAirFiles
            ' Air file names are relative to WeatherFolder, which is set when a WDM database is
            ' chosen.
            ffile = WeatherFolder & "\" & afile
            'Check file length, should only contain the header or be empty if no data was exported from SQL (user error)
            Dim objFileLength As New FileInfo(ffile)
            Debug.Print("airfile = " & ffile.ToString & "len = " & flSize.ToString)
            If Not File.Exists(ffile) Then
                Return False
            ElseIf objFileLength.Length < 5 Then
                Return False
            End If

        Next
        Return True
    End Function

#Region "Set Layers"

    Private Sub cboSoilLayer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub cboSoilField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub


    Private Sub cboLanduseLayer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub cboLanduseField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub cboImpervious_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub cboLanduseLayer_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub cboSoilLayer_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Select whether the layer will be used for PCS value that can be assigned to a field for the subbasin
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cboPCSLayer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPCSLayer.SelectedIndexChanged
        PCSLayer = cboPCSLayer.Text 'has been filled on Tab Terrain Setup
        Project.PCSLayer = PCSLayer 'assigns pcs layer to project
    End Sub

    Private Sub cboPCSLayer_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPCSLayer.SelectedValueChanged
        FillFields(CType(sender, ComboBox), cboNPDESField, Project.PCSNpdesField)
        FillFields(CType(sender, ComboBox), cboFacNameField, Project.PCSFacNameField)
    End Sub

    ''' <summary>
    ''' Captures the field where the NPDES ID is selected
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cboNPDESField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboNPDESField.SelectedIndexChanged
        PCSNpdesField = cboNPDESField.Text 'has been filled on Tab Terrain Setup
        Project.PCSNpdesField = PCSNpdesField
    End Sub

    ''' <summary>
    ''' Captures the field where the IDs are selected
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cboFacNameField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFacNameField.SelectedIndexChanged
        PCSFacNameField = cboFacNameField.Text 'has been filled on Tab Terrain Setup
        Project.PCSFacNameField = PCSFacNameField
    End Sub

    Private Sub cboActiveField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboActiveField.SelectedIndexChanged
        PCSActiveField = cboActiveField.Text 'has been filled on Tab Terrain Setup
        Project.PCSActiveField = PCSActiveField
    End Sub
#End Region 'Terrain Setup Part

#Region "Met Setup"
    Private Sub cmdAssign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAssign.Click
        Cursor.Current = Cursors.WaitCursor
        If cboLayer.Items.Count = 0 Then
            MessageBox.Show("Please specify a subbasin layer!")
        Else
            SetGISLayers() 'in modTerrain_Setup

            ' Project.SubbasinLayer is read after SetGISLayers; when it is Nothing, no stations
            ' are assigned.
            If Project.SubbasinLayer IsNot Nothing Then
                lstUniqueAirFiles = AssignClimateStations() 'in modTerrain_Setup
                If lstUniqueAirFiles Is Nothing Then Exit Sub

                'new-- HSPF process
                If CheckIfWrittenAirFile(lstUniqueAirFiles) = True Then
                    IsAirfileProcessed = True
                    IsAirFileWritten = True
                    mnuWriteAirFile.Enabled = True
                    ' Upload also needs a finished GIS calculation, which is what writes the setup
                    ' file.
                    If (isGISProcessDone = True) Then
                        mnuUploadDB.Enabled = True
                    Else
                        mnuUploadDB.Enabled = False
                    End If

                Else
                    IsAirfileProcessed = False
                    IsAirFileWritten = False
                    mnuWriteAirFile.Enabled = True
                    mnuUploadDB.Enabled = False
                End If

            End If
            Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' Write the Air Files
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnWriteAirfiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWriteAirfiles.Click, mnuWriteAirFile.Click
        Dim metDatabaseFile As String = Project.WeatherDatabase
        ' This uses the list from the latest station assignment, which is Nothing before any
        ' assignment.
        LSPCModel.WriteAirFilesFromDB(metDatabaseFile, lstUniqueAirFiles)
    End Sub

    ''' <summary>
    ''' Button (button is enabled)/or not can be enabled if file already exist and there is data to use
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtMetDB_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMetDB.TextChanged
        ' The button needs both an existing database file and at least one row in the grid.
        If FileExists(txtMetDB.Text, False, True) AndAlso dgvMet.Rows.Count > 0 Then
            btnWriteAirfiles.Enabled = True
        Else
            btnWriteAirfiles.Enabled = False
        End If
    End Sub
#End Region 'Meterological Data Setup

#Region "LSPC Database Setup"
    Private Sub btnDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDB.Click
        Dim btn As Button = CType(sender, Button)
        Dim txtDb As TextBox = Me.txtLSPCdb

        Dim OpenFileDialog As OpenFileDialog = New OpenFileDialog()
        OpenFileDialog.Title = "Open LSPC database (*.mdb)"
        OpenFileDialog.Filter = "mdb files (*.mdb)|*.mdb|All files (*.*)|*.*"
        OpenFileDialog.FilterIndex = 1
        OpenFileDialog.InitialDirectory = ProjectFolder
        OpenFileDialog.RestoreDirectory = True
        OpenFileDialog.ValidateNames = True
        OpenFileDialog.CheckFileExists = True
        If OpenFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            txtDb.Text = OpenFileDialog.FileName

            ' These assignments run only when a file is chosen. The project then takes that
            ' path and is marked as not using the default database.
            Project.ProjectDatabase = txtDb.Text
            Project.UserDatabase = txtDb.Text
            Project.isDefaultMDB = "NO"
            ProjectDatabase = txtDb.Text
        End If

        OpenFileDialog.Dispose()
        OpenFileDialog = Nothing
    End Sub

#End Region
    Private Sub btnWeaDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWeaDB.Click
        ' Only the WDM option opens a dialog; other formats leave the weather settings unchanged.
        If optWDM.Checked Then
            lblWeather.Text = "Weather Database (wdm)"

            Dim btn As Button = CType(sender, Button)
            Dim txtBox As TextBox = Me.txtWeaDB

            Dim OpenFileDialog As OpenFileDialog = New OpenFileDialog()
            OpenFileDialog.Title = "Open met database (*.wdm)"
            OpenFileDialog.Filter = "wdm files (*.wdm)|*.wdm|All files (*.*)|*.*"
            OpenFileDialog.FilterIndex = 1
            ' The dialog starts in the "met" subfolder next to the map project file.
            OpenFileDialog.InitialDirectory = Path.GetDirectoryName(GisUtil.ProjectFileName) & "\met"
            OpenFileDialog.RestoreDirectory = True
            OpenFileDialog.ValidateNames = True
            OpenFileDialog.CheckFileExists = True
            If OpenFileDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                txtBox.Text = OpenFileDialog.FileName

                WeatherDatabase = txtBox.Text
                Project.WeatherDatabase = WeatherDatabase

                LSPCModel.MetDatabaseFile = Project.WeatherDatabase

                ' The folder of the WDM file becomes the weather folder. Air files are checked
                ' there, and it is passed to the setup export.
                WeatherFolder = Path.GetDirectoryName(WeatherDatabase)
                Project.WeatherFolder = WeatherFolder

            End If

            OpenFileDialog.Dispose()
            OpenFileDialog = Nothing
        Else
            'skip for other format such as hbn, bin files

        End If
    End Sub

    Private Sub GetWDMFileAttributes(ByVal aWDMFile As String)
        Cursor.Current = Cursors.WaitCursor

        MetWDMData = New clsDataWDM
        MetWDMData.Initialize(aWDMFile)

        ' Both dictionaries are rebuilt on every call, so the Add calls below cannot collide with
        ' keys from a previously read file.
        dictStations = New SortedDictionary(Of Integer, clsMetGages)
        dictWDM = New SortedDictionary(Of String, String)

        Dim NRAIN As Integer = 0
        Dim NTEMP As Integer = 0
        Dim NPET As Integer = 0
        Dim NSOLR As Integer = 0
        Dim NCLOU As Integer = 0
        Dim NWIND As Integer = 0
        Dim NDEWP As Integer = 0
        Dim DsnNo As Integer
        Dim ParamName As String
        Dim MetVar As String
        Dim Source As String
        Dim Lat As Double
        Dim LongW As Double
        Dim Descrip As String = String.Empty

        For Each dsTopLvlGrp As KeyValuePair(Of Integer, String) In MetWDMData.GetGagesAttributeTable

            ' Each attribute value must split on "_" into at least seven parts: DSN, parameter
            ' name, met variable, source, latitude, longitude, description. For example,
            ' "12_GAGE_PREC_NLDAS_35.5_-97.5_Grid" gives DSN 12, variable PREC and source NLDAS.
            ' Fewer parts throw IndexOutOfRangeException, and a description that contains "_"
            ' keeps only its first piece.
            Dim metpara() As String = dsTopLvlGrp.Value.Split("_"c)
            DsnNo = metpara(0)
            ParamName = metpara(1)
            MetVar = metpara(2)
            Source = metpara(3)
            ' Lat and LongW only check that the text is numeric; the gage below receives the
            ' original strings in metpara(4) and metpara(5).
            Lat = CDbl(metpara(4))
            LongW = CDbl(metpara(5))
            Descrip = metpara(6)

            'this is for NLDAS format only
            If Source.Contains("NLDAS") Then
            Else
                ' Any source without "NLDAS" becomes "NCDC" here, so the gage record and the NLDAS
                ' counts below only ever see these two sources.
                metpara(3) = "NCDC"
            End If

            Dim myMetGage As clsMetGages = New clsMetGages(CInt(metpara(0)), metpara(1), metpara(2), metpara(3), metpara(4), metpara(5), "", "", Descrip)  'dsn, gagename, staid, source, beginDate, endDate

            ' A DSN listed twice throws ArgumentException, because SortedDictionary.Add rejects
            ' duplicate keys.
            dictStations.Add(CInt(metpara(0)), myMetGage) 'dsn, the MetGage class is to hold the values

            Select Case MetVar
                Case "PREC"
                    ' The per-variable lists are appended to, not recreated, so they must exist
                    ' before this call. A second call adds every DSN again.
                    lstPREC.Add(CInt(metpara(0)))
                    'NLDAS portion
                    If metpara(3).Contains("NLDAS") Then
                        NRAIN += 1
                    End If
                Case "ATEM"
                    lstTEMP.Add(CInt(metpara(0)))
                    'NLDAS portion
                    If metpara(3).Contains("NLDAS") Then
                        NTEMP += 1
                    End If
                Case "PEVT"
                    lstPET.Add(CInt(metpara(0)))
                    'NLDAS portion
                    If metpara(3).Contains("NLDAS") Then
                        NPET += 1
                    End If
                Case "WIND"
                    lstWIND.Add(CInt(metpara(0)))
                    'NLDAS portion
                    If metpara(3).Contains("NLDAS") Then
                        NWIND += 1
                    End If
                Case "DEWP"
                    lstDEWP.Add(CInt(metpara(0)))
                    'NLDAS portion
                    If metpara(3).Contains("NLDAS") Then
                        NDEWP += 1
                    End If
                Case "SOLR"
                    lstSOLR.Add(CInt(metpara(0)))
                    'NLDAS portion
                    If metpara(3).Contains("NLDAS") Then
                        NSOLR += 1
                    End If
                Case "CLOU"
                    lstCLOU.Add(CInt(metpara(0)))
                    'NLDAS portion
                    If metpara(3).Contains("NLDAS") Then
                        NCLOU += 1
                    End If
            End Select

        Next

        Debug.Print("NLDAS count of stations")
        Debug.Print("NRAIN = " & NRAIN.ToString)
        Debug.Print("NTEMP = " & NTEMP.ToString)
        Debug.Print("NPET = " & NPET.ToString)
        Debug.Print("NWIND = " & NWIND.ToString)
        Debug.Print("NDEWP = " & NDEWP.ToString)
        Debug.Print("NSOLR = " & NSOLR.ToString)
        Debug.Print("NCLOU = " & NCLOU.ToString)

        'If weather option is on is NLDAS, then the PREC option should be as well
        If optionRain.Contains("NLDAS") Then
            If NRAIN <= 0 Then
                ' Only precipitation rewrites its option on fallback. optionWea stays unchanged
                ' when a weather variable falls back to NCDC.
                optionRain = "NCDC"
                dictWDM.Add("PREC", "NCDC")
            Else
                dictWDM.Add("PREC", "NLDAS")
            End If
        Else
            dictWDM.Add("PREC", "NCDC")
        End If

        If optionWea.Contains("NLDAS") Then
            If NTEMP <= 0 Then
                dictWDM.Add("ATEM", "NCDC")
            Else
                dictWDM.Add("ATEM", "NLDAS")
            End If
        Else
            dictWDM.Add("ATEM", "NCDC")
        End If

        If optionWea.Contains("NLDAS") Then
            If NPET <= 0 Then
                dictWDM.Add("PEVT", "NCDC")
            Else
                dictWDM.Add("PEVT", "NLDAS")
            End If
        Else
            dictWDM.Add("PEVT", "NCDC")
        End If

        If optionWea.Contains("NLDAS") Then
            If NSOLR <= 0 Then
                dictWDM.Add("SOLR", "NCDC")
            Else
                dictWDM.Add("SOLR", "NLDAS")
            End If
        Else
            dictWDM.Add("SOLR", "NCDC")
        End If

        If optionWea.Contains("NLDAS") Then
            If NWIND <= 0 Then
                dictWDM.Add("WIND", "NCDC")
            Else
                dictWDM.Add("WIND", "NLDAS")
            End If
        Else
            dictWDM.Add("WIND", "NCDC")
        End If

        If optionWea.Contains("NLDAS") Then
            If NCLOU <= 0 Then
                dictWDM.Add("CLOU", "NCDC")
            Else
                dictWDM.Add("CLOU", "NLDAS")
            End If
        Else
            dictWDM.Add("CLOU", "NCDC")
        End If

        If optionWea.Contains("NLDAS") Then
            If NDEWP <= 0 Then
                dictWDM.Add("DEWP", "NCDC")
            Else
                dictWDM.Add("DEWP", "NLDAS")
            End If
        Else
            dictWDM.Add("DEWP", "NCDC")
        End If

        Debug.Print("Dictionary of stations in WDM")
        ' MetWDMData stays assigned after Dispose, so it must not be read again until the next
        ' call creates a new one.
        MetWDMData.Dispose()
        Cursor.Current = Cursors.Default
    End Sub
End Class
