' Part of the stand-in for atcMwGisUtility (GisUtil): reads a single-band GeoTIFF grid (strips or
' tiles; 8/16/32-bit integers or 32/64-bit floats) with BitMiracle.LibTiff.NET, its placement from the
' ModelTiepoint (33922) and ModelPixelScale (33550) tags and its no-data value from GDAL_NODATA (42113).
Imports System.Globalization
Imports System.IO
Imports BitMiracle.LibTiff.Classic
Imports NetTopologySuite.Algorithm.Locate
Imports NetTopologySuite.Geometries

Namespace atcMwGisUtility

    ''' <summary>
    ''' Decodes one band of a GeoTIFF into a row-major Single array (cell r, c at r*Width+c) and
    ''' answers cell queries over it. Load turns the path into a full path and returns the one
    ''' shared cached grid while that path and its last-write time match; otherwise Read registers
    ''' the tag extender once, sets the corner and cell size from the tie point and pixel scale,
    ''' reads the no-data text, and converts each pixel's first sample through Sample by format and
    ''' bit depth. Value, IsNoData, Slope and ForCellsInPolygon all use that layout, and
    ''' ForCellsInPolygon places a cell centre at (Left+(c+0.5)*DX, Top-(r+0.5)*DY). IsNoData also
    ''' compares at single precision, because values are stored as Single. When no no-data value is
    ''' read, only NaN counts as missing.
    ''' </summary>
    Friend Class clsGeoTiffGrid
        Public Width As Integer, Height As Integer
        ''' <summary>Map coordinates of the upper-left corner of the upper-left cell, and the cell size.</summary>
        Public Left As Double, Top As Double, DX As Double, DY As Double
        Public NoData As Double = Double.NaN
        Private mValues() As Single

        Private Shared mCacheFile As String
        Private Shared mCacheTime As Date
        Private Shared mCache As clsGeoTiffGrid

        Private Shared mParentExtender As Tiff.TiffExtendProc
        Private Shared mTagsRegistered As Boolean

        ''' <summary>Makes LibTiff know the GeoTIFF tags (and GDAL's no-data tag) when it reads a file.</summary>
        Public Shared Sub RegisterTags()
            If mTagsRegistered Then Return
            mTagsRegistered = True
            mParentExtender = Tiff.SetTagExtender(AddressOf ExtendTags)
        End Sub

        Private Shared Sub ExtendTags(ByVal tif As Tiff)
            tif.MergeFieldInfo({New TiffFieldInfo(TiffTag.GEOTIFF_MODELPIXELSCALETAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, True, True, "ModelPixelScale"),
                                New TiffFieldInfo(TiffTag.GEOTIFF_MODELTIEPOINTTAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, True, True, "ModelTiepoint"),
                                New TiffFieldInfo(CType(42113, TiffTag), -1, -1, TiffType.ASCII, FieldBit.Custom, True, False, "GDAL_NODATA")}, 3)
            If mParentExtender IsNot Nothing Then mParentExtender(tif)
        End Sub

        ''' <summary>The grid of that file (the last one read is kept while the file is unchanged).</summary>
        Public Shared Function Load(ByVal aFileName As String) As clsGeoTiffGrid
            Dim full As String = Path.GetFullPath(aFileName.Replace("\"c, Path.DirectorySeparatorChar))
            If Not File.Exists(full) Then Throw New FileNotFoundException("Grid file not found", aFileName)
            Dim t As Date = File.GetLastWriteTimeUtc(full)
            If mCache IsNot Nothing AndAlso mCacheFile = full AndAlso mCacheTime = t Then Return mCache
            Dim g As New clsGeoTiffGrid
            g.Read(full)
            mCache = g : mCacheFile = full : mCacheTime = t
            Return g
        End Function

        Private Sub Read(ByVal aFileName As String)
            RegisterTags()
            Using tif As Tiff = Tiff.Open(aFileName, "r")
                If tif Is Nothing Then Throw New IOException("Not a TIFF file: " & aFileName)
                Width = tif.GetField(TiffTag.IMAGEWIDTH)(0).ToInt()
                Height = tif.GetField(TiffTag.IMAGELENGTH)(0).ToInt()
                Dim bits As Integer = tif.GetFieldDefaulted(TiffTag.BITSPERSAMPLE)(0).ToInt()
                Dim fmtField = tif.GetFieldDefaulted(TiffTag.SAMPLEFORMAT)
                Dim fmt As SampleFormat = If(fmtField Is Nothing, SampleFormat.UINT, CType(fmtField(0).ToInt(), SampleFormat))
                Dim spp As Integer = tif.GetFieldDefaulted(TiffTag.SAMPLESPERPIXEL)(0).ToInt()
                Dim bps As Integer = bits \ 8
                Dim pixel As Integer = bps * spp

                Dim scale = tif.GetField(TiffTag.GEOTIFF_MODELPIXELSCALETAG)
                Dim tie = tif.GetField(TiffTag.GEOTIFF_MODELTIEPOINTTAG)
                If scale Is Nothing OrElse tie Is Nothing Then Throw New InvalidDataException("Not a GeoTIFF (no pixel scale or tie point): " & aFileName)
                Dim sc() As Double = scale(1).ToDoubleArray()
                Dim tp() As Double = tie(1).ToDoubleArray()
                DX = sc(0) : DY = sc(1)
                Left = tp(3) - tp(0) * DX
                Top = tp(4) + tp(1) * DY
                Dim nd = tif.GetField(CType(42113, TiffTag))
                If nd IsNot Nothing AndAlso nd.Length > 0 Then
                    Dim last As FieldValue = nd(nd.Length - 1)
                    Dim s As String = If(TypeOf last.Value Is Byte(), Text.Encoding.ASCII.GetString(last.GetBytes()), last.ToString())
                    Dim v As Double
                    If Double.TryParse(s.Trim(ChrW(0), " "c), NumberStyles.Float, CultureInfo.InvariantCulture, v) Then NoData = v
                End If

                ReDim mValues(Width * Height - 1)
                If tif.IsTiled() Then
                    Dim tw As Integer = tif.GetField(TiffTag.TILEWIDTH)(0).ToInt()
                    Dim th As Integer = tif.GetField(TiffTag.TILELENGTH)(0).ToInt()
                    Dim buf(tif.TileSize() - 1) As Byte
                    For ty As Integer = 0 To Height - 1 Step th
                        For tx As Integer = 0 To Width - 1 Step tw
                            tif.ReadTile(buf, 0, tx, ty, 0, 0)
                            For r As Integer = 0 To th - 1
                                If ty + r >= Height Then Exit For
                                For c As Integer = 0 To tw - 1
                                    If tx + c >= Width Then Exit For
                                    mValues((ty + r) * Width + tx + c) = Sample(buf, (r * tw + c) * pixel, bits, fmt)
                                Next
                            Next
                        Next
                    Next
                Else
                    Dim buf(tif.ScanlineSize() - 1) As Byte
                    For r As Integer = 0 To Height - 1
                        tif.ReadScanline(buf, r)
                        For c As Integer = 0 To Width - 1
                            mValues(r * Width + c) = Sample(buf, c * pixel, bits, fmt)
                        Next
                    Next
                End If
            End Using
        End Sub

        Private Shared Function Sample(ByVal b() As Byte, ByVal o As Integer, ByVal bits As Integer, ByVal fmt As SampleFormat) As Single
            Select Case fmt
                Case SampleFormat.IEEEFP
                    If bits = 64 Then Return CSng(BitConverter.ToDouble(b, o))
                    Return BitConverter.ToSingle(b, o)
                Case SampleFormat.INT
                    Select Case bits
                        Case 8 : Return CSng(CSByte(If(b(o) > 127, CInt(b(o)) - 256, CInt(b(o)))))
                        Case 16 : Return BitConverter.ToInt16(b, o)
                        Case Else : Return BitConverter.ToInt32(b, o)
                    End Select
                Case Else
                    Select Case bits
                        Case 8 : Return b(o)
                        Case 16 : Return BitConverter.ToUInt16(b, o)
                        Case Else : Return BitConverter.ToUInt32(b, o)
                    End Select
            End Select
        End Function

        Public Function Value(ByVal r As Integer, ByVal c As Integer) As Double
            Return mValues(r * Width + c)
        End Function

        Public Function IsNoData(ByVal v As Double) As Boolean
            If Double.IsNaN(v) Then Return True
            If Double.IsNaN(NoData) Then Return False
            Return v = NoData OrElse CSng(v) = CSng(NoData)
        End Function

        ''' <summary>
        ''' Slope at a cell, rise over run, from its 3x3 neighbourhood (Horn's formula); neighbours off the
        ''' grid or without data take the centre value. NaN when the cell has no data.
        ''' </summary>
        Public Function Slope(ByVal r As Integer, ByVal c As Integer) As Double
            Dim z0 As Double = Value(r, c)
            If IsNoData(z0) Then Return Double.NaN
            Dim z As Func(Of Integer, Integer, Double) =
                Function(dr, dc)
                    Dim rr As Integer = r + dr, cc As Integer = c + dc
                    If rr < 0 OrElse rr >= Height OrElse cc < 0 OrElse cc >= Width Then Return z0
                    Dim v As Double = Value(rr, cc)
                    Return If(IsNoData(v), z0, v)
                End Function
            Dim dzdx As Double = ((z(-1, 1) + 2 * z(0, 1) + z(1, 1)) - (z(-1, -1) + 2 * z(0, -1) + z(1, -1))) / (8 * DX)
            Dim dzdy As Double = ((z(1, -1) + 2 * z(1, 0) + z(1, 1)) - (z(-1, -1) + 2 * z(-1, 0) + z(-1, 1))) / (8 * DY)
            Return Math.Sqrt(dzdx * dzdx + dzdy * dzdy)
        End Function

        ''' <summary>Calls aAction(row, col) for every cell whose centre lies in the polygon.</summary>
        Public Sub ForCellsInPolygon(ByVal aPolygon As Geometry, ByVal aAction As Action(Of Integer, Integer))
            If aPolygon Is Nothing OrElse aPolygon.IsEmpty Then Return
            Dim env As Envelope = aPolygon.EnvelopeInternal
            Dim c0 As Integer = Math.Max(0, CInt(Math.Floor((env.MinX - Left) / DX)))
            Dim c1 As Integer = Math.Min(Width - 1, CInt(Math.Floor((env.MaxX - Left) / DX)))
            Dim r0 As Integer = Math.Max(0, CInt(Math.Floor((Top - env.MaxY) / DY)))
            Dim r1 As Integer = Math.Min(Height - 1, CInt(Math.Floor((Top - env.MinY) / DY)))
            Dim locator As New IndexedPointInAreaLocator(aPolygon)
            For r As Integer = r0 To r1
                Dim y As Double = Top - (r + 0.5) * DY
                For c As Integer = c0 To c1
                    Dim x As Double = Left + (c + 0.5) * DX
                    If locator.Locate(New Coordinate(x, y)) <> Location.Exterior Then aAction(r, c)
                Next
            Next
        End Sub
    End Class

End Namespace
