Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' The data of a small project for the Calculate step, in UTM zone 17N metres: two square
''' subbasins side by side (1 west, 2 east, 1 km each), a Taudem stream layer (reach 1 flows into reach 2,
''' the outlet), an elevation grid (GeoTIFF, metres, falling 5 m per 100 m eastwards), a cataloging-unit
''' layer (the projection of the station layer), the land use, impervious and soil layers that part 005
''' tabulates, a point source layer (one permit in subbasin 2, one outside), a weather database (WDM
''' stand-in text form) with two stations, one above each subbasin, and an NLDAS precipitation cell, the
''' pre-processed GIS file (as part 005 writes it) and a DMR file.
''' </summary>
Public Module SetupData

    Public Const X0 As Double = 500000, Y0 As Double = 3710000
    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Const Utm17 As String = "PROJCS[""NAD_1983_UTM_Zone_17N"",GEOGCS[""GCS_North_American_1983"",DATUM[""D_North_American_1983"",SPHEROID[""GRS_1980"",6378137.0,298.257222101]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",500000.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",-81.0],PARAMETER[""Scale_Factor"",0.9996],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1.0]]"

    ''' <summary>Writes the data into dir; returns the map layers in the order the host opens them.</summary>
    Public Function Make(dir As String) As String()
        Directory.CreateDirectory(dir)
        Dim box = Function(x1 As Double, y1 As Double, x2 As Double, y2 As Double) New Double() {x1, y1, x1, y2, x2, y2, x2, y1, x1, y1}
        WriteLayer(dir, "subbasins", MapWinGIS.ShpfileType.SHP_POLYGON, {"SUBBASIN:I"},
                   {box(X0, Y0, X0 + 1000, Y0 + 1000), box(X0 + 1000, Y0, X0 + 2000, Y0 + 1000)}, {New Object() {1}, New Object() {2}})
        WriteLayer(dir, "streams", MapWinGIS.ShpfileType.SHP_POLYLINE, {"LINKNO:I", "DSLINKNO:I", "Length:D", "Slope:D", "DS_Cont_Ar:D"},
                   {New Double() {X0 + 500, Y0 + 900, X0 + 500, Y0 + 500, X0 + 1000, Y0 + 500}, New Double() {X0 + 1000, Y0 + 500, X0 + 2000, Y0 + 500}},
                   {New Object() {1, 2, 800.0, 2.5, 1000000.0}, New Object() {2, -1, 1200.0, 1.0, 2000000.0}})
        WriteLayer(dir, "Cataloging Unit Boundaries", MapWinGIS.ShpfileType.SHP_POLYGON, {"HUC:S"}, {box(X0, Y0, X0 + 2000, Y0 + 1000)}, {New Object() {"03130001"}})
        WriteLayer(dir, "pcs", MapWinGIS.ShpfileType.SHP_POINT, {"NPDES:S", "FAC_NAME:S"},
                   {New Double() {X0 + 1500, Y0 + 300}, New Double() {X0 + 5000, Y0 + 5000}}, {New Object() {"GA0000001", "Town WWTP"}, New Object() {"GA0000002", "Far Plant"}})
        WriteGrid(Path.Combine(dir, "elev_m.tif"), X0 - 100, Y0 + 1100, 100, 22, 12, Function(x, y) 300 - 0.05 * (x - X0))
        ' The map layers the GIS file is tabulated from (part 005): NLCD land use (forest west, crops east,
        ' developed open space along the south), its impervious percentage and the soils (B west, C east).
        Dim developed = Function(y As Double) y < Y0 + 400
        WriteGrid(Path.Combine(dir, "nlcd.tif"), X0, Y0 + 1000, 100, 20, 10, Function(x, y) If(developed(y), 21, If(x < X0 + 1000, 41, 82)))
        WriteGrid(Path.Combine(dir, "impervious.tif"), X0, Y0 + 1000, 100, 20, 10, Function(x, y) If(developed(y), 10, 0))
        WriteLayer(dir, "soils", MapWinGIS.ShpfileType.SHP_POLYGON, {"MUID:S"}, {box(X0, Y0, X0 + 1000, Y0 + 1000), box(X0 + 1000, Y0, X0 + 2000, Y0 + 1000)},
                   {New Object() {"B"}, New Object() {"C"}})

        ' Two observed stations, ST1 above subbasin 1 and ST2 above subbasin 2, each with the seven
        ' constituents, and an NLDAS grid cell X1Y1 with precipitation only.
        Dim lines As New List(Of String)
        For Each nldas As String In {"DSN 301", "StaId: X1Y1", "Constituent: PREC", "Scenario: NLDAS", "Latitude: 33.6", "Longitude: -80.85", "Description: Grid", "DATA", "2015-01-01 00:00 0.1", "END"}
            lines.Add(nldas)
        Next
        For s As Integer = 1 To 2
            For Each c In {"PREC", "PEVT", "ATEM", "WIND", "SOLR", "DEWP", "CLOU"}.Select(Function(n, k) New With {.Name = n, .K = k})
                lines.AddRange({"DSN " & (s * 100 + c.K + 1), "StaId: ST" & s, "Constituent: " & c.Name, "Scenario: OBSERVED",
                                "Latitude: 33.524", "Longitude: " & (-81 + (s - 0.5) * 0.0108).ToString(Inv), "Description: Station" & s, "DATA"})
                For h As Integer = 0 To 23
                    lines.Add(New Date(2015, 1, 1).AddHours(h).ToString("yyyy-MM-dd HH:mm", Inv) & " " & (s + c.K / 10.0).ToString(Inv))
                Next
                lines.Add("END")
            Next
        Next
        File.WriteAllLines(Path.Combine(dir, "met.wdm"), lines)

        File.WriteAllLines(Path.Combine(dir, "subbasins_GIS.csv"), {
            "@LANDUSE,NLCD", "@NLCD_BASIN,LUCODE,PERVIOUS(AC),IMPERVIOUS(AC),SINKHOLE(AC)",
            "1,41,150.00000,0.00000,0.00000", "1,21,90.00000,7.10000,0.00000", "2,82,200.00000,0.00000,0.00000", "2,21,40.00000,7.10000,0.00000",
            "@ELEV_BASIN, MEANELEV", "1,275.0000", "2,225.0000",
            "@SOILS_BASIN, SOILS, AREA(AC)", "1,B,200.00000", "1,C,47.10000", "2,C,100.00000", "2,D,97.10000", "2,W,50.00000"})
        File.WriteAllLines(Path.Combine(dir, "dmr.csv"), {
            "PERMIT,PIPE,PARM,NAME,DATE,FLOW_CFS,CONC",
            "GA0000001,001,310,BOD,1/1/2015,1.5,12", "GA0000001,001,310,BOD,2/1/2015,1.25,10",
            "GA0000001,002,310,BOD,1/1/2015,-0.4,0", "GA0000002,001,665,TP,1/1/2015,0.5,0.3"})

        Return {"subbasins.shp", "streams.shp", "Cataloging Unit Boundaries.shp", "pcs.shp", "elev_m.tif"}.Select(Function(f) Path.Combine(dir, f)).ToArray()
    End Function

    ''' <summary>A shapefile (and its .prj) of the shapes, each a list of x, y; fields "NAME:I|D|S".</summary>
    Private Sub WriteLayer(dir As String, name As String, type As MapWinGIS.ShpfileType, fields As String(), shapes As Double()(), values As Object()())
        Dim sf As New MapWinGIS.Shapefile
        Dim file As String = Path.Combine(dir, name & ".shp")
        sf.CreateNew(file, type)
        sf.StartEditingShapes(True)
        For f As Integer = 0 To fields.Length - 1
            Dim p As String() = fields(f).Split(":"c)
            Dim t As MapWinGIS.FieldType = If(p(1) = "I", MapWinGIS.FieldType.INTEGER_FIELD, If(p(1) = "D", MapWinGIS.FieldType.DOUBLE_FIELD, MapWinGIS.FieldType.STRING_FIELD))
            sf.EditInsertField(New MapWinGIS.Field With {.Name = p(0), .Type = t, .Width = 16}, f)
        Next
        For i As Integer = 0 To shapes.Length - 1
            Dim shp As New MapWinGIS.Shape
            shp.Create(type)
            For k As Integer = 0 To shapes(i).Length - 1 Step 2
                shp.InsertPoint(New MapWinGIS.Point With {.x = shapes(i)(k), .y = shapes(i)(k + 1)}, shp.numPoints)
            Next
            sf.EditInsertShape(shp, i)
            For f As Integer = 0 To fields.Length - 1
                sf.EditCellValue(f, i, values(i)(f))
            Next
        Next
        sf.StopEditingShapes(True, True)
        sf.Close()
        IO.File.WriteAllText(Path.ChangeExtension(file, ".prj"), Utm17)
    End Sub

    ''' <summary>
    ''' A one-strip 32-bit float GeoTIFF of cols x rows cells of the given size, its upper-left corner at
    ''' (left, top), each cell the value at its centre; and its .prj.
    ''' </summary>
    Private Sub WriteGrid(file As String, left As Double, top As Double, cell As Double, cols As Integer, rows As Integer, z As Func(Of Double, Double, Double))
        Using w As New BinaryWriter(IO.File.Create(file))
            Dim data As Integer = 8 + 24 + 48, size As Integer = cols * rows * 4
            w.Write(Encoding.ASCII.GetBytes("II")) : w.Write(CShort(42)) : w.Write(data + size)
            For Each d As Double In {cell, cell, 0, 0, 0, 0, left, top, 0}   ' ModelPixelScale, ModelTiepoint
                w.Write(d)
            Next
            For r As Integer = 0 To rows - 1
                For c As Integer = 0 To cols - 1
                    w.Write(CSng(z(left + (c + 0.5) * cell, top - (r + 0.5) * cell)))
                Next
            Next
            ' tag, type (3 short, 4 long, 12 double), count, value or offset
            Dim tags As Integer()() = {New Integer() {256, 4, 1, cols}, New Integer() {257, 4, 1, rows}, New Integer() {258, 3, 1, 32},
                                       New Integer() {259, 3, 1, 1}, New Integer() {262, 3, 1, 1}, New Integer() {273, 4, 1, data},
                                       New Integer() {277, 3, 1, 1}, New Integer() {278, 4, 1, rows}, New Integer() {279, 4, 1, size},
                                       New Integer() {339, 3, 1, 3}, New Integer() {33550, 12, 3, 8}, New Integer() {33922, 12, 6, 32}}
            w.Write(CShort(tags.Length))
            For Each t As Integer() In tags
                w.Write(CUShort(t(0))) : w.Write(CShort(t(1))) : w.Write(t(2))
                If t(1) = 3 Then
                    w.Write(CShort(t(3))) : w.Write(CShort(0))
                Else
                    w.Write(t(3))
                End If
            Next
            w.Write(0)
        End Using
        IO.File.WriteAllText(Path.ChangeExtension(file, ".prj"), Utm17)
    End Sub
End Module
