' Stands in for MapWinGIS, the host's map component: the shapefile members the LSPC plug-in calls
' (Shapefile, Field, Shape, Point and their enums; tkCursor), plus reading a shapefile for the host's
' layers and GisUtil. The file is kept in memory and written through NetTopologySuite.IO.Esri.Shapefile.
Imports System.IO
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf
Imports NetTopologySuite.IO.Esri.Dbf.Fields
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

Namespace MapWinGIS

    Public Enum tkCursor
        crsrMapDefault = 0
        crsrAppStarting = 1
        crsrArrow = 2
        crsrCross = 3
        crsrHelp = 4
        crsrIBeam = 5
        crsrNo = 6
        crsrSizeAll = 7
        crsrSizeNESW = 8
        crsrSizeNS = 9
        crsrSizeNWSE = 10
        crsrSizeWE = 11
        crsrUpArrow = 12
        crsrWait = 13
        crsrUserDefined = 14
    End Enum

    ''' <summary>Shape types, numbered as in the .shp header.</summary>
    Public Enum ShpfileType
        ''' <summary>
        ''' Only the two-dimensional shape types are defined here; MapWinGIS also has the Z and M
        ''' variants (such as SHP_POINTZ), which this stub cannot name.
        ''' </summary>
        SHP_NULLSHAPE = 0
        SHP_POINT = 1
        SHP_POLYLINE = 3
        SHP_POLYGON = 5
        SHP_MULTIPOINT = 8
    End Enum

    ''' <summary>dBase field types (0 = string, 1 = integer, 2 = double).</summary>
    Public Enum FieldType
        STRING_FIELD = 0
        INTEGER_FIELD = 1
        DOUBLE_FIELD = 2
    End Enum

    Public Class Point
        Private mX As Double, mY As Double
        Public Property x As Double
            Get
                Return mX
            End Get
            Set(value As Double)
                mX = value
            End Set
        End Property
        Public Property y As Double
            Get
                Return mY
            End Get
            Set(value As Double)
                mY = value
            End Set
        End Property
    End Class

    ''' <summary>A dBase field definition. Width is the field length; Precision the decimals of a double field.</summary>
    Public Class Field
        Private mName As String = ""
        Private mType As FieldType = FieldType.STRING_FIELD
        Private mWidth As Integer = 10
        Private mPrecision As Integer = 0
        Public Property Name As String
            Get
                Return mName
            End Get
            Set(value As String)
                mName = value
            End Set
        End Property
        Public Property Type As FieldType
            Get
                Return mType
            End Get
            Set(value As FieldType)
                mType = value
            End Set
        End Property
        Public Property Width As Integer
            Get
                Return mWidth
            End Get
            Set(value As Integer)
                mWidth = value
            End Set
        End Property
        Public Property Precision As Integer
            Get
                Return mPrecision
            End Get
            Set(value As Integer)
                mPrecision = value
            End Set
        End Property
    End Class

    ''' <summary>One shape: built point by point (Create, InsertPoint) or read from a file (Geometry).</summary>
    Public Class Shape
        Private mType As ShpfileType = ShpfileType.SHP_NULLSHAPE
        Private ReadOnly mPoints As New List(Of Coordinate)
        Private mGeometry As Geometry

        Friend Shared ReadOnly Factory As New GeometryFactory()

        Public Function Create(ByVal type As ShpfileType) As Boolean
            mType = type
            mPoints.Clear()
            mGeometry = Nothing
            Return True
        End Function

        Public ReadOnly Property ShapeType As ShpfileType
            Get
                Return mType
            End Get
        End Property

        Public ReadOnly Property numPoints As Integer
            Get
                If mGeometry IsNot Nothing Then Return mGeometry.NumPoints
                Return mPoints.Count
            End Get
        End Property

        ''' <summary>Inserts the point at index idx (clamped to 0..numPoints).</summary>
        Public Function InsertPoint(ByVal pt As Point, ByRef idx As Integer) As Boolean
            If pt Is Nothing Then Return False
            If mGeometry IsNot Nothing Then
                mPoints.Clear()
                mPoints.AddRange(mGeometry.Coordinates)
                mGeometry = Nothing
            End If
            Dim i As Integer = Math.Max(0, Math.Min(idx, mPoints.Count))
            mPoints.Insert(i, New Coordinate(pt.x, pt.y))
            Return True
        End Function

        ''' <summary>The shape as a NetTopologySuite geometry (Nothing for an empty shape).</summary>
        Public Property Geometry As Geometry
            Get
                If mGeometry IsNot Nothing Then Return mGeometry
                If mPoints.Count = 0 Then Return Nothing
                Select Case mType
                    Case ShpfileType.SHP_POINT
                        Return Factory.CreatePoint(mPoints(0))
                    Case ShpfileType.SHP_MULTIPOINT
                        Return Factory.CreateMultiPointFromCoords(mPoints.ToArray())
                    Case ShpfileType.SHP_POLYLINE
                        Return Factory.CreateLineString(mPoints.ToArray())
                    Case ShpfileType.SHP_POLYGON
                        Dim ring As New List(Of Coordinate)(mPoints)
                        If Not ring(0).Equals2D(ring(ring.Count - 1)) Then ring.Add(ring(0).Copy())
                        Return Factory.CreatePolygon(ring.ToArray())
                End Select
                Return Nothing
            End Get
            Set(value As Geometry)
                mGeometry = value
                mPoints.Clear()
                If value Is Nothing Then Return
                Select Case value.OgcGeometryType
                    Case OgcGeometryType.Point : mType = ShpfileType.SHP_POINT
                    Case OgcGeometryType.MultiPoint : mType = ShpfileType.SHP_MULTIPOINT
                    Case OgcGeometryType.LineString, OgcGeometryType.MultiLineString : mType = ShpfileType.SHP_POLYLINE
                    Case OgcGeometryType.Polygon, OgcGeometryType.MultiPolygon : mType = ShpfileType.SHP_POLYGON
                End Select
            End Set
        End Property

        ''' <summary>The centroid of the shape (Nothing for an empty shape).</summary>
        Public ReadOnly Property Centroid As Point
            Get
                Dim g As Geometry = Geometry
                If g Is Nothing OrElse g.IsEmpty Then Return Nothing
                Dim pt As New Point()
                pt.x = g.Centroid.X
                pt.y = g.Centroid.Y
                Return pt
            End Get
        End Property
    End Class

    Friend Module modPaths
        ''' <summary>The full path, with Windows backslashes turned into this system's separator.</summary>
        Friend Function NativePath(ByVal aPath As String) As String
            If Path.DirectorySeparatorChar <> "\"c Then aPath = aPath.Replace("\"c, Path.DirectorySeparatorChar)
            Return Path.GetFullPath(aPath)
        End Function
    End Module

    ''' <summary>
    ''' A shapefile held in memory: Open reads .shp/.dbf (and .prj), CreateNew starts an empty one,
    ''' the Edit* members change it, and StopEditingShapes(True, ...) or Save write it back.
    ''' </summary>
    Public Class Shapefile
        Private mFile As String = ""
        Private mType As ShpfileType = ShpfileType.SHP_NULLSHAPE
        Private mFields As New List(Of Field)
        Private mShapes As New List(Of Shape)
        Private mRows As New List(Of List(Of Object))
        Private mProjection As String = ""
        Private mEditing As Boolean

        Public ReadOnly Property Filename As String
            Get
                Return mFile
            End Get
        End Property
        Public ReadOnly Property ShapefileType As ShpfileType
            Get
                Return mType
            End Get
        End Property
        ''' <summary>The .prj text (WKT), "" if the shapefile has none.</summary>
        Public Property Projection As String
            Get
                Return mProjection
            End Get
            Set(value As String)
                mProjection = If(value, "")
            End Set
        End Property
        Public ReadOnly Property NumFields As Integer
            Get
                Return mFields.Count
            End Get
        End Property
        Public ReadOnly Property NumShapes As Integer
            Get
                Return mShapes.Count
            End Get
        End Property
        Public ReadOnly Property EditingShapes As Boolean
            Get
                Return mEditing
            End Get
        End Property
        Public ReadOnly Property Field(ByVal fieldIndex As Integer) As Field
            Get
                If fieldIndex < 0 OrElse fieldIndex >= mFields.Count Then Return Nothing
                Return mFields(fieldIndex)
            End Get
        End Property
        Public ReadOnly Property Shape(ByVal shapeIndex As Integer) As Shape
            Get
                If shapeIndex < 0 OrElse shapeIndex >= mShapes.Count Then Return Nothing
                Return mShapes(shapeIndex)
            End Get
        End Property
        Public ReadOnly Property CellValue(ByVal fieldIndex As Integer, ByVal shapeIndex As Integer) As Object
            Get
                If shapeIndex < 0 OrElse shapeIndex >= mRows.Count Then Return Nothing
                If fieldIndex < 0 OrElse fieldIndex >= mFields.Count Then Return Nothing
                Return mRows(shapeIndex)(fieldIndex)
            End Get
        End Property

        ''' <summary>Reads the shapefile (geometry, attributes and .prj) into memory.</summary>
        Public Function Open(ByVal shpFile As String) As Boolean
            Try
                Dim fields As New List(Of Field)
                Dim shapes As New List(Of Shape)
                Dim rows As New List(Of List(Of Object))
                Dim type As ShpfileType
                shpFile = NativePath(shpFile)
                Using reader = NetTopologySuite.IO.Esri.Shapefile.OpenRead(shpFile)
                    type = CType(CInt(reader.ShapeType), ShpfileType)
                    For Each f As DbfField In reader.Fields
                        Dim fld As New Field With {.Name = f.Name, .Width = f.Length, .Precision = f.NumericScale}
                        Select Case f.FieldType
                            Case DbfType.Numeric, DbfType.Float
                                fld.Type = If(f.NumericScale > 0 OrElse f.FieldType = DbfType.Float, FieldType.DOUBLE_FIELD, FieldType.INTEGER_FIELD)
                            Case Else
                                fld.Type = FieldType.STRING_FIELD
                        End Select
                        fields.Add(fld)
                    Next
                    Dim deleted As Boolean
                    While reader.Read(deleted)
                        If deleted Then Continue While
                        Dim shp As New Shape
                        shp.Create(type)
                        If reader.Geometry IsNot Nothing AndAlso Not reader.Geometry.IsEmpty Then shp.Geometry = reader.Geometry
                        shapes.Add(shp)
                        Dim row As New List(Of Object)
                        For i As Integer = 0 To fields.Count - 1
                            row.Add(ToCell(fields(i).Type, reader.Fields(i).Value))
                        Next
                        rows.Add(row)
                    End While
                End Using
                mFile = shpFile
                mType = type
                mFields = fields
                mShapes = shapes
                mRows = rows
                Dim prj As String = Path.ChangeExtension(mFile, ".prj")
                mProjection = If(File.Exists(prj), File.ReadAllText(prj).Trim(), "")
                mEditing = False
                Return True
            Catch ex As Exception
                Debug.WriteLine("Shapefile.Open " & shpFile & ": " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>Starts a new, empty shapefile of the given type; it is written on StopEditingShapes or Save.</summary>
        Public Function CreateNew(ByVal shpFile As String, ByVal type As ShpfileType) As Boolean
            If String.IsNullOrEmpty(shpFile) Then Return False
            mFile = NativePath(shpFile)
            mType = type
            mFields = New List(Of Field)
            mShapes = New List(Of Shape)
            mRows = New List(Of List(Of Object))
            mProjection = ""
            mEditing = True
            Return True
        End Function

        ''' <summary>
        ''' The startEditTable argument is ignored here, and the call only sets the editing flag; in
        ''' MapWinGIS a True value also starts editing of the attribute table.
        ''' </summary>
        Public Function StartEditingShapes(Optional ByVal startEditTable As Boolean = True) As Boolean
            mEditing = True
            Return True
        End Function

        ''' <summary>Ends editing; applyChanges = True writes the file.</summary>
        Public Function StopEditingShapes(Optional ByVal applyChanges As Boolean = True, Optional ByVal stopEditTable As Boolean = True) As Boolean
            mEditing = False
            ' With applyChanges False this stub keeps every in-memory edit, whereas MapWinGIS
            ' discards the changes. The stopEditTable argument is ignored.
            If applyChanges Then Return Save()
            Return True
        End Function

        ''' <summary>Inserts a field at index (clamped); existing rows get an empty cell.</summary>
        Public Function EditInsertField(ByVal newField As Field, ByRef fieldIndex As Integer) As Boolean
            ' This stub inserts the field even when EditingShapes is False. MapWinGIS refuses the
            ' call and reports a not-in-edit-mode error when editing has not been started.
            If newField Is Nothing OrElse String.IsNullOrEmpty(newField.Name) Then Return False
            Dim i As Integer = Math.Max(0, Math.Min(fieldIndex, mFields.Count))
            mFields.Insert(i, newField)
            For Each row In mRows
                row.Insert(i, Nothing)
            Next
            fieldIndex = i
            Return True
        End Function

        ''' <summary>Inserts a shape at index (clamped) with empty cells.</summary>
        Public Function EditInsertShape(ByVal newShape As Shape, ByRef shapeIndex As Integer) As Boolean
            ' This stub inserts the shape without checking EditingShapes, whereas MapWinGIS
            ' refuses the call outside edit mode.
            If newShape Is Nothing Then Return False
            Dim i As Integer = Math.Max(0, Math.Min(shapeIndex, mShapes.Count))
            mShapes.Insert(i, newShape)
            Dim row As New List(Of Object)
            For j As Integer = 1 To mFields.Count
                row.Add(Nothing)
            Next
            mRows.Insert(i, row)
            shapeIndex = i
            Return True
        End Function

        Public Function EditCellValue(ByVal fieldIndex As Integer, ByVal shapeIndex As Integer, ByVal newValue As Object) As Boolean
            ' This stub changes the cell without checking EditingShapes, whereas MapWinGIS refuses
            ' the call unless the table is being edited.
            If shapeIndex < 0 OrElse shapeIndex >= mRows.Count Then Return False
            If fieldIndex < 0 OrElse fieldIndex >= mFields.Count Then Return False
            mRows(shapeIndex)(fieldIndex) = ToCell(mFields(fieldIndex).Type, newValue)
            Return True
        End Function

        ''' <summary>Writes .shp, .shx, .dbf (and .prj when the projection is known) to Filename.</summary>
        Public Function Save() As Boolean
            Try
                Dim dbf As New List(Of DbfField)
                For Each f In mFields
                    Dim nm As String = If(f.Name.Length > 10, f.Name.Substring(0, 10), f.Name)
                    Select Case f.Type
                        Case FieldType.INTEGER_FIELD
                            dbf.Add(New DbfNumericInt32Field(nm, Math.Max(1, Math.Min(f.Width, 10))))
                        Case FieldType.DOUBLE_FIELD
                            ' Width and Precision as set; a double field without decimals keeps 6.
                            Dim prec As Integer = If(f.Precision > 0, f.Precision, 6)
                            dbf.Add(New DbfNumericDoubleField(nm, Math.Max(f.Width, prec + 12), prec))
                        Case Else
                            dbf.Add(New DbfCharacterField(nm, Math.Max(1, Math.Min(f.Width, 254))))
                    End Select
                Next
                Dim opts As New ShapefileWriterOptions(CType(CInt(mType), ShapeType), dbf.ToArray())
                Using writer = NetTopologySuite.IO.Esri.Shapefile.OpenWrite(mFile, opts)
                    For s As Integer = 0 To mShapes.Count - 1
                        writer.Geometry = ForWriting(mShapes(s).Geometry)
                        For i As Integer = 0 To dbf.Count - 1
                            Dim v As Object = mRows(s)(i)
                            If v Is Nothing OrElse TypeOf v Is DBNull Then
                                writer.Fields(i).Value = Nothing
                            ElseIf mFields(i).Type = FieldType.INTEGER_FIELD Then
                                writer.Fields(i).Value = CInt(v)
                            ElseIf mFields(i).Type = FieldType.DOUBLE_FIELD Then
                                writer.Fields(i).Value = CDbl(v)
                            Else
                                Dim str As String = CStr(v)
                                If str.Length > dbf(i).Length Then str = str.Substring(0, dbf(i).Length)
                                writer.Fields(i).Value = str
                            End If
                        Next
                        writer.Write()
                    Next
                End Using
                If mProjection <> "" Then File.WriteAllText(Path.ChangeExtension(mFile, ".prj"), mProjection)
                Return True
            Catch ex As Exception
                Debug.WriteLine("Shapefile.Save " & mFile & ": " & ex.Message)
                Return False
            End Try
        End Function

        Public Function Close() As Boolean
            ' Close only clears the editing flag in this stub, so Filename, fields, shapes and
            ' rows stay readable afterwards; MapWinGIS's Close releases the file and its data.
            mEditing = False
            Return True
        End Function

        ' The writer wants multi-part geometries for lines and polygons.
        Private Function ForWriting(ByVal g As Geometry) As Geometry
            If g Is Nothing Then Return Nothing
            Select Case mType
                Case ShpfileType.SHP_POLYLINE
                    If TypeOf g Is LineString Then Return MapWinGIS.Shape.Factory.CreateMultiLineString({DirectCast(g, LineString)})
                Case ShpfileType.SHP_POLYGON
                    If TypeOf g Is Polygon Then Return MapWinGIS.Shape.Factory.CreateMultiPolygon({DirectCast(g, Polygon)})
                Case ShpfileType.SHP_MULTIPOINT
                    If TypeOf g Is NetTopologySuite.Geometries.Point Then Return MapWinGIS.Shape.Factory.CreateMultiPoint({DirectCast(g, NetTopologySuite.Geometries.Point)})
            End Select
            Return g
        End Function

        ' A cell keeps the .NET type of its field: String, Integer or Double (Nothing when empty).
        Private Shared Function ToCell(ByVal t As FieldType, ByVal v As Object) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            Try
                Select Case t
                    Case FieldType.INTEGER_FIELD
                        If TypeOf v Is String AndAlso CStr(v).Trim() = "" Then Return Nothing
                        Return CInt(Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture))
                    Case FieldType.DOUBLE_FIELD
                        If TypeOf v Is String AndAlso CStr(v).Trim() = "" Then Return Nothing
                        Return Convert.ToDouble(v, Globalization.CultureInfo.InvariantCulture)
                    Case Else
                        Return Convert.ToString(v, Globalization.CultureInfo.InvariantCulture).TrimEnd()
                End Select
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class

End Namespace
