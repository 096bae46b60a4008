' Builds and opens a watershed-model project from the setup form. CreateProject checks the
' required inputs and copies the model executable and a database into the project folder. It then
' creates the output and weather folders, loads any point-source DMR file, records the simulation
' period and builds a point shapefile of met stations before saving the project. The remaining
' methods read the DMR file into a dataset table, fill the default water-quality grids from the
' database, and switch which tab pages are visible. They also derive the database name from the
' GIS project file and open the GIS report. The methods share form-level flags such as
' LSPCProjectOpen and WithPointSources with the shared Project object.
Option Strict Off
Option Explicit On
Imports MapWinUtility
Imports atcUtility
Imports atcData
Imports atcMwGisUtility
Imports OpenFileDialog = System.Windows.Forms.OpenFileDialog
Imports SaveFileDialog = System.Windows.Forms.SaveFileDialog
Imports System.Math
Imports MathNet.Numerics
Imports MathNet.Numerics.Statistics


Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Validates the form, then prepares folders, files and flags in a fixed order; any failed
    ''' check sets LSPCProjectOpen to False and returns before anything is copied or saved.
    ''' </summary>
    Private Sub CreateProject()

        'define common dirs
        LSPCProjectOpen = True

        'check for required info before proceeding
        Dim vFile As String = String.Empty

        ' A database path is needed only when the "use default database" box is unchecked; with it
        ' checked the default database is copied instead.
        vFile = txtLSPCdb.Text
        If chkDB.CheckState = CheckState.Unchecked And vFile.Length = 0 Then
            MsgBox("Please specify the LSPC database!")
            LSPCProjectOpen = False
            Exit Sub
        End If

        ' The DMR file is required only when point sources are enabled.
        vFile = txtDMRFile.Text
        If chkPS.CheckState = CheckState.Checked And vFile.Length = 0 Then
            MsgBox("Please specify the Point Source DMR datafile!")
            LSPCProjectOpen = False
            Exit Sub
        End If

        vFile = txtWeaDB.Text
        If vFile.Length = 0 Then
            MsgBox("Please specify the weather database (*.wdm)!")
            LSPCProjectOpen = False
            Exit Sub
        End If

        ' isImportGIS is set before the check, so it stays True even if the method exits because
        ' no GIS file was given.
        isImportGIS = True
        vFile = txtImportGIS.Text
        If vFile.Length = 0 Then
            MsgBox("Please specify the pre-processed GIS file to import!")
            LSPCProjectOpen = False
            Exit Sub
        End If
        ' The imported GIS path is kept both in the form variable and on Project so that it is
        ' written to the saved project.
        ImportedGISFile = txtImportGIS.Text
        Project.GISFile = txtImportGIS.Text

        vFile = txtLULCMAP.Text
        If chkLUMAP.CheckState = CheckState.Unchecked And vFile.Length = 0 Then
            MsgBox("Please specify the LanduseMap filename!")
            LSPCProjectOpen = False
            Exit Sub
        End If

        'copy the default LSPC model if it does not exist
        Dim dirSrc As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
        ' The model executable is copied only when the project folder lacks it, so an existing
        ' copy there is never overwritten.
        Dim pSrc As String = System.IO.Path.Combine(dirSrc, LSPCExeModel)
        Dim pDst As String = System.IO.Path.Combine(Project.ProjectFolder, LSPCExeModel)
        ' A missing source executable stops project creation, because the model could not run from
        ' this project.
        If Not System.IO.File.Exists(pSrc) Then
            Dim errorText As String = "Cannot find " & pSrc & vbCrLf & vbCrLf
            errorText &= "Please request model from EvraRen."
            MessageBox.Show(errorText, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            LSPCProjectOpen = False
            Exit Sub
        Else
            If Not System.IO.File.Exists(pDst) Then
                System.IO.File.Copy(pSrc, pDst)
            End If
        End If


        'this LSPCDefault.mdb will be open in the beginning with less table setup required
        ProjectFolder = System.IO.Path.GetDirectoryName(lblProject.Text)
        Project.ProjectFolder = ProjectFolder

        ' The default database ships in the same plugin folder as the model executable.
        Dim DefaultDB As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC\LSPCDefault.mdb" 'DefaultDB
        Debug.WriteLine("In CreateProject: ProjectFolder=" & ProjectFolder)
        Debug.WriteLine("In CreateProject: Project.ProjectFolder=" & Project.ProjectFolder)
        Debug.WriteLine("In CreateProject: DefaultDB=" & DefaultDB)
        ' With the default option, any existing project database is deleted and replaced by a
        ' fresh copy of the default, so earlier edits in it are lost.
        If chkDB.CheckState = CheckState.Checked Then
            Dim dtBase As String = System.IO.Path.Combine(ProjectFolder, Project.ProjectName & ".mdb")
            Debug.WriteLine("In CreateProject: dtbase=" & dtBase)

            If System.IO.File.Exists(dtBase) Then
                IO.File.Delete(dtBase)
                System.IO.File.Copy(DefaultDB, dtBase)
                ProjectDatabase = dtBase
                Project.ProjectDatabase = ProjectDatabase
                Debug.WriteLine("In CreateProject: ProjectDataBase=" & ProjectDatabase)
            Else
                System.IO.File.Copy(DefaultDB, dtBase)
                ProjectDatabase = dtBase
                Project.ProjectDatabase = ProjectDatabase
                Debug.WriteLine("In CreateProject: ProjectDataBase=" & ProjectDatabase)
            End If
            dtBase = Nothing
        Else
            'copy from user-specified DB
            Dim dtBase As String = System.IO.Path.Combine(ProjectFolder, Project.ProjectName & ".mdb")
            Dim stUserDB As String = txtLSPCdb.Text
            ' Compares case-insensitively and by containment. When the user's database already is
            ' the project database, nothing is copied, because deleting the target first would
            ' also delete the source.
            If stUserDB.ToUpper.Contains(dtBase.ToUpper) Then 'same db
                ProjectDatabase = dtBase
                Project.ProjectDatabase = ProjectDatabase
            Else
                ' Otherwise the user's database replaces the project database, which is named
                ' after the project, e.g. "MyProj.mdb" in the project folder.
                If System.IO.File.Exists(dtBase) Then 'if project DB file exists, then delete it and copy over the new user specified DB 
                    IO.File.Delete(dtBase)
                    System.IO.File.Copy(stUserDB, dtBase)
                    ProjectDatabase = dtBase
                    Project.ProjectDatabase = ProjectDatabase
                    Debug.WriteLine("In CreateProject-User: ProjectDB=" & dtBase & ", User=" & Project.UserDatabase)
                Else
                    System.IO.File.Copy(stUserDB, dtBase)
                    ProjectDatabase = dtBase
                    Project.ProjectDatabase = ProjectDatabase
                    Debug.WriteLine("In CreateProject: ProjectDataBase=" & ProjectDatabase)
                End If

            End If
        End If
        Debug.WriteLine("In CreateProject: ProjectDataBase=" & Project.ProjectDatabase)

        ' The output folder must exist before the met station shapefile is written into it below.
        If Not My.Computer.FileSystem.DirectoryExists(Project.OutputFolder) Then
            My.Computer.FileSystem.CreateDirectory(Project.OutputFolder)
        End If
        OutputFolder = Project.OutputFolder

        ' The weather folder is always the "Weather" subfolder of the project folder.
        WeatherFolder = Project.ProjectFolder & "\Weather"
        If Not My.Computer.FileSystem.DirectoryExists(WeatherFolder) Then
            My.Computer.FileSystem.CreateDirectory(WeatherFolder)
        End If
        Project.WeatherFolder = WeatherFolder

        If chkPS.CheckState = CheckState.Checked Then
            If Not txtDMRFile.Text Is Nothing Then
                DMRFile = txtDMRFile.Text
                ' WithPointSources is cleared first so that only a successful ReadDMRFile sets it
                ' back to True; IsPCSProcessed then copies that outcome.
                WithPointSources = False
                ReadDMRFile(txtDMRFile.Text)
                IsPCSProcessed = WithPointSources
                Project.DMRFile = DMRFile
            Else
                ErrMsg = "Please specify the Point Source DMR datafile!"
                MessageBox.Show(ErrMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                LSPCProjectOpen = False
                Exit Sub
            End If
        Else
            ' Without point sources, every point-source and withdrawal flag is cleared and the
            ' checkbox is forced unchecked to match.
            WithWithdrawals = False
            WithPointSources = False
            IsPCSProcessed = False
            chkPS.CheckState = CheckState.Unchecked
        End If

        ' Only the years of the chosen dates are kept on Project, e.g. 2001-01-01 to 2010-12-31
        ' gives PeriodFrom "2001" and PeriodTo "2010".
        SimStart = dtStartDate.Value
        SimEnd = dtEndDate.Value

        PeriodFrom = SimStart.Year
        PeriodTo = SimEnd.Year
        Project.PeriodFrom = PeriodFrom.ToString
        Project.PeriodTo = PeriodTo.ToString

        'save the Met data set info to project file and display in met tab
        If Not String.IsNullOrEmpty(Project.WeatherDatabase) Then
            GetWDMFileAttributes(Project.WeatherDatabase)
            CreateMetStationLayer()
        End If

        ' Analysis tabs and the calculate menu appear only if no step above cleared
        ' LSPCProjectOpen.
        If LSPCProjectOpen Then
            SetWCSHydroTabs()
            'hides the Open/Create Project menu button from the main menu ribbon
            mnuProject.Visible = False

            'Enable calculate button if project is successfully open
            mnuCalculate.Enabled = True
        End If

        ' Saving comes last so that the project file holds every Project property set earlier in
        ' this method.
        SetProject()

        'save project
        Project.SaveProject(Project.LSPCProject)

    End Sub

    ''' <summary>
    ''' Create LSPC Met Station Shapefile from the dictStations
    ''' </summary>
    Private Sub CreateMetStationLayer()
        Dim retVal As Boolean
        Dim fileName As String
        'define LSPC met stations shapefile
        Dim vProjectMetShapefile As String = Project.OutputFolder & g_PathChar & "LSPCMetLayer.shp"
        Debug.WriteLine("LSPC met shapefile ..." & vProjectMetShapefile)
        ' The layer is removed from the map before its files are deleted, so that the map no
        ' longer refers to the shapefile being replaced.
        If GisUtil.IsLayerByFileName(vProjectMetShapefile) Then
            Dim i As Integer
            i = GisUtil.LayerIndex(vProjectMetShapefile)
            GisUtil.RemoveLayer(i)
        End If
        If System.IO.File.Exists(vProjectMetShapefile) Then
            System.IO.File.Delete(vProjectMetShapefile)
        End If
        ' Companion files are deleted too, so CreateNew starts without stale attribute, index or
        ' projection files.
        fileName = Project.OutputFolder & "\LSPCMetLayer.prj"
        If System.IO.File.Exists(fileName) Then
            System.IO.File.Delete(fileName)
        End If
        fileName = Project.OutputFolder & "\LSPCMetLayer.dbf"
        If System.IO.File.Exists(fileName) Then
            System.IO.File.Delete(fileName)
        End If
        fileName = Project.OutputFolder & "\LSPCMetLayer.shx"
        If System.IO.File.Exists(fileName) Then
            System.IO.File.Delete(fileName)
        End If
        'create su shapefile
        Dim MapWindowShape As New MapWinGIS.Shapefile
        ' The new point shapefile must be put into edit mode before fields and shapes can be
        ' inserted.
        retVal = MapWindowShape.CreateNew(vProjectMetShapefile, MapWinGIS.ShpfileType.SHP_POINT)
        Debug.WriteLine("Success creating shapefile ..." & retVal.ToString)
        retVal = MapWindowShape.StartEditingShapes(True)

        'create fields
        Dim ShpFileField As New MapWinGIS.Field
        ' Fields are appended in order, so their positions 0 to 6 (ID, DSN, LONGITUDE, LATITUDE,
        ' LOCATION, CONSTITUEN, SCENARIO) are the column indexes used by EditCellValue below.
        ShpFileField.Name = "ID"
        ShpFileField.Type = MapWinGIS.FieldType.INTEGER_FIELD
        ShpFileField.Width = 10
        retVal = MapWindowShape.EditInsertField(ShpFileField, MapWindowShape.NumFields)
        ShpFileField = Nothing

        ShpFileField = New MapWinGIS.Field
        ShpFileField.Name = "DSN"
        ShpFileField.Type = MapWinGIS.FieldType.INTEGER_FIELD
        ShpFileField.Width = 10
        retVal = MapWindowShape.EditInsertField(ShpFileField, MapWindowShape.NumFields)

        ShpFileField = New MapWinGIS.Field
        ShpFileField.Name = "LONGITUDE"
        ShpFileField.Type = MapWinGIS.FieldType.DOUBLE_FIELD
        ShpFileField.Width = 10
        retVal = MapWindowShape.EditInsertField(ShpFileField, MapWindowShape.NumFields)
        ShpFileField = Nothing

        ShpFileField = New MapWinGIS.Field
        ShpFileField.Name = "LATITUDE"
        ShpFileField.Type = MapWinGIS.FieldType.DOUBLE_FIELD
        ShpFileField.Width = 10
        retVal = MapWindowShape.EditInsertField(ShpFileField, MapWindowShape.NumFields)
        ShpFileField = Nothing

        ShpFileField = New MapWinGIS.Field
        ' LOCATION receives the station's staID and CONSTITUEN its Pcode; each text field is 10
        ' characters wide.
        ShpFileField.Name = "LOCATION"
        ShpFileField.Type = MapWinGIS.FieldType.STRING_FIELD
        ShpFileField.Width = 10
        retVal = MapWindowShape.EditInsertField(ShpFileField, MapWindowShape.NumFields)
        ShpFileField = Nothing

        ShpFileField = New MapWinGIS.Field
        ShpFileField.Name = "CONSTITUEN"
        ShpFileField.Type = MapWinGIS.FieldType.STRING_FIELD
        ShpFileField.Width = 10
        retVal = MapWindowShape.EditInsertField(ShpFileField, MapWindowShape.NumFields)
        ShpFileField = Nothing

        ShpFileField = New MapWinGIS.Field
        ShpFileField.Name = "SCENARIO"
        ShpFileField.Type = MapWinGIS.FieldType.STRING_FIELD
        ShpFileField.Width = 10
        retVal = MapWindowShape.EditInsertField(ShpFileField, MapWindowShape.NumFields)
        ShpFileField = Nothing

        '       project the shapfile from randomly picked layer
        Dim googprojstr As String = GisUtil.ProjectProjection
        ' Station coordinates come in longitude/latitude and are projected into the map project's
        ' projection.
        Dim decimaldegreeprojstr As String = "+proj=longlat +ellps=GRS80"
        ' stid starts at -1 and is incremented before use, so the first station gets ID 0, the
        ' second 1, and so on.
        Dim stid As Integer = -1 'start from the to-be-created index
        For Each lKeyValue As KeyValuePair(Of Integer, clsMetGages) In dictStations
            Dim lMetGages As clsMetGages = New clsMetGages(0, "", "", "", "", "", "", "", "") 'atcMetGage
            Dim DSN As Integer = 0
            Dim Lon As Double = 0.0
            Dim Lat As Double = 0.0
            lMetGages = lKeyValue.Value
            DSN = lMetGages.DSN
            'lat lon reference frame, WeaProc is at the point in grid center, NLDAS is on quadrant corner
            If lMetGages.Scenario.Contains("NLDAS") Then
                If lMetGages.DataSrc.Contains("WeaProc") Then
                    Lon = lMetGages.Lon
                    Lat = lMetGages.Lat
                Else 'datasrc is NLDAS
                    Lon = lMetGages.Lon - 0.125
                    Lat = lMetGages.Lat - 0.125
                End If
            Else 'assume scenario is either NCDC or user weather data, not shift any lat lon
                Lon = lMetGages.Lon
                Lat = lMetGages.Lat
            End If
            ' The point and the LONGITUDE/LATITUDE cells are filled from Lon and Lat as they stand
            ' after this call.
            GisUtil.ProjectPoint(Lon, Lat, decimaldegreeprojstr, googprojstr)
            'create shape
            ' create shape and feature by adding a shape and setting values for 
            Dim shp As MapWinGIS.Shape = New MapWinGIS.Shape()
            Dim pt As MapWinGIS.Point = New MapWinGIS.Point()
            shp.Create(MapWinGIS.ShpfileType.SHP_POINT)
            pt.x = Lon
            pt.y = Lat
            stid += 1
            shp.InsertPoint(pt, 0)
            ' Appending at NumShapes puts the shape last, so NumShapes - 1 is its row for the
            ' attribute values that follow.
            retVal = MapWindowShape.EditInsertShape(shp, MapWindowShape.NumShapes)

            'add values to dbf file since shape is added
            retVal = MapWindowShape.EditCellValue(0, MapWindowShape.NumShapes - 1, stid)
            retVal = MapWindowShape.EditCellValue(1, MapWindowShape.NumShapes - 1, DSN)
            retVal = MapWindowShape.EditCellValue(2, MapWindowShape.NumShapes - 1, Lon)
            retVal = MapWindowShape.EditCellValue(3, MapWindowShape.NumShapes - 1, Lat)
            retVal = MapWindowShape.EditCellValue(4, MapWindowShape.NumShapes - 1, lMetGages.staID)
            retVal = MapWindowShape.EditCellValue(5, MapWindowShape.NumShapes - 1, lMetGages.Pcode)
            retVal = MapWindowShape.EditCellValue(6, MapWindowShape.NumShapes - 1, lMetGages.Scenario)

            pt = Nothing
            shp = Nothing
        Next
        ' Stopping the edit with saving writes the shapes and attribute table to disk before the
        ' file is closed.
        retVal = MapWindowShape.StopEditingShapes(True, True)
        MapWindowShape.Close()
        MapWindowShape = Nothing

        'select layer that is doing projection
        If GisUtil.IsLayer("Weather Station Sites 2009") Then
            MetGagesLayer = GisUtil.LayerFileName(GisUtil.LayerIndex("Weather Station Sites 2009"))
        ElseIf GisUtil.IsLayer("met.shp") Then
            MetGagesLayer = GisUtil.LayerFileName(GisUtil.LayerIndex("met.shp"))
        ElseIf GisUtil.IsLayer("NLDAS Grid Center") Then
            MetGagesLayer = GisUtil.LayerFileName(GisUtil.LayerIndex("NLDAS Grid Center"))
        ElseIf GisUtil.IsLayer("Cataloging Unit Boundaries") Then
            MetGagesLayer = GisUtil.LayerFileName(GisUtil.LayerIndex("Cataloging Unit Boundaries"))
        ElseIf GisUtil.IsLayer("Accounting Unit Boundaries") Then
            MetGagesLayer = GisUtil.LayerFileName(GisUtil.LayerIndex("Accounting Unit Boundaries"))
        End If

        ' Strips the extension so that the sibling .prj of the chosen layer can be found, e.g.
        ' C:\gis\met.shp gives C:\gis\met.
        Dim tmpFilename As String = System.IO.Path.GetDirectoryName(MetGagesLayer)
        Debug.WriteLine("Path of MetGagesLayer=" & tmpFilename)
        tmpFilename = tmpFilename & g_PathChar & System.IO.Path.GetFileNameWithoutExtension(MetGagesLayer)
        'copy over prj file
        Dim pSrc As String = tmpFilename & ".prj"
        Debug.WriteLine("met projection file ..." & pSrc.ToString)
        Dim pDst As String = Project.OutputFolder & g_PathChar & "LSPCMetLayer.prj"
        If IO.File.Exists(pDst) Then
            IO.File.Delete(pDst)
        End If
        ' Copy throws if the chosen layer has no .prj file.
        IO.File.Copy(pSrc, pDst)

        GisUtil.AddLayer(Project.OutputFolder & "\LSPCMetLayer.shp", "LSPCMetLayer")

        ' From here on, MetGagesLayer points to the new shapefile, which is the source
        ' UpdateMetStationLayer copies from.
        MetGagesLayer = Project.OutputFolder & g_PathChar & "LSPCMetLayer.shp"

    End Sub

    ''' <summary>
    ''' Copies the shapefile named by MetGagesLayer, with its .dbf, .shx and .prj, into the output
    ''' folder as LSPCMetGages, then adds it to the map and records its path in LSPCMetLayer.
    ''' </summary>
    Private Sub UpdateMetStationLayer()
        Debug.WriteLine("project folder..." & Project.OutputFolder)
        Dim fileName As String = Project.OutputFolder & "\LSPCMetGages.shp"
        If GisUtil.IsLayerByFileName(fileName) Then GisUtil.RemoveLayer(GisUtil.LayerIndex(fileName))
        ' Base path without extension, used to find the companion files of MetGagesLayer.
        Dim tmpFilename As String = System.IO.Path.GetDirectoryName(MetGagesLayer) & "\" & System.IO.Path.GetFileNameWithoutExtension(MetGagesLayer)

        If System.IO.File.Exists(fileName) Then
            System.IO.File.Delete(fileName)
        End If
        ' The .shp is copied from MetGagesLayer itself; the other three parts are taken from its
        ' base path.
        System.IO.File.Copy(MetGagesLayer, fileName)

        fileName = Project.OutputFolder & "\LSPCMetGages.dbf"
        If System.IO.File.Exists(fileName) Then
            System.IO.File.Delete(fileName)
        End If
        System.IO.File.Copy(tmpFilename & ".dbf", fileName)

        fileName = Project.OutputFolder & "\LSPCMetGages.shx"
        If System.IO.File.Exists(fileName) Then
            System.IO.File.Delete(fileName)
        End If
        System.IO.File.Copy(tmpFilename & ".shx", fileName)

        fileName = Project.OutputFolder & "\LSPCMetGages.prj"
        If System.IO.File.Exists(fileName) Then
            System.IO.File.Delete(fileName)
        End If
        System.IO.File.Copy(tmpFilename & ".prj", fileName)

        GisUtil.AddLayer(Project.OutputFolder & "\LSPCMetGages.shp", "LSPCMetGages")
        LSPCMetLayer = Project.OutputFolder & "\LSPCMetGages.shp"
    End Sub

    ''' <summary>
    ''' Opens the named Access database through Jet OLE DB and fills the wash-off and EMC grids from
    ''' rows of DefaultParmWQ; errors are shown in a message box rather than passed to the caller.
    ''' </summary>
    Private Sub LoadDefaultWQTable(ByRef aDataBaseName As String)

        Dim aConnection As Data.Common.DbConnection = Nothing
        Try
            Dim connectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0; " & _
                    "Data Source=" & aDataBaseName
            ' A missing file raises an exception here, which the Catch below reports instead of
            ' trying a connection.
            If Not System.IO.File.Exists(aDataBaseName) Then
                Throw New ApplicationException("Database " & aDataBaseName & " Not found")
            End If

            aConnection = New OleDb.OleDbConnection(connectionString)
            aConnection.Open()

            'washoff and EMC tab
            Dim mySelectQuery As New System.Text.StringBuilder
            Dim dt As New Data.DataTable
            mySelectQuery.Append("Select * From DefaultParmWQ ")
            ' Only the rows for these four parameter names go to the wash-off grid.
            mySelectQuery.Append("where NAME in ('sqo', 'sqolim', 'wsqop','acqop') ")
            Dim aDataAdapter As New OleDb.OleDbDataAdapter(mySelectQuery.ToString, aConnection)
            aDataAdapter.Fill(dt)
            dgvDefWashOff.DataSource = dt
            aDataAdapter.Dispose()
            mySelectQuery = Nothing

            Dim mySelectQuery1 As New System.Text.StringBuilder
            Dim dt1 As New Data.DataTable
            mySelectQuery1.Append("Select * From DefaultParmWQ ")
            ' The three EMC parameter rows go to a separate grid.
            mySelectQuery1.Append("where NAME in ('soqc', 'ioqc', 'aoqc') ")
            Dim aDataAdapter1 As New OleDb.OleDbDataAdapter(mySelectQuery1.ToString, aConnection)
            aDataAdapter1.Fill(dt1)
            dgvDefEMC.DataSource = dt1
            aDataAdapter1.Dispose()
            mySelectQuery1 = Nothing

            ' This grid is bound to a table already held in LSPCDataSet, not to anything read
            ' through this connection.
            dgvWQDefParms.DataSource = LSPCDataSet.Tables.Item(21)

            aConnection.Close()

        Catch ex As Exception
            MessageBox.Show("Error connecting to default database!" & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        Finally
            ' Finally closes the connection on both the success and the error path; closing an
            ' already closed connection is allowed.
            If aConnection IsNot Nothing Then aConnection.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Loads a comma-separated DMR file into a dataset table, marks point sources as available, and
    ''' collects permits with negative values as withdrawals.
    ''' </summary>
    Private Sub ReadDMRFile(ByRef aDMRFile As String)

        Dim lWithdrawals As List(Of String) = New List(Of String)
        Dim lPipes As List(Of String) = New List(Of String)
        If Not My.Computer.FileSystem.FileExists(aDMRFile) Then
            WarningMsg("Unable to find required file: {0}.", aDMRFile)
            WithPointSources = False
            Exit Sub
        End If

        ' The table is cleared first, so reading a file again replaces its rows instead of adding
        ' to them.
        Dim tableDMR As Data.DataTable = LSPCDataSet.Tables.Item(7)
        tableDMR.Clear()

        Dim aReader As New IO.StreamReader(aDMRFile)
        Try
            ' The first line is a header and is skipped.
            aReader.ReadLine() 'throwing away the header line
            Do
                Dim aStr() As String = aReader.ReadLine().Split(",")
                ' Lines with fewer than seven fields are skipped, so blank or short lines do not
                ' stop the read.
                If aStr.Length < 7 Then Continue Do

                ' The third field is converted to an integer and zero-padded to five digits, e.g.
                ' "42" becomes "00042"; the sixth and seventh are stored as Single. A non-numeric
                ' value throws and ends the read in the Catch.
                tableDMR.Rows.Add(aStr(0), aStr(1), CInt(aStr(2)).ToString("00000"), aStr(3), aStr(4), CSng(aStr(5)), CSng(aStr(6)))

                ' A negative sixth field marks the permit as a withdrawal.
                If CSng(aStr(5)) < 0 Then
                    ' Each permit is listed once, with the pipe from its first negative row, so
                    ' lWithdrawals and lPipes stay in step by index.
                    If Not lWithdrawals.Contains(aStr(0).Trim) Then
                        lWithdrawals.Add(aStr(0).Trim)
                        lPipes.Add(aStr(1).Trim)
                        Debug.WriteLine("Permit=" & aStr(0).Trim & ", Pipe=" & aStr(1).Trim)
                    End If
                End If
            Loop Until aReader.EndOfStream

            dgvDMRData.DataSource = tableDMR
            ' Reached only when every line has been read without error; a failure leaves
            ' WithPointSources as the caller set it.
            WithPointSources = True 'flag PS is available

            If lWithdrawals.Count > 0 Then
                WithWithdrawals = True
                Dim tableWD As Data.DataTable = LSPCDataSet.Tables.Item(15) 'PSWithdrawal
                tableWD.Clear()
                ' One withdrawal row per permit, with the permit and pipe between 0 and -1.
                For i As Integer = 0 To lWithdrawals.Count - 1 Step 1
                    tableWD.Rows.Add(0, lWithdrawals(i), lPipes(i), -1)
                Next
            Else
                WithWithdrawals = False
            End If

        Catch ex As Exception
            ' Read errors are reported and not rethrown; the reader is still closed in Finally.
            ErrorMsg("Unable to read DMR data file: " & aDMRFile, ex)
        Finally
            aReader.Close()
            aReader.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Shows the hydrology tabs, subbasin and soil/land use, plus the point-source tab only when
    ''' WithPointSources is set, and selects the subbasin tab.
    ''' </summary>
    Private Sub SetWCSHydroTabs()

        If LSPCProjectOpen Then
            lOutBottom.Visible = True
            mnuCalculate.Visible = True
            If Not tabWCS.TabPages.Contains(TabSubbasin) Then
                tabWCS.TabPages.Add(TabSubbasin)
            End If
            tabWCS.SelectedTab = TabSubbasin

            If Not tabWCS.TabPages.Contains(TabSoilLULC) Then
                tabWCS.TabPages.Add(TabSoilLULC)
            End If

            If WithPointSources Then
                If Not tabWCS.TabPages.Contains(TabPCS) Then
                    tabWCS.TabPages.Add(TabPCS)
                End If
            Else
                If tabWCS.TabPages.Contains(TabPCS) Then
                    tabWCS.TabPages.Remove(TabPCS)
                End If

            End If

            ' The weather tab is always hidden in this view.
            If tabWCS.TabPages.Contains(TabWeather) Then
                tabWCS.TabPages.Remove(TabWeather)
            End If

            ' The water-quality, table and project tabs are removed only while tables have not
            ' been uploaded; once they have, their current visibility is left unchanged.
            If Not isTablesUploaded Then
                If tabWCS.TabPages.Contains(TabWQ) Then
                    tabWCS.TabPages.Remove(TabWQ)
                End If

                If tabWCS.TabPages.Contains(TabLSPCTable) Then
                    tabWCS.TabPages.Remove(TabLSPCTable)
                End If


                If tabWCS.TabPages.Contains(TabProject) Then
                    tabWCS.TabPages.Remove(TabProject)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Switches to the water-quality view by hiding the hydrology tabs, the bottom output panel and
    ''' the calculate menu, then shows and selects the WQ tab.
    ''' </summary>
    Private Sub SetWCSWQTabs()

        If LSPCProjectOpen Then
            lOutBottom.Visible = False
            mnuCalculate.Visible = False

            If tabWCS.TabPages.Contains(TabSubbasin) Then
                tabWCS.TabPages.Remove(TabSubbasin)
            End If

            If tabWCS.TabPages.Contains(TabSoilLULC) Then
                tabWCS.TabPages.Remove(TabSoilLULC)
            End If

            If tabWCS.TabPages.Contains(TabPCS) Then
                tabWCS.TabPages.Remove(TabPCS)
            End If

            If tabWCS.TabPages.Contains(TabWeather) Then
                tabWCS.TabPages.Remove(TabWeather)
            End If

            If Not tabWCS.TabPages.Contains(TabWQ) Then
                tabWCS.TabPages.Add(TabWQ)
            End If
            tabWCS.SelectedTab = TabWQ
        End If

    End Sub

    ''' <summary>
    ''' Like the WQ view but also hides the WQ tab and shows the LSPC table tab, without selecting
    ''' it.
    ''' </summary>
    Private Sub SetWCSTableTab()
        If LSPCProjectOpen Then
            lOutBottom.Visible = False
            mnuCalculate.Visible = False

            If tabWCS.TabPages.Contains(TabSubbasin) Then
                tabWCS.TabPages.Remove(TabSubbasin)
            End If

            If tabWCS.TabPages.Contains(TabSoilLULC) Then
                tabWCS.TabPages.Remove(TabSoilLULC)
            End If

            If tabWCS.TabPages.Contains(TabPCS) Then
                tabWCS.TabPages.Remove(TabPCS)
            End If

            If tabWCS.TabPages.Contains(TabWeather) Then
                tabWCS.TabPages.Remove(TabWeather)
            End If

            If tabWCS.TabPages.Contains(TabWQ) Then
                tabWCS.TabPages.Remove(TabWQ)
            End If

            If Not tabWCS.TabPages.Contains(TabLSPCTable) Then
                tabWCS.TabPages.Add(TabLSPCTable)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checking the box disables the database path inputs and records that the default database
    ''' will be copied; unchecking enables them again.
    ''' </summary>
    Private Sub chkDB_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDB.CheckedChanged

        If chkDB.Checked Then 'copy default database
            btnDB.Enabled = False
            txtLSPCdb.Enabled = False
            CopiedDefaultDatabase = True
        Else 'go to the specified base database
            btnDB.Enabled = True
            txtLSPCdb.Enabled = True
            CopiedDefaultDatabase = False
        End If

    End Sub

    ''' <summary>
    ''' Derives the database file name from the GIS project file, e.g. C:\work\basin.mwprj gives
    ''' "basin.mdb". If ".mwprj" is not found, the index is -1 and the result is just "mdb".
    ''' </summary>
    Private Function SetProjectDB() As String
        Dim dataBase As String = Nothing
        Dim strName As String = Nothing
        Dim prjName As String = GisUtil.ProjectFileName
        Dim idx As Integer = prjName.LastIndexOf(".mwprj")
        strName = prjName.Substring(0, idx + 1) + "mdb"

        Dim finfo As IO.FileInfo = New IO.FileInfo(strName)

        Dim filename As String = finfo.Name
        Debug.WriteLine("filename=" & filename)
        dataBase = filename
        Debug.WriteLine("db=" & dataBase)

        If chkDB.Checked Then
            Return dataBase
        Else
            Return dataBase
        End If

    End Function

    ''' <summary>
    ''' The report is looked up in OutputFolder under the GIS project's base name with .htm, e.g.
    ''' basin.mwprj gives basin.htm, and is shown in a modal browser form that is disposed once
    ''' closed.
    ''' </summary>
    Private Sub mnuViewGISReports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewGISReports.Click
        Dim reportName As String = System.IO.Path.GetFileNameWithoutExtension(GisUtil.ProjectFileName) & ".htm"
        Dim reportFile As String = OutputFolder & "\" & reportName
        If System.IO.File.Exists(reportFile) Then
            Dim frmReport As New frmViewReports
            frmReport.webBrowser.Navigate(reportFile)
            frmReport.ShowDialog()
            frmReport.Dispose()
        Else
            MsgBox("Cannot find GIS report " & vbCrLf & reportFile)
        End If
    End Sub

End Class
