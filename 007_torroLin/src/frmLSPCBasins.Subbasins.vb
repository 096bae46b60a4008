' Loads the EMC table from a tab-delimited file into LstEMC and the dgvDefEMC grid, and derives
' subbasin and stream attributes on the GisUtil layers. CalculateSubbasinParameters is the main
' path. CheckIfTaudemDelineatedBasins decides whether the subbasin layer carries TauDEM output
' and, if so, copies its ids, slopes and acreage into SUBBASIN, SLO1 and AREAACRES; otherwise
' those fields are numbered or computed from the elevation layer and the feature areas. Both paths
' then write mean elevations from TabulateProcessedElevation into MEANELEV through
' ImportMeanElevation. CheckIfTaudemDelineatedStreams maps TauDEM stream fields onto reach fields
' in the same way, and FillSubbasinTable copies the finished subbasin attributes into a DataTable,
' reading the isBasinTaudemDelineated flag that the detection methods set.
Imports atcUtility
Imports atcMwGisUtility
Imports MapWinUtility
Imports System.IO
Imports System.Reflection

Partial Public Class frmLSPCBasins
    Inherits System.Windows.Forms.Form

#Region "Define Variables"
#End Region

#Region "EMC Grid Load/Save"
    ''' <summary>
    ''' Resolves EMC.txt under Plugins\LSPC beside the entry assembly, parses each data line into a
    ''' clsEMC added to LstEMC, then builds the editable dgvDefEMC columns and one grid row per
    ''' parsed entry.
    ''' </summary>
    Friend Sub LoadEMC()
        'Build EMC Object Table
        AppFolder = IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly.Location) & "\Plugins\LSPC"
        Dim EMCFile As String = AppFolder & "\EMC.txt"

        'If the default EMC file is missing, replace with default values
        If My.Computer.FileSystem.FileExists(EMCFile) = False Then
            WarningMsg("Unable to find required EMC file: {0}; replacing with default values.", EMCFile)
            ' The file is written from the SoilNames resource before the reader opens it, so the
            ' StreamReader below has a file at that path and parses the resource text exactly as
            ' it would parse a file found on disk.
            File.WriteAllText(EMCFile, My.Resources.SoilNames)
        End If

        Dim asLine As String()
        Dim EMCTmp As clsEMC
        Dim SR As New System.IO.StreamReader(EMCFile)
        Try
            ' The first line is a header and is read once before the loop, so every line the loop
            ' sees is treated as data.
            SR.ReadLine() 'trash the header line
            Do
                ' Fields are tab separated. A line with fewer than 10 fields, such as a blank
                ' line, fails the length check below and is skipped rather than raising an error.
                asLine = SR.ReadLine.Split(vbTab) ' changed to a tab on 4/18/17
                If asLine.Length >= 10 Then
                    ' The first ten fields go positionally into the clsEMC constructor; any fields
                    ' after the tenth are ignored.
                    EMCTmp = New clsEMC(asLine(0), asLine(1), asLine(2), asLine(3), asLine(4), asLine(5), asLine(6), asLine(7), asLine(8), asLine(9))
                    LstEMC.Add(EMCTmp)
                    EMCTmp = Nothing
                End If
            Loop Until SR.EndOfStream
        Catch ex As Exception
            ' Any exception stops parsing at that line. Entries already added stay in LstEMC and
            ' are still shown in the grid below.
            ErrorMsg("Unable to read soils data file: " & EMCFile, ex)
        Finally
            ' Running in Finally releases the file handle whether or not parsing failed.
            SR.Close()
            SR.Dispose()
        End Try

        'Build EMC Data Grid
        With dgvDefEMC
            .ReadOnly = False
            .AllowUserToAddRows = False
            .AllowUserToOrderColumns = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect

            Dim c As Integer
            ' Only six columns are built. Choose is 1-based, so c + 1 selects MODELLULC through
            ' TP, and the last four names in each list are never reached.
            For c = 0 To 5
                ' The column name and the header text come from parallel Choose lists at the same
                ' position; for example c = 1 gives the column HYDGRP with the header Soil Group.
                .Columns.Add(CStr(Choose(c + 1, "MODELLULC", "HYDGRP", "TYPE", "BOD", "TN", "TP", "SQO", "ACQOP", "SQOLIM", "QSQOP")), CStr(Choose(c + 1, "Model LULC", "Soil Group", "TYPE", "BOD", "TN", "TP", "SQO", "ACQOP", "SQOLIM", "QSQOP")))
                With .Columns(c)
                    .ValueType = GetType(String)
                    .HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                    .DefaultCellStyle.Alignment = IIf(c = -1, DataGridViewContentAlignment.MiddleLeft, DataGridViewContentAlignment.MiddleCenter)
                    .AutoSizeMode = IIf(c = -1, DataGridViewAutoSizeColumnMode.None, DataGridViewAutoSizeColumnMode.Fill)
                    .SortMode = DataGridViewColumnSortMode.NotSortable
                End With
            Next c

            For Each omEMC As clsEMC In LstEMC
                ' Values are added in the same order as the six columns above; the other clsEMC
                ' values remain only in LstEMC.
                .Rows.Add(omEMC.ModelLULC, omEMC.HYDGRP, omEMC.TYPE, omEMC.BOD, omEMC.TN, omEMC.TP)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sets the combo text to the first item that matches WildCard under the VB Like operator. For
    ''' example "*Forest*" picks the first item containing Forest. If nothing matches, the combo
    ''' text is left unchanged.
    ''' </summary>
    Private Sub SetDefault(ByVal cbo As ComboBox, ByVal WildCard As String)
        For Each item As String In cbo.Items
            If item Like WildCard Then
                cbo.Text = item 'Assign value
                GoTo ExitNested 'Exit on first match
            End If
        Next
ExitNested:
    End Sub
#End Region

#Region "Calculate Mean Elevation and Slope for Subbasins"

    ''' <summary>
    ''' Fills the MEANELEV field of every subbasin from the elevation layer. A polygon shapefile
    ''' gives an overlap-area-weighted mean of its GRIDCODE values. A grid gives the mean of its
    ''' cells inside each subbasin, divided by 100.
    ''' </summary>
    Public Shared Sub CalculateMeanElevation(ByVal aSubBasinThemeName As String, ByVal aElevationThemeName As String, Optional ByVal aElevUnits As String = "Meters")

        Debug.WriteLine("Entering CalculateMeanElevation...")

        Dim lSBLayerIndex As Integer = GisUtil.LayerIndex(aSubBasinThemeName)
        Dim lElevLayerIndex As Integer = GisUtil.LayerIndex(aElevationThemeName)

        Dim lAveElevFieldIndex As Integer
        If GisUtil.IsField(lSBLayerIndex, "MEANELEV") Then
            lAveElevFieldIndex = GisUtil.FieldIndex(lSBLayerIndex, "MEANELEV")
        Else 'Need to add field
            ' MEANELEV is created only when absent, so an existing field is overwritten in place.
            lAveElevFieldIndex = GisUtil.AddField(lSBLayerIndex, "MEANELEV", 2, 10)
        End If

        Dim j As Integer
        Dim numSubbasins As Integer
        Dim curElev As Double
        Dim curFeatAreaTot As Double
        Dim curElevTot As Double
        Dim lKeyFieldIndex As Integer
        Dim i As Integer
        Dim numElevFeatures As Integer
        ' The outer and inner loops count from 1 while GisUtil feature indices start at 0, which
        ' is why i - 1 and j - 1 are passed below.
        If GisUtil.LayerType(lElevLayerIndex) = 3 Then 'this is a shapefile
            lKeyFieldIndex = GisUtil.FieldIndex(lElevLayerIndex, "GRIDCODE")

            numSubbasins = GisUtil.NumFeatures(lSBLayerIndex)
            For j = 1 To numSubbasins
                Logger.Status("Calculating mean elevation for subbasin " & j.ToString)
                curFeatAreaTot = 0
                curElevTot = 0
                numElevFeatures = GisUtil.NumFeatures(lElevLayerIndex)
                For i = 1 To numElevFeatures
                    If GisUtil.OverlappingPolygons(lElevLayerIndex, i - 1, lSBLayerIndex, j - 1) Then
                        ' Each overlapping elevation polygon adds its overlap area to the total
                        ' and its elevation weighted by that area. For example, overlaps of area
                        ' 30 at elevation 100 and area 10 at elevation 200 give (3000 + 2000) / 40
                        ' = 125.
                        Dim curOverlapArea As Double = GisUtil.AreaOverlappingPolygons(lElevLayerIndex, i - 1, lSBLayerIndex, j - 1)
                        curFeatAreaTot += curOverlapArea
                        curElev = GisUtil.FieldValue(lElevLayerIndex, i - 1, lKeyFieldIndex)
                        curElevTot += curOverlapArea * curElev
                    End If
                Next
                ' A subbasin with no overlapping elevation polygon keeps both totals at 0. The
                ' guard skips the division, so MEANELEV is written as 0 for it.
                If curFeatAreaTot > 0 Then curElevTot /= curFeatAreaTot
                GisUtil.SetFeatureValue(lSBLayerIndex, lAveElevFieldIndex, j - 1, curElevTot)
            Next

            Logger.Status("Ready ...")
        Else
            Dim lSBFileName As String = GisUtil.LayerFileName(lSBLayerIndex)
            Dim lElevFileName As String = GisUtil.LayerFileName(lElevLayerIndex)

            numSubbasins = GisUtil.NumFeatures(lSBLayerIndex)
            Dim aAvg As Double
            ' This branch loops from 0, so j is passed to GisUtil without an offset, unlike the
            ' shapefile branch.
            For j = 0 To numSubbasins - 1
                Logger.Status("Calculating mean elevation for subbasin " & j.ToString)
                GisUtil.GridMeanInPolygon(lElevFileName, lSBLayerIndex, j, aAvg)

                ' The grid mean is divided by 100 before storing; a mean of 15250 is stored as
                ' 152.5.
                GisUtil.SetFeatureValue(lSBLayerIndex, lAveElevFieldIndex, j, aAvg / 100) 'Assume GRID elevations are always in cm!?!?!
            Next

            Logger.Status("Ready ...")

        End If

    End Sub

    ''' <summary>
    ''' Copies precomputed elevations into MEANELEV by matching each subbasin's SUBBASIN value, read
    ''' as text, against the dictionary keys. The dictionary is only read here.
    ''' </summary>
    Public Sub ImportMeanElevation(ByVal aSubBasinThemeName As String, ByRef dictElev As SortedDictionary(Of String, Single))
        Debug.WriteLine("Entering ImportMeanElevation...")

        Dim lSBLayerIndex As Integer = GisUtil.LayerIndex(aSubBasinThemeName)

        Dim lAveElevFieldIndex As Integer
        If GisUtil.IsField(lSBLayerIndex, "MEANELEV") Then
            lAveElevFieldIndex = GisUtil.FieldIndex(lSBLayerIndex, "MEANELEV")
        Else 'Need to add field
            lAveElevFieldIndex = GisUtil.AddField(lSBLayerIndex, "MEANELEV", 2, 10)
        End If

        ' SUBBASIN is looked up without an IsField check. CalculateSubbasinParameters ensures it
        ' exists on every path before this is called.
        Dim lSBNameFieldIndex As Integer = GisUtil.FieldIndex(lSBLayerIndex, "SUBBASIN") 'This is the subbasin name field

        Dim curElev As Single = 0.0
        Dim curSBName As String = String.Empty
        Dim curElevTot As Single = 0.0

        Dim numSubbasins As Integer = GisUtil.NumFeatures(lSBLayerIndex)

        For j As Integer = 1 To numSubbasins
            curSBName = GisUtil.FieldValue(lSBLayerIndex, j - 1, lSBNameFieldIndex)

            Logger.Status("Tabulating mean elevation for subbasin " & curSBName.ToString)
            ' On a missed key, TryGetValue sets curElevTot to 0, so a subbasin absent from
            ' dictElev gets MEANELEV 0 rather than the previous subbasin's value. Keys must match
            ' the field's text form, such as "12".
            dictElev.TryGetValue(curSBName, curElevTot)
            GisUtil.SetFeatureValue(lSBLayerIndex, lAveElevFieldIndex, j - 1, curElevTot)

        Next

        Logger.Status("Ready ...")

    End Sub
    ''' <summary>
    ''' Ensures SUBBASIN, SLO1, AREAACRES and MEANELEV are set on the subbasin layer. TauDEM layers
    ''' are filled inside CheckIfTaudemDelineatedBasins. Other layers are numbered, sloped and
    ''' measured here. Both then import mean elevations.
    ''' </summary>
    Public Sub CalculateSubbasinParameters(ByRef aDatatable As DataTable, ByVal aSubBasinThemeName As String, ByVal aElevationThemeName As String, Optional ByVal aElevUnits As String = "Meters")
        Debug.WriteLine("Entering CalculateSubbasinParameters...")

        Logger.Progress("Calculating Subbasin Parameters", 0, 3)
        Logger.Status("Calculating Subbasin Parameters ...")

        Dim lSBLayerIndex As Integer = GisUtil.LayerIndex(aSubBasinThemeName)
        Dim lElevLayerIndex As Integer = GisUtil.LayerIndex(aElevationThemeName)

        Dim numSubbasins As Integer = GisUtil.NumFeatures(lSBLayerIndex)
        Dim i As Integer
        isBasinTaudemDelineated = False
        ' This call can also write SUBBASIN, SLO1 and AREAACRES. It returns False both for layers
        ' that already hold all three fields and for layers with no TauDEM id field, and both
        ' cases fall into the branch below.
        isBasinTaudemDelineated = CheckIfTaudemDelineatedBasins(lSBLayerIndex)

        Debug.WriteLine("IsTaudemDelieneated = " & isBasinTaudemDelineated.ToString)

        Dim dictElev As SortedDictionary(Of String, Single)
        If Not isBasinTaudemDelineated Then
            Dim sbnamefield As Integer
            If GisUtil.IsField(lSBLayerIndex, "SUBBASIN") Then
                sbnamefield = GisUtil.FieldIndex(lSBLayerIndex, "SUBBASIN")
            Else
                ' A newly added SUBBASIN field is filled with 1, 2, 3 ... in feature order. An
                ' existing one is left as it is.
                sbnamefield = GisUtil.AddField(lSBLayerIndex, "SUBBASIN", 0, 10)

                For j As Integer = 1 To GisUtil.NumFeatures(lSBLayerIndex)
                    Logger.Status("Assigning Subbasin Numbers (" & j.ToString & " of " & numSubbasins.ToString & ")")
                    GisUtil.SetFeatureValue(lSBLayerIndex, sbnamefield, j - 1, j)
                Next
            End If
            Dim sloPerField As Integer
            ' An existing SLO1 field is kept as is, so slopes are only computed when the field has
            ' to be created.
            If GisUtil.IsField(lSBLayerIndex, "SLO1") Then
                Logger.Status("SLO1 found - Manual Delineation ...")
                'Need to specify elev units
                sloPerField = GisUtil.FieldIndex(lSBLayerIndex, "SLO1")
            Else
                sloPerField = GisUtil.AddField(lSBLayerIndex, "SLO1", 2, 10)

                Logger.Status("SLO1 not found - Manual Delineation: Calculating Subbasin slopes ...")
                Using New ProgressLevel(True, False)

                    Dim maxElev As Double
                    Dim minElev As Double
                    Dim curCellElev As Double
                    Dim curslope As Double

                    If GisUtil.LayerType(lElevLayerIndex) = 3 Then 'this is a shapefile
                        Dim numElevFeatures As Integer = GisUtil.NumFeatures(lElevLayerIndex)
                        Dim lKeyFieldIndex As Integer = GisUtil.FieldIndex(lElevLayerIndex, "GRIDCODE")

                        ' The array has numElevFeatures + 1 slots because a VB array bound is the
                        ' upper index; entries are compared against the 0-based subbasin index j -
                        ' 1.
                        Dim lRelationships(numElevFeatures) As Integer

                        GisUtil.AssignContainingPolygons(lElevLayerIndex, lSBLayerIndex, lRelationships)

                        For j As Integer = 1 To numSubbasins
                            Logger.Status("Calculating Slope from Elevation shape (" & j.ToString & " Of " & numSubbasins.ToString & ")")
                            Logger.Progress(j, numSubbasins)
                            Debug.WriteLine("Calculating Slope from Elevation shape (" & j.ToString & " Of " & numSubbasins.ToString & ")")
                            ' These sentinels let the first elevation found for the subbasin
                            ' become both the max and the min.
                            maxElev = -99999999.0
                            minElev = 99999999.0
                            For i = 1 To numElevFeatures
                                If lRelationships(i) = j - 1 Then
                                    curCellElev = GisUtil.FieldValue(lElevLayerIndex, i - 1, lKeyFieldIndex)

                                    If curCellElev > maxElev Then maxElev = curCellElev
                                    If curCellElev < minElev Then minElev = curCellElev
                                End If
                            Next
                            ' Slope is relief over the square root of the subbasin area. For
                            ' example, 50 m of relief over 1,000,000 square units gives 50 / 1000
                            ' = 0.05.
                            curslope = (maxElev - minElev) / Math.Pow(GisUtil.FeatureArea(lSBLayerIndex, j - 1), 0.5) 'assuming Gridcode is in meters

                            ' With Meters, the * 100 here and the / 100 on storing cancel, so 0.05
                            ' is stored as 0.05. With Feet, the net effect is division by 3.281.
                            ' Any other unit string leaves the slope unscaled apart from the final
                            ' / 100.
                            If aElevUnits = "Meters" Then
                                curslope *= 100
                            ElseIf aElevUnits = "Feet" Then
                                curslope = curslope * 100 / 3.281
                            Else
                            End If

                            ' Feet map units shrink the denominator by the feet-per-meter ratio,
                            ' and this multiplication offsets that.
                            If GisUtil.MapUnits.ToUpper = "FEET" Then curslope *= 3.281

                            GisUtil.SetFeatureValue(lSBLayerIndex, sloPerField, j - 1, curslope / 100)
                        Next
                    Else 'ARCVIEW GRID
                        Logger.Status("Calculating Slope from Elevation Grid")
                        For j As Integer = 1 To numSubbasins
                            Logger.Progress("Calculating Slope from Elevation Grid", j, numSubbasins)
                            Logger.Status("Calculating Slope from Elevation grid (" & j.ToString & " Of " & numSubbasins.ToString & ")")
                            Debug.WriteLine("Calculating Slope from Elevation grid (" & j.ToString & " Of " & numSubbasins.ToString & ")")

                            ' Only subbasins whose SLO1 value is not positive are computed, so
                            ' positive slopes already in the field are preserved.
                            If GisUtil.FieldValue(lSBLayerIndex, j - 1, sloPerField) <= 0 Then
                                curslope = GisUtil.GridSlopeInPolygon(lElevLayerIndex, lSBLayerIndex, j - 1)

                                If aElevUnits = "Meters" Then
                                    curslope *= 100
                                ElseIf aElevUnits = "Feet" Then
                                    curslope = curslope * 100 / 3.281
                                Else
                                End If

                                ' The same unit handling as the shapefile branch applies here, so
                                ' both sources store slope as a fraction on the same scale.
                                If GisUtil.MapUnits.ToUpper = "FEET" Then curslope *= 3.281
                                GisUtil.SetFeatureValue(lSBLayerIndex, sloPerField, j - 1, curslope / 100)
                            End If
                        Next
                    End If

                End Using
            End If

            Using New ProgressLevel(True, False)
                Logger.Status("Calculating Subbasin Areas ...")
                Debug.WriteLine("Calculating Subbasin Areas ...")
                Dim sbareaperField As Integer
                If GisUtil.IsField(lSBLayerIndex, "AREAACRES") Then
                    sbareaperField = GisUtil.FieldIndex(lSBLayerIndex, "AREAACRES")
                Else
                    sbareaperField = GisUtil.AddField(lSBLayerIndex, "AREAACRES", 2, 10)
                End If

                Dim sbareami2perField As Integer
                If GisUtil.IsField(lSBLayerIndex, "AREAMI2") Then
                    sbareami2perField = GisUtil.FieldIndex(lSBLayerIndex, "AREAMI2")
                Else
                    sbareami2perField = GisUtil.AddField(lSBLayerIndex, "AREAMI2", 2, 10)
                End If

                ' Area fields are recomputed on every run, whether or not AREAACRES and AREAMI2
                ' already existed.
                For j As Integer = 1 To GisUtil.NumFeatures(lSBLayerIndex) 'Changed to numFeatures (instead of numSubbasins) which were facing Incorrect area calculations (19-03-2014) 
                    Logger.Progress("Calculating areas from Elevation Grid", j, numSubbasins)

                    Dim curArea As Double = GisUtil.FeatureArea(lSBLayerIndex, j - 1)
                    ' Feet map units give square feet. Dividing by square feet per square meter
                    ' converts to square meters before the acre and square-mile factors.
                    If GisUtil.MapUnits.ToUpper = "FEET" Then curArea /= 10.763648640000001
                    ' Square meters to acres; for example, 4,046,860 square meters gives 1000
                    ' acres.
                    GisUtil.SetFeatureValue(lSBLayerIndex, sbareaperField, j - 1, curArea / 4046.86) 'assuming meters ..this compensates for datum transformations
                    ' Square meters to square miles; the same 4,046,860 square meters gives 1.5625
                    ' square miles.
                    GisUtil.SetFeatureValue(lSBLayerIndex, sbareami2perField, j - 1, curArea / 2589988.0)
                Next

            End Using
        End If

        ' This runs for every layer type, so MEANELEV always comes from the tabulated elevations
        ' rather than from CalculateMeanElevation.
        dictElev = TabulateProcessedElevation()

        Call ImportMeanElevation(aSubBasinThemeName, dictElev)
        dictElev = Nothing

        Logger.Status("") 'Clear progress bar

    End Sub

    ''' <summary>
    ''' Returns True only for a layer that is not manually delineated and has a StreamLink or
    ''' PolygonID field. In that case it copies the TauDEM id, AveSlope and Area_Acre values into
    ''' SUBBASIN, SLO1 and AREAACRES. The shared flag isBasinTaudemDelineated is set as a side
    ''' effect.
    ''' </summary>
    Public Function CheckIfTaudemDelineatedBasins(ByVal lSubbasinLayerIndex As Integer) As Boolean
        Debug.WriteLine("Entering CheckIfTaudemDelineatedBasins...")

        Dim sloPerField As Integer
        Dim sbnamefield As Integer
        Dim areaperfield As Integer
        Dim curslope As Double
        Dim curArea As Double
        Dim curSlopeFieldVal As String
        Dim curAreaFieldVal As String
        Dim curSubbasinNameField As String
        Dim curSubbasinDelineation As Integer

        ' A layer that already holds SUBBASIN, SLO1 and AREAACRES is treated as manual, and
        ' nothing is overwritten.
        If CheckIfManuallyDelineatedBasin(lSubbasinLayerIndex) Then
            'Basin is manually delineated
            Debug.WriteLine("Subbasins manually delineated  ...")
            Logger.Status("Subbasins manually delineated ...")
            isBasinTaudemDelineated = False
            Return False

        Else
            'subbasins not manually delineated (check for either streamline or polygonid field) as this can be done automatically by Basinator/Taudem
            If GisUtil.IsField(lSubbasinLayerIndex, "StreamLink") Then
                curSubbasinDelineation = GisUtil.FieldIndex(lSubbasinLayerIndex, "StreamLink")
                Logger.Status("Subbasins auto delineated Import Taudem routines ...")
                Debug.WriteLine("Subbasins auto delineated Import Taudem routines ...")
                isBasinTaudemDelineated = True
            ElseIf GisUtil.IsField(lSubbasinLayerIndex, "PolygonID") Then
                curSubbasinDelineation = GisUtil.FieldIndex(lSubbasinLayerIndex, "PolygonID")
                Logger.Status("Subbasins auto delineated Import Taudem routines ...")
                Debug.WriteLine("Subbasins auto delineated Import Taudem routines ...")
                isBasinTaudemDelineated = True
            Else
                Debug.WriteLine("Subbasins not delineated  ...")
                ' The flag is not reset on this path. CheckIfManuallyDelineatedBasin has just set
                ' it to True, and callers rely on the return value instead.
                Return False
                'return false as there is no value to start with
            End If

            If isBasinTaudemDelineated Then
                If GisUtil.IsField(lSubbasinLayerIndex, "SUBBASIN") Then
                    sbnamefield = GisUtil.FieldIndex(lSubbasinLayerIndex, "SUBBASIN")
                Else
                    sbnamefield = GisUtil.AddField(lSubbasinLayerIndex, "SUBBASIN", 0, 10)
                End If
                Dim numSubbasins As Integer = GisUtil.NumFeatures(lSubbasinLayerIndex)

                For j As Integer = 1 To numSubbasins
                    Logger.Progress("Assigning Subbasin from delineated basin", j, numSubbasins)
                    curSubbasinNameField = GisUtil.FieldValue(lSubbasinLayerIndex, j - 1, curSubbasinDelineation)
                    ' The id is converted with CInt, so a TauDEM id that is not a whole number
                    ' throws here.
                    GisUtil.SetFeatureValue(lSubbasinLayerIndex, sbnamefield, j - 1, CInt(curSubbasinNameField))
                Next
                'Assign Basin Slope to Field
                Dim sloTaudemFieldIndex As Integer = GisUtil.FieldIndex(lSubbasinLayerIndex, "AveSlope")
                If GisUtil.IsField(lSubbasinLayerIndex, "SLO1") Then
                    sloPerField = GisUtil.FieldIndex(lSubbasinLayerIndex, "SLO1")
                Else
                    sloPerField = GisUtil.AddField(lSubbasinLayerIndex, "SLO1", 2, 10)
                End If
                For j As Integer = 1 To numSubbasins
                    Logger.Progress("Assigning basin slopes from delineated basin", j, numSubbasins)

                    ' AveSlope holds percent and is stored as a fraction; for example, 2.5 becomes
                    ' 0.025. Its field index is taken without an IsField check, so the layer must
                    ' carry AveSlope.
                    curSlopeFieldVal = GisUtil.FieldValue(lSubbasinLayerIndex, j - 1, sloTaudemFieldIndex)
                    curslope = CSng(curSlopeFieldVal)
                    GisUtil.SetFeatureValue(lSubbasinLayerIndex, sloPerField, j - 1, curslope / 100) 'Curslope field stores slope value in %
                Next
                'Assign Area in Acres
                Dim areaTaudemFieldIndex As Integer = GisUtil.FieldIndex(lSubbasinLayerIndex, "Area_Acre")
                If GisUtil.IsField(lSubbasinLayerIndex, "AREAACRES") Then
                    areaperfield = GisUtil.FieldIndex(lSubbasinLayerIndex, "AREAACRES")
                Else
                    areaperfield = GisUtil.AddField(lSubbasinLayerIndex, "AREAACRES", 2, 10)
                End If
                For j As Integer = 1 To GisUtil.NumFeatures(lSubbasinLayerIndex)
                    Logger.Progress("Assigning areas (ac) from delineated basin", j, numSubbasins)
                    ' Area_Acre is already in acres and is copied without conversion; AREAMI2 is
                    ' not filled on this path.
                    curAreaFieldVal = GisUtil.FieldValue(lSubbasinLayerIndex, j - 1, areaTaudemFieldIndex)
                    curArea = CSng(curAreaFieldVal)

                    GisUtil.SetFeatureValue(lSubbasinLayerIndex, areaperfield, j - 1, curArea)

                Next
            End If
            Logger.Status("") 'Clear progress bar
            Return True

        End If
    End Function

    ''' <summary>
    ''' Treats the layer as manual only when SUBBASIN, SLO1 and AREAACRES are all present. It also
    ''' sets isBasinTaudemDelineated to the opposite of its result.
    ''' </summary>
    Public Function CheckIfManuallyDelineatedBasin(ByVal lSubbasinLayerIndex As Integer) As Boolean
        Debug.WriteLine("Entering CheckIfManuallyDelineatedBasin ...")
        If GisUtil.IsField(lSubbasinLayerIndex, "SUBBASIN") AndAlso GisUtil.IsField(lSubbasinLayerIndex, "SLO1") AndAlso GisUtil.IsField(lSubbasinLayerIndex, "AREAACRES") Then
            isBasinTaudemDelineated = False
            Return True
        Else
            isBasinTaudemDelineated = True
            Return False
        End If
    End Function

    Public Function CheckIfManuallyDelineatedStream(ByVal lStreamLayerIndex As Integer) As Boolean
        Debug.WriteLine("Entering CheckIfManuallyDelineatedStream ...")
        ' All six reach fields must be present for the stream layer to count as manual; missing
        ' any one of them gives False.
        If GisUtil.IsField(lStreamLayerIndex, "SUBBASINR") AndAlso GisUtil.IsField(lStreamLayerIndex, "SLO2") AndAlso GisUtil.IsField(lStreamLayerIndex, "WID2") AndAlso GisUtil.IsField(lStreamLayerIndex, "DEP2") AndAlso GisUtil.IsField(lStreamLayerIndex, "MINEL") AndAlso GisUtil.IsField(lStreamLayerIndex, "MAXEL") Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Returns True only when the stream layer has LINKNO and DSLINKNO, after filling seven reach
    ''' fields from TauDEM fields. Any other layer returns False and is left unchanged. The subbasin
    ''' layer index is not used.
    ''' </summary>
    Public Function CheckIfTaudemDelineatedStreams(ByVal lSubbasinLayerIndex As Integer, ByVal lStreamLayerIndex As Integer) As Boolean
        Debug.WriteLine("Entering CheckIfTaudemDelineatedStreams ...")
        Dim lFieldFromIndex As Integer
        Dim lFieldDestType As Integer
        Dim lFieldIndex As Integer
        Dim isStreamTaudemDelineated As Boolean = False


        If GisUtil.IsField(lStreamLayerIndex, "LINKNO") AndAlso GisUtil.IsField(lStreamLayerIndex, "DSLINKNO") Then
            'streamline can be auto delineated using Taudem routines Basinator/Taudem
            Logger.Status("Stream layer auto delineated Import Taudem routines ...")
            Debug.WriteLine("Stream layer auto delineated Import Taudem routines ...")
            isStreamTaudemDelineated = True
        Else
            If CheckIfManuallyDelineatedStream(lStreamLayerIndex) Then
                'Stream layer is manually delineated
                Logger.Status("Stream layer manually delineated ...")
                Debug.WriteLine("Stream layer manually delineated ...")
                ' Manual and unrecognised stream layers both return False; the manual case only
                ' adds a status message.
                Return False
            Else
                Return False
            End If
        End If

        If isStreamTaudemDelineated Then
            Debug.WriteLine("Stream layer is Taudem delineated ....")
            Dim curChoose As Integer = 1
            Dim SubbasinNameOrig As String
            Dim SubbasinNameDest As String
            ' Pass n copies the nth name of the second list into the nth name of the first: LINKNO
            ' to SUBBASIN, DSLINKNO to SUBBASINR, Length to LEN2, Slope to SLO2, DS_Cont_Ar to
            ' USSQKM. WID2 and DEP2 are then derived. The order matters because passes 6 and 7
            ' read the USSQKM values written in pass 5.
            Do
                'assign subbasin wid, dep, len, slope
                SubbasinNameOrig = Choose(curChoose, "SUBBASIN", "SUBBASINR", "LEN2", "SLO2", "USSQKM", "WID2", "DEP2")

                SubbasinNameDest = Choose(curChoose, "LINKNO", "DSLINKNO", "Length", "Slope", "DS_Cont_Ar", "MeanWidth", "MeanDepth")

                Logger.Progress("Assigning reach parameters from delineated streams, parameter :" & SubbasinNameOrig, curChoose, 7)
                'Assign housekeeping stuff
                If curChoose < 3 Then
                    ' Field type 0 is used for the two id fields and type 2 for the measured
                    ' values, matching the CInt and CSng writes below.
                    lFieldDestType = 0 'to make the ID an integer field
                Else
                    lFieldDestType = 2
                End If
                'check if field exists
                If GisUtil.IsField(lStreamLayerIndex, SubbasinNameOrig) Then
                    lFieldFromIndex = GisUtil.FieldIndex(lStreamLayerIndex, SubbasinNameOrig)
                Else
                    lFieldFromIndex = GisUtil.AddField(lStreamLayerIndex, SubbasinNameOrig, lFieldDestType, 10)
                End If
                ' Passes 6 and 7 have no matching TauDEM source field to look up, so lFieldIndex
                ' is set inside the feature loop for those passes.
                If curChoose <= 5 Then lFieldIndex = GisUtil.FieldIndex(lStreamLayerIndex, SubbasinNameDest)
                Dim curFieldVal As String
                Dim curFieldValWidth As String
                Dim curFieldValDepth As String
                For j As Integer = 1 To GisUtil.NumFeatures(lStreamLayerIndex)
                    If curChoose <= 5 Then
                        curFieldVal = GisUtil.FieldValue(lStreamLayerIndex, j - 1, lFieldIndex)
                        If curChoose < 3 Then
                            GisUtil.SetFeatureValue(lStreamLayerIndex, lFieldFromIndex, j - 1, CInt(curFieldVal))
                        Else
                            GisUtil.SetFeatureValue(lStreamLayerIndex, lFieldFromIndex, j - 1, CSng(curFieldVal))
                        End If
                        ' Slope is first written unchanged by the line above, then overwritten
                        ' here with the percent value divided by 100; for example, 3 becomes 0.03.
                        If curChoose = 4 Then
                            'set slope as m/m from taudem
                            GisUtil.SetFeatureValue(lStreamLayerIndex, lFieldFromIndex, j - 1, CSng(curFieldVal) / 100) ' Convert slope from % to m/m
                        End If

                        ''''Unit conversion from m^2 to mi^2 for SLEnDWidth computation and user unit visibility is changed to sq km. 3/13/2015
                        If curChoose = 5 Then
                            Dim Areasqkm As Single
                            ' Square meters to square kilometers; for example, 2,500,000 becomes
                            ' 2.5, overwriting the raw value written above.
                            Areasqkm = CSng(curFieldVal) / 1000 / 1000 ' Convert area from m^2 to sq km
                            GisUtil.SetFeatureValue(lStreamLayerIndex, lFieldFromIndex, j - 1, Areasqkm) 'Probably an unnecessary step
                        End If
                    End If


                    If curChoose = 6 Then       'Width
                        lFieldIndex = GisUtil.FieldIndex(lStreamLayerIndex, "USSQKM")
                        curFieldValWidth = GisUtil.FieldValue(lStreamLayerIndex, j - 1, lFieldIndex)
                        ' Width is a power law of the upstream area in square kilometers:
                        ' WidthAlpha * USSQKM ^ WidthBeta. The text field value is converted to a
                        ' number implicitly for the exponent.
                        GisUtil.SetFeatureValue(lStreamLayerIndex, lFieldFromIndex, j - 1, WidthAlpha * (curFieldValWidth) ^ WidthBeta)
                    End If
                    If curChoose = 7 Then       'Depth
                        lFieldIndex = GisUtil.FieldIndex(lStreamLayerIndex, "USSQKM")
                        curFieldValDepth = GisUtil.FieldValue(lStreamLayerIndex, j - 1, lFieldIndex)
                        ' Depth uses the same power law form with DepthAlpha and DepthBeta on the
                        ' same USSQKM value.
                        GisUtil.SetFeatureValue(lStreamLayerIndex, lFieldFromIndex, j - 1, DepthAlpha * (curFieldValDepth) ^ DepthBeta)
                    End If
                Next
                curChoose += 1
            Loop While curChoose <= 7
            Logger.Status("") 'Clear progress bar
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Rebuilds aDataTable with one row per subbasin feature. It copies only SUBBASIN, AREAACRES,
    ''' MEANELEV and SLO1 into the Subbasin, Area(ac), Elev(m) and Slope columns, which the table
    ''' must already define.
    ''' </summary>
    Public Sub FillSubbasinTable(ByRef aDataTable As DataTable, ByVal lSubbasinLayerIndex As Integer)
        Debug.WriteLine("Entering FillSubbasinTable ...")
        aDataTable.Clear()

        Dim i As Integer
        Dim curFieldVal As String
        Dim curFieldName As String
        ' Rows follow the layer's feature order. Other fields are read but dropped by the Case
        ' Else, and a listed field missing from the layer leaves its column unset in the row.
        For j As Integer = 0 To GisUtil.NumFeatures(lSubbasinLayerIndex) - 1
            Dim newRow As DataRow = aDataTable.NewRow
            For i = 0 To GisUtil.NumFields(lSubbasinLayerIndex) - 1
                curFieldName = GisUtil.FieldName(i, lSubbasinLayerIndex)
                curFieldVal = GisUtil.FieldValue(lSubbasinLayerIndex, j, i)
                ' Field names are matched case-insensitively, so a field named Slo1 is also picked
                ' up.
                Select Case curFieldName.ToUpper
                    Case "SUBBASIN" : newRow("Subbasin") = CInt(curFieldVal)
                    Case "AREAACRES" : newRow("Area(ac)") = CSng(curFieldVal)
                    Case "MEANELEV" : newRow("Elev(m)") = CSng(curFieldVal)
                    Case "SLO1"
                        ' SLO1 holds the slope as a fraction on both paths of
                        ' CalculateSubbasinParameters.
                        If isBasinTaudemDelineated Then
                            newRow("Slope") = CSng(curFieldVal)
                        Else
                            newRow("Slope") = CSng(curFieldVal)
                        End If
                    Case Else
                End Select
            Next
            ' Each row is added only after all of its fields are read, so the table holds complete
            ' rows in feature order.
            aDataTable.Rows.Add(newRow)
            newRow = Nothing
        Next
    End Sub
#End Region

End Class
