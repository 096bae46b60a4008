' Builds a copy of the basin shapefile and writes per-subbasin, weighted water-balance totals from
' a landuse output table into that copy. The constructor runs three steps in a fixed order. First
' it copies the .shp, .prj, .dbf and .shx files to LSPCSumLayer files and adds the copy to the
' map. Next it makes sure the SUBBASIN field and five output fields exist. Last it groups the
' table by subbasin and writes each group's sums into the matching feature. The later steps depend
' on SumMapLayer, which the first step sets, to find the layer.
Imports System.IO

Class clsSpatial

    ''' <summary>
    ''' Read only by LoadSummaryTable, which uses the "Subbasin" column as the group key, columns 4
    ''' to 8 as values and column 9 as each row's weight.
    ''' </summary>
    Private LanduseOutTable As Data.DataTable
    Private AnnualTable As Data.DataTable
    Private Subbasins As List(Of String)
    Private BasinLayer As String
    Private SumMapLayer As String

    ''' <summary>
    ''' This only replaces the stored table. The summary is written during construction, and nothing
    ''' in this class reloads it afterwards.
    ''' </summary>
    Public WriteOnly Property LanduseSum() As Data.DataTable
        Set(ByVal value As Data.DataTable)
            LanduseOutTable = value
        End Set
    End Property

    ''' <summary>
    ''' The call order matters: each later step finds the layer through SumMapLayer, which
    ''' CreateSummaryMapLayer sets.
    ''' </summary>
    Public Sub New(ByRef _lstBasins As List(Of String), ByRef _basinShp As String, ByVal _landusetbl As Data.DataTable)
        Subbasins = _lstBasins
        BasinLayer = _basinShp
        LanduseOutTable = _landusetbl
        CreateSummaryMapLayer()
        UpdateBasinLayer()
        LoadSummaryTable()
    End Sub

    Private Sub CreateSummaryMapLayer()
        Debug.WriteLine("Entering CreateSummaryMapLayer...")
        Dim folder As String = Path.GetDirectoryName(BasinLayer)
        Dim orgFilename As String = String.Empty
        Dim sLayerPrjFile As String
        Dim sOrgFile As String
        ' The name is fixed, so each run replaces any earlier summary layer in the basin
        ' shapefile's folder.
        SumMapLayer = Path.Combine(folder, "LSPCSumLayer" & ".shp")
        orgFilename = Path.GetFileNameWithoutExtension(BasinLayer)
        ' The layer is taken off the map before its files are deleted and recreated.
        If atcMwGisUtility.GisUtil.IsLayerByFileName(SumMapLayer) Then
            Dim idxLayerToRemove As Integer = atcMwGisUtility.GisUtil.LayerIndex(SumMapLayer)
            atcMwGisUtility.GisUtil.RemoveLayer(idxLayerToRemove)
        End If
        If File.Exists(SumMapLayer) Then
            File.Delete(SumMapLayer)
        End If
        ' File.Copy without overwrite throws if the target exists, so each target is deleted
        ' first. It also throws if a source file with the same base name is missing.
        File.Copy(BasinLayer, SumMapLayer)
        ' sLayerPrjFile is reused as the target path for the .prj, .dbf and .shx copies in turn.
        sLayerPrjFile = Path.Combine(folder, "LSPCSumLayer" & ".prj")
        If File.Exists(sLayerPrjFile) Then
            File.Delete(sLayerPrjFile)
        End If
        sOrgFile = Path.Combine(folder, orgFilename) & ".prj"
        File.Copy(sOrgFile, sLayerPrjFile)
        sLayerPrjFile = Path.Combine(folder, "LSPCSumLayer" & ".dbf")
        If File.Exists(sLayerPrjFile) Then
            File.Delete(sLayerPrjFile)
        End If
        sOrgFile = Path.Combine(folder, orgFilename) & ".dbf"
        File.Copy(sOrgFile, sLayerPrjFile)

        sLayerPrjFile = Path.Combine(folder, "LSPCSumLayer" & ".shx")
        If File.Exists(sLayerPrjFile) Then
            File.Delete(sLayerPrjFile)
        End If
        sOrgFile = Path.Combine(folder, orgFilename) & ".shx"
        File.Copy(sOrgFile, sLayerPrjFile)

        atcMwGisUtility.GisUtil.AddLayer(SumMapLayer, "LSPCSummaryLayer")
    End Sub

    Private Sub UpdateBasinLayer()
        Dim idxLayer As Integer
        Dim idxField As Integer
        Dim isfield As Boolean = False
        ' If the layer is not found, idxLayer keeps its default of 0 and the field calls act on
        ' layer 0.
        If (atcMwGisUtility.GisUtil.IsLayerByFileName(SumMapLayer)) Then
            idxLayer = atcMwGisUtility.GisUtil.LayerIndex(SumMapLayer)
        End If
        isfield = atcMwGisUtility.GisUtil.IsField(idxLayer, "SUBBASIN")
        If isfield Then
            idxField = atcMwGisUtility.GisUtil.FieldIndex(idxLayer, "SUBBASIN")
        Else
            ' A newly added SUBBASIN field is filled from Streamlink. Features are zero-based,
            ' hence l - 1. CInt throws if a link value is not numeric.
            idxField = atcMwGisUtility.GisUtil.AddField(idxLayer, "SUBBASIN", 0, 10)
            'Update field's value
            Dim idxlink As Integer = atcMwGisUtility.GisUtil.FieldIndex(idxLayer, "Streamlink")
            Dim rows As Integer = atcMwGisUtility.GisUtil.NumFeatures(idxLayer)
            For l As Integer = 1 To rows
                Dim linkValue As String = atcMwGisUtility.GisUtil.FieldValue(idxLayer, (l - 1), idxlink)
                atcMwGisUtility.GisUtil.SetFeatureValue(idxLayer, idxField, (l - 1), CInt(linkValue))
            Next
        End If

        ' Fields are added only when missing, so a rerun keeps the existing columns. The returned
        ' indexes are not used here.
        If Not (atcMwGisUtility.GisUtil.IsField(idxLayer, "Runoff")) Then
            idxField = atcMwGisUtility.GisUtil.AddField(idxLayer, "Runoff", 2, 10)
        End If
        If Not (atcMwGisUtility.GisUtil.IsField(idxLayer, "Interflow")) Then
            idxField = atcMwGisUtility.GisUtil.AddField(idxLayer, "Interflow", 2, 10)
        End If
        If Not (atcMwGisUtility.GisUtil.IsField(idxLayer, "Grndwater")) Then
            idxField = atcMwGisUtility.GisUtil.AddField(idxLayer, "Grndwater", 2, 10)
        End If
        If Not (atcMwGisUtility.GisUtil.IsField(idxLayer, "TotalFlow")) Then
            idxField = atcMwGisUtility.GisUtil.AddField(idxLayer, "TotalFlow", 2, 10)
        End If
        If Not (atcMwGisUtility.GisUtil.IsField(idxLayer, "ActualET")) Then
            idxField = atcMwGisUtility.GisUtil.AddField(idxLayer, "ActualET", 2, 10)
        End If
    End Sub

    Private Sub LoadSummaryTable()
        ' Each sum adds, over a subbasin's rows, the value column times column 9 divided by
        ' 8687.603. Example: runoff 2 and 4 with column-9 values 1000 and 3000 give (2000 + 12000)
        ' / 8687.603 ≈ 1.61.
        Dim qry = From dDataRows As Data.DataRow In LanduseOutTable.Rows
                  Group dDataRows By Subbasin = dDataRows("Subbasin")
                  Into SumSURO = Sum(CSng(dDataRows(4)) * CSng(dDataRows(9)) / 8687.603), _
                       SumIFLW = Sum(CSng(dDataRows(5)) * CSng(dDataRows(9)) / 8687.603), _
                       SumGW = Sum(CSng(dDataRows(6)) * CSng(dDataRows(9)) / 8687.603), _
                       SumFLW = Sum(CSng(dDataRows(7)) * CSng(dDataRows(9)) / 8687.603), _
                       SumAET = Sum(CSng(dDataRows(8)) * CSng(dDataRows(9)) / 8687.603)
                  Select Subbasin, SumSURO, SumIFLW, SumGW, SumFLW, SumAET
        'Dim preare out put to shape layer
        Dim idLayer As Integer = atcMwGisUtility.GisUtil.LayerIndex(SumMapLayer)
        Dim idFeature As Integer = 0
        Dim idxField As Integer = 0
        Dim idxSubbasin As Integer = 0
        ' This is the key field that FindFeatureIndex searches in each loop pass.
        idxSubbasin = atcMwGisUtility.GisUtil.FieldIndex(idLayer, "Subbasin")
        For Each basin In qry
            'for each basin, populate landuse output into layer
            Debug.WriteLine(basin.Subbasin.ToString() & ", " & _
                             basin.SumSURO.ToString() & ", " & _
                             basin.SumIFLW.ToString() & ", " & _
                             basin.SumGW.ToString() & ", " & _
                             basin.SumFLW.ToString())

            'first get index of shape file's feature
            idFeature = atcMwGisUtility.GisUtil.FindFeatureIndex(idLayer, idxSubbasin, CStr(CInt(basin.Subbasin)))

            Debug.WriteLine("idxfea=" & idFeature.ToString() & ", " & atcMwGisUtility.GisUtil.FieldType(idxSubbasin).ToString())

            'fill in the value
            idxField = atcMwGisUtility.GisUtil.FieldIndex(idLayer, "Runoff")
            Debug.WriteLine("idxfld runoff=" & idxField.ToString() & ", " & atcMwGisUtility.GisUtil.FieldType(idxField).ToString())
            atcMwGisUtility.GisUtil.SetFeatureValue(idLayer, idxField, idFeature, CSng(basin.SumSURO))

            idxField = atcMwGisUtility.GisUtil.FieldIndex(idLayer, "Interflow")
            Debug.WriteLine("idxfld intflow=" & idxField.ToString() & ", " & atcMwGisUtility.GisUtil.FieldType(idxField).ToString())
            atcMwGisUtility.GisUtil.SetFeatureValue(idLayer, idxField, idFeature, CSng(basin.SumIFLW))

            idxField = atcMwGisUtility.GisUtil.FieldIndex(idLayer, "Grndwater")
            Debug.WriteLine("idxfld gflow=" & idxField.ToString() & ", " & atcMwGisUtility.GisUtil.FieldType(idxField).ToString())
            atcMwGisUtility.GisUtil.SetFeatureValue(idLayer, idxField, idFeature, CSng(basin.SumGW))

            idxField = atcMwGisUtility.GisUtil.FieldIndex(idLayer, "TotalFlow")
            Debug.WriteLine("idxfld sumflow=" & idxField.ToString() & ", " & atcMwGisUtility.GisUtil.FieldType(idxField).ToString())
            atcMwGisUtility.GisUtil.SetFeatureValue(idLayer, idxField, idFeature, CSng(basin.SumFLW))

            idxField = atcMwGisUtility.GisUtil.FieldIndex(idLayer, "ActualET")
            Debug.WriteLine("idxfld aet=" & idxField.ToString() & ", " & atcMwGisUtility.GisUtil.FieldType(idxField).ToString())
            ' ActualET is written like the other fields, though the debug line above does not
            ' print it.
            atcMwGisUtility.GisUtil.SetFeatureValue(idLayer, idxField, idFeature, CSng(basin.SumAET))
        Next
    End Sub
End Class
