' Stands in for atcMwGisUtility.GisUtil, the toolkit's Shared helpers over the GIS host's map: layers,
' attribute fields (written back to the .dbf), feature geometry (areas, overlaps, containment), grid
' statistics inside a polygon (from a GeoTIFF grid) and reprojecting a point. It works on the layers of
' the host stand-in (MapWindow.Interfaces), through NetTopologySuite, BitMiracle.LibTiff.NET and ProjNET.
' Layer, feature and field indices are 0-based.
Imports System.IO
Imports MapWindow.Interfaces
Imports NetTopologySuite.Geometries

Namespace atcMwGisUtility

    ''' <summary>Progress of a long GisUtil operation: aCurrent of aLast done.</summary>
    Public Delegate Sub GisUtilProgressHandler(ByVal aLabel As String, ByVal aCurrent As Integer, ByVal aLast As Integer)

    Public NotInheritable Class GisUtil

        Private Shared mMapWin As IMapWin
        Private Shared mStatusShow As Boolean = True
        Private Shared mCancel As Boolean

        ''' <summary>Raised during AssignContainingPolygons (the only long loop here).</summary>
        Public Shared Event Progress As GisUtilProgressHandler

        ''' <summary>The host (an IMapWin) whose layers GisUtil works on.</summary>
        Public Shared WriteOnly Property MappingObject As Object
            Set(value As Object)
                mMapWin = DirectCast(value, IMapWin)
            End Set
        End Property

        Public Shared Property StatusShow As Boolean
            Get
                Return mStatusShow
            End Get
            Set(value As Boolean)
                mStatusShow = value
            End Set
        End Property

        ''' <summary>Set True to stop AssignContainingPolygons early.</summary>
        Public Shared Property Cancel As Boolean
            Get
                Return mCancel
            End Get
            Set(value As Boolean)
                mCancel = value
            End Set
        End Property

        Private Shared ReadOnly Property Map As IMapWin
            Get
                If mMapWin Is Nothing Then Throw New InvalidOperationException("GisUtil.MappingObject is not set")
                Return mMapWin
            End Get
        End Property

        ' ---- layers ----

        Public Shared ReadOnly Property NumLayers As Integer
            Get
                Return Map.Layers.NumLayers
            End Get
        End Property

        Public Shared ReadOnly Property CurrentLayer As Integer
            Get
                Return Map.Layers.CurrentLayer
            End Get
        End Property

        Private Shared Function GetLayer(ByVal aLayerIndex As Integer) As Layer
            Dim lyr As Layer = Map.Layers(aLayerIndex)
            If lyr Is Nothing Then Throw New ArgumentException("Layer index " & aLayerIndex & " is not on the map")
            Return lyr
        End Function

        Private Shared Function GetShapefile(ByVal aLayerIndex As Integer) As MapWinGIS.Shapefile
            Dim sf As MapWinGIS.Shapefile = TryCast(GetLayer(aLayerIndex).GetObject(), MapWinGIS.Shapefile)
            If sf Is Nothing Then Throw New ArgumentException("Layer " & GetLayer(aLayerIndex).Name & " is not a shapefile")
            Return sf
        End Function

        ''' <summary>The layer's eLayerType as an Integer (Point=1, Line=2, Polygon=3, Grid=4).</summary>
        Public Shared Function LayerType(ByVal aLayerIndex As Integer) As Integer
            Return CInt(GetLayer(aLayerIndex).LayerType)
        End Function

        Public Shared Function LayerName(ByVal aLayerIndex As Integer) As String
            Return GetLayer(aLayerIndex).Name
        End Function

        Public Shared Function LayerFileName(ByVal aLayerIndex As Integer) As String
            Return GetLayer(aLayerIndex).FileName
        End Function

        ' Paths compare with either separator and in any case.
        Private Shared Function SamePath(ByVal a As String, ByVal b As String) As Boolean
            If String.IsNullOrEmpty(a) OrElse String.IsNullOrEmpty(b) Then Return False
            Return String.Equals(a.Replace("\"c, "/"c), b.Replace("\"c, "/"c), StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function FindLayer(ByVal aLayerNameOrFile As String, ByVal aByName As Boolean, ByVal aByFile As Boolean) As Integer
            If aByName Then
                For i As Integer = 0 To NumLayers - 1
                    If String.Equals(LayerName(i), aLayerNameOrFile, StringComparison.OrdinalIgnoreCase) Then Return i
                Next
            End If
            If aByFile Then
                For i As Integer = 0 To NumLayers - 1
                    If SamePath(LayerFileName(i), aLayerNameOrFile) Then Return i
                Next
                ' a relative or differently written path to the same file
                Try
                    Dim full As String = Path.GetFullPath(aLayerNameOrFile.Replace("\"c, Path.DirectorySeparatorChar))
                    For i As Integer = 0 To NumLayers - 1
                        If SamePath(LayerFileName(i), full) Then Return i
                    Next
                Catch ex As Exception
                End Try
            End If
            Return -1
        End Function

        ''' <summary>Index of the layer with that display name or file path; throws when there is none.</summary>
        Public Shared Function LayerIndex(ByVal aLayerNameOrFile As String) As Integer
            Dim i As Integer = FindLayer(aLayerNameOrFile, True, True)
            If i < 0 Then Throw New ArgumentException("Layer '" & aLayerNameOrFile & "' is not on the map")
            Return i
        End Function

        Public Shared Function IsLayer(ByVal aLayerName As String) As Boolean
            Return FindLayer(aLayerName, True, False) >= 0
        End Function

        Public Shared Function IsLayerByFileName(ByVal aLayerFileName As String) As Boolean
            Return FindLayer(aLayerFileName, False, True) >= 0
        End Function

        ''' <summary>Adds a shapefile or GeoTIFF grid to the map; False if it can't be opened.</summary>
        Public Shared Function AddLayer(ByVal aFileName As String, ByVal aLayerName As String) As Boolean
            Return Map.Layers.Add(aFileName, aLayerName) IsNot Nothing
        End Function

        Public Shared Sub RemoveLayer(ByVal aLayerIndex As Integer)
            Map.Layers.Remove(aLayerIndex)
        End Sub

        ' ---- project ----

        ''' <summary>The host's project file (it need not exist).</summary>
        Public Shared ReadOnly Property ProjectFileName As String
            Get
                Return Map.Project.FileName
            End Get
        End Property

        ''' <summary>The map projection as a proj4 string ("" when the map has none).</summary>
        Public Shared ReadOnly Property ProjectProjection As String
            Get
                Return modProjection.WktToProj4(Map.Project.ProjectionWKT)
            End Get
        End Property

        ''' <summary>The map's length unit: "Meters", "Feet", "Decimal Degrees" or "Unknown".</summary>
        Public Shared ReadOnly Property MapUnits As String
            Get
                Return modProjection.UnitsOf(Map.Project.ProjectionWKT)
            End Get
        End Property

        ''' <summary>Reprojects the point (x, y) in place from one projection to another (proj4 or WKT).</summary>
        Public Shared Sub ProjectPoint(ByRef aX As Double, ByRef aY As Double, ByVal aFromProjection As String, ByVal aToProjection As String)
            modProjection.Transform(aX, aY, aFromProjection, aToProjection)
        End Sub

        ' ---- fields ----

        Public Shared Function NumFeatures(ByVal aLayerIndex As Integer) As Integer
            Return GetShapefile(aLayerIndex).NumShapes
        End Function

        Public Shared Function NumFields(ByVal aLayerIndex As Integer) As Integer
            Return GetShapefile(aLayerIndex).NumFields
        End Function

        Public Shared Function FieldName(ByVal aFieldIndex As Integer, ByVal aLayerIndex As Integer) As String
            Dim f As MapWinGIS.Field = GetShapefile(aLayerIndex).Field(aFieldIndex)
            If f Is Nothing Then Throw New ArgumentException("Field index " & aFieldIndex & " is not in layer " & LayerName(aLayerIndex))
            Return f.Name
        End Function

        ''' <summary>The field's type; without a layer index, in the current layer.</summary>
        Public Shared Function FieldType(ByVal aFieldIndex As Integer, Optional ByVal aLayerIndex As Integer = -1) As MapWinGIS.FieldType
            If aLayerIndex < 0 Then aLayerIndex = CurrentLayer
            Dim f As MapWinGIS.Field = GetShapefile(aLayerIndex).Field(aFieldIndex)
            If f Is Nothing Then Throw New ArgumentException("Field index " & aFieldIndex & " is not in layer " & LayerName(aLayerIndex))
            Return f.Type
        End Function

        Private Shared Function FindField(ByVal aLayerIndex As Integer, ByVal aFieldName As String) As Integer
            Dim sf As MapWinGIS.Shapefile = GetShapefile(aLayerIndex)
            For i As Integer = 0 To sf.NumFields - 1
                If String.Equals(sf.Field(i).Name, aFieldName, StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        ''' <summary>Index of the field (any case); throws when the layer has none of that name.</summary>
        Public Shared Function FieldIndex(ByVal aLayerIndex As Integer, ByVal aFieldName As String) As Integer
            Dim i As Integer = FindField(aLayerIndex, aFieldName)
            If i < 0 Then Throw New ArgumentException("Field '" & aFieldName & "' is not in layer " & LayerName(aLayerIndex))
            Return i
        End Function

        Public Shared Function IsField(ByVal aLayerIndex As Integer, ByVal aFieldName As String) As Boolean
            Return FindField(aLayerIndex, aFieldName) >= 0
        End Function

        ''' <summary>The cell: a String, Integer or Double by field type (an empty numeric cell gives 0, an empty text "").</summary>
        Public Shared Function FieldValue(ByVal aLayerIndex As Integer, ByVal aFeatureIndex As Integer, ByVal aFieldIndex As Integer) As Object
            Dim sf As MapWinGIS.Shapefile = GetShapefile(aLayerIndex)
            If aFeatureIndex < 0 OrElse aFeatureIndex >= sf.NumShapes Then Throw New ArgumentException("Feature index " & aFeatureIndex & " is not in layer " & LayerName(aLayerIndex))
            Dim f As MapWinGIS.Field = sf.Field(aFieldIndex)
            If f Is Nothing Then Throw New ArgumentException("Field index " & aFieldIndex & " is not in layer " & LayerName(aLayerIndex))
            Dim v As Object = sf.CellValue(aFieldIndex, aFeatureIndex)
            If v Is Nothing Then
                Select Case f.Type
                    Case MapWinGIS.FieldType.INTEGER_FIELD : Return 0
                    Case MapWinGIS.FieldType.DOUBLE_FIELD : Return 0.0
                    Case Else : Return ""
                End Select
            End If
            Return v
        End Function

        ''' <summary>Sets a cell and writes the layer's files.</summary>
        Public Shared Sub SetFeatureValue(ByVal aLayerIndex As Integer, ByVal aFieldIndex As Integer, ByVal aFeatureIndex As Integer, ByVal aValue As Object)
            Dim sf As MapWinGIS.Shapefile = GetShapefile(aLayerIndex)
            If Not sf.EditCellValue(aFieldIndex, aFeatureIndex, aValue) Then
                Throw New ArgumentException("No cell at field " & aFieldIndex & ", feature " & aFeatureIndex & " in layer " & LayerName(aLayerIndex))
            End If
            If Not sf.Save() Then Throw New IOException("Could not write " & sf.Filename)
        End Sub

        ''' <summary>
        ''' Adds a field (aType: 0 string, 1 integer, 2 double; aWidth its length) at the end, writes the
        ''' layer's files and returns the new field's index.
        ''' </summary>
        Public Shared Function AddField(ByVal aLayerIndex As Integer, ByVal aFieldName As String, ByVal aType As Integer, ByVal aWidth As Integer) As Integer
            Dim sf As MapWinGIS.Shapefile = GetShapefile(aLayerIndex)
            Dim fld As New MapWinGIS.Field With {.Name = aFieldName, .Type = CType(aType, MapWinGIS.FieldType), .Width = aWidth}
            Dim idx As Integer = sf.NumFields
            If Not sf.EditInsertField(fld, idx) Then Throw New ArgumentException("Could not add field '" & aFieldName & "'")
            If Not sf.Save() Then Throw New IOException("Could not write " & sf.Filename)
            Return idx
        End Function

        ''' <summary>Index of the first feature whose field, as text, equals aValue; -1 if none.</summary>
        Public Shared Function FindFeatureIndex(ByVal aLayerIndex As Integer, ByVal aFieldIndex As Integer, ByVal aValue As String) As Integer
            Dim sf As MapWinGIS.Shapefile = GetShapefile(aLayerIndex)
            For i As Integer = 0 To sf.NumShapes - 1
                Dim v As Object = sf.CellValue(aFieldIndex, i)
                If v IsNot Nothing AndAlso String.Equals(CStr(v).Trim(), If(aValue, "").Trim(), StringComparison.OrdinalIgnoreCase) Then Return i
            Next
            Return -1
        End Function

        ' ---- geometry ----

        Private Shared Function FeatureGeometry(ByVal aLayerIndex As Integer, ByVal aFeatureIndex As Integer) As Geometry
            Dim shp As MapWinGIS.Shape = GetShapefile(aLayerIndex).Shape(aFeatureIndex)
            If shp Is Nothing Then Throw New ArgumentException("Feature index " & aFeatureIndex & " is not in layer " & LayerName(aLayerIndex))
            Return shp.Geometry
        End Function

        ''' <summary>Area of the feature in map units squared (0 for points and lines).</summary>
        Public Shared Function FeatureArea(ByVal aLayerIndex As Integer, ByVal aFeatureIndex As Integer) As Double
            Dim g As Geometry = FeatureGeometry(aLayerIndex, aFeatureIndex)
            If g Is Nothing Then Return 0
            Return g.Area
        End Function

        Public Shared Function OverlappingPolygons(ByVal aLayerIndex1 As Integer, ByVal aFeatureIndex1 As Integer,
                                                   ByVal aLayerIndex2 As Integer, ByVal aFeatureIndex2 As Integer) As Boolean
            Dim g1 As Geometry = FeatureGeometry(aLayerIndex1, aFeatureIndex1)
            Dim g2 As Geometry = FeatureGeometry(aLayerIndex2, aFeatureIndex2)
            If g1 Is Nothing OrElse g2 Is Nothing Then Return False
            Return g1.Intersects(g2)
        End Function

        ''' <summary>Area (map units squared) of the intersection of the two polygons.</summary>
        Public Shared Function AreaOverlappingPolygons(ByVal aLayerIndex1 As Integer, ByVal aFeatureIndex1 As Integer,
                                                       ByVal aLayerIndex2 As Integer, ByVal aFeatureIndex2 As Integer) As Double
            Dim g1 As Geometry = FeatureGeometry(aLayerIndex1, aFeatureIndex1)
            Dim g2 As Geometry = FeatureGeometry(aLayerIndex2, aFeatureIndex2)
            If g1 Is Nothing OrElse g2 Is Nothing OrElse Not g1.EnvelopeInternal.Intersects(g2.EnvelopeInternal) Then Return 0
            Try
                Return g1.Intersection(g2).Area
            Catch ex As TopologyException
                Return g1.Buffer(0).Intersection(g2.Buffer(0)).Area
            End Try
        End Function

        ''' <summary>
        ''' For each feature i of layer 1, aRelationships(i) = the index of the layer-2 polygon that contains
        ''' it (its interior point), or -1. The array is enlarged if it is shorter than layer 1.
        ''' </summary>
        Public Shared Sub AssignContainingPolygons(ByVal aLayerIndex1 As Integer, ByVal aLayerIndex2 As Integer, ByRef aRelationships() As Integer)
            Dim n1 As Integer = NumFeatures(aLayerIndex1)
            Dim n2 As Integer = NumFeatures(aLayerIndex2)
            If aRelationships Is Nothing OrElse aRelationships.Length < n1 Then ReDim Preserve aRelationships(Math.Max(0, n1 - 1))
            Dim polys As New List(Of Geometry)
            For j As Integer = 0 To n2 - 1
                polys.Add(FeatureGeometry(aLayerIndex2, j))
            Next
            mCancel = False
            For i As Integer = 0 To n1 - 1
                aRelationships(i) = -1
                Dim g As Geometry = FeatureGeometry(aLayerIndex1, i)
                If g IsNot Nothing Then
                    Dim pt As NetTopologySuite.Geometries.Point = g.InteriorPoint
                    For j As Integer = 0 To n2 - 1
                        If polys(j) IsNot Nothing AndAlso polys(j).EnvelopeInternal.Contains(pt.Coordinate) AndAlso polys(j).Covers(pt) Then
                            aRelationships(i) = j
                            Exit For
                        End If
                    Next
                End If
                RaiseEvent Progress("Assigning containing polygons", i + 1, n1)
                If mCancel Then Exit For
            Next
        End Sub

        ' ---- grids ----

        ''' <summary>Mean of the grid's cells (GeoTIFF file) whose centres lie in the polygon; 0 if none.</summary>
        Public Shared Sub GridMeanInPolygon(ByVal aGridFileName As String, ByVal aPolygonLayerIndex As Integer, ByVal aPolygonFeatureIndex As Integer, ByRef aMean As Double)
            Dim grid As clsGeoTiffGrid = clsGeoTiffGrid.Load(aGridFileName)
            Dim poly As Geometry = FeatureGeometry(aPolygonLayerIndex, aPolygonFeatureIndex)
            Dim sum As Double = 0, n As Integer = 0
            grid.ForCellsInPolygon(poly, Sub(r, c)
                                             Dim v As Double = grid.Value(r, c)
                                             If Not grid.IsNoData(v) Then
                                                 sum += v
                                                 n += 1
                                             End If
                                         End Sub)
            aMean = If(n > 0, sum / n, 0)
        End Sub

        ''' <summary>
        ''' Mean slope (rise over run: grid value units per map unit, from the 3x3 neighbourhood of each
        ''' cell) of the grid layer's cells whose centres lie in the polygon; 0 if none.
        ''' </summary>
        Public Shared Function GridSlopeInPolygon(ByVal aGridLayerIndex As Integer, ByVal aPolygonLayerIndex As Integer, ByVal aPolygonFeatureIndex As Integer) As Double
            Dim grid As clsGeoTiffGrid = clsGeoTiffGrid.Load(LayerFileName(aGridLayerIndex))
            Dim poly As Geometry = FeatureGeometry(aPolygonLayerIndex, aPolygonFeatureIndex)
            Dim sum As Double = 0, n As Integer = 0
            grid.ForCellsInPolygon(poly, Sub(r, c)
                                             Dim s As Double = grid.Slope(r, c)
                                             If Not Double.IsNaN(s) Then
                                                 sum += s
                                                 n += 1
                                             End If
                                         End Sub)
            Return If(n > 0, sum / n, 0)
        End Function

    End Class

End Namespace
