' Part of the stand-in for atcMwGisUtility (GisUtil): map projections through ProjNET. Reads the WKT of
' a .prj file, writes it as a proj4 string, reads a proj4 string (longlat, utm, tmerc, aea, lcc, merc)
' and reprojects points. Datum shifts are not applied (NAD83/GRS80 and WGS84 are taken as equal).
Imports System.Globalization
Imports System.Text
Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace atcMwGisUtility

    Friend Module modProjection
        Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Private ReadOnly mFactory As New CoordinateSystemFactory()

        Private Function N(ByVal d As Double) As String
            Return d.ToString("R", Inv)
        End Function

        ''' <summary>A coordinate system from a proj4 string ("+proj=...") or WKT.</summary>
        Public Function Parse(ByVal aText As String) As CoordinateSystem
            If String.IsNullOrWhiteSpace(aText) Then Throw New ArgumentException("No projection given")
            aText = aText.Trim()
            If aText.StartsWith("+") Then aText = Proj4ToWkt(aText)
            Return DirectCast(mFactory.CreateFromWkt(aText), CoordinateSystem)
        End Function

        Public Sub Transform(ByRef aX As Double, ByRef aY As Double, ByVal aFrom As String, ByVal aTo As String)
            Dim src As CoordinateSystem = Parse(aFrom)
            Dim dst As CoordinateSystem = Parse(aTo)
            Dim ct As ICoordinateTransformation = New CoordinateTransformationFactory().CreateFromCoordinateSystems(src, dst)
            Dim xy() As Double = ct.MathTransform.Transform(New Double() {aX, aY})
            aX = xy(0)
            aY = xy(1)
        End Sub

        Public Function UnitsOf(ByVal aWkt As String) As String
            If String.IsNullOrWhiteSpace(aWkt) Then Return "Unknown"
            Dim cs As CoordinateSystem
            Try
                cs = Parse(aWkt)
            Catch ex As Exception
                Return "Unknown"
            End Try
            If TypeOf cs Is GeographicCoordinateSystem Then Return "Decimal Degrees"
            Dim pcs As ProjectedCoordinateSystem = TryCast(cs, ProjectedCoordinateSystem)
            If pcs Is Nothing Then Return "Unknown"
            Dim m As Double = pcs.LinearUnit.MetersPerUnit
            If Math.Abs(m - 1) < 0.000001 Then Return "Meters"
            If Math.Abs(m - 0.3048) < 0.00001 Then Return "Feet"
            Return pcs.LinearUnit.Name
        End Function

        ' ---- proj4 -> WKT ----

        Private Function Proj4ToWkt(ByVal aProj4 As String) As String
            Dim p As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each tok In aProj4.Split({" "c, vbTab(0)}, StringSplitOptions.RemoveEmptyEntries)
                Dim t As String = tok.TrimStart("+"c)
                Dim eq As Integer = t.IndexOf("="c)
                If eq > 0 Then p(t.Substring(0, eq)) = t.Substring(eq + 1) Else p(t) = ""
            Next
            Dim dbl As Func(Of String, Double, Double) = Function(k, d) If(p.ContainsKey(k), Double.Parse(p(k), Inv), d)

            ' ellipsoid
            Dim a As Double = 6378137, rf As Double = 298.257222101, ename As String = "GRS 1980"
            Dim ell As String = If(p.ContainsKey("ellps"), p("ellps").ToLowerInvariant(), "")
            If ell = "" AndAlso p.ContainsKey("datum") Then
                Select Case p("datum").ToLowerInvariant()
                    Case "wgs84" : ell = "wgs84"
                    Case "nad27" : ell = "clrk66"
                    Case Else : ell = "grs80"
                End Select
            End If
            Select Case ell
                Case "wgs84" : a = 6378137 : rf = 298.257223563 : ename = "WGS 84"
                Case "clrk66" : a = 6378206.4 : rf = 294.978698213898 : ename = "Clarke 1866"
                Case "intl" : a = 6378388 : rf = 297 : ename = "International 1924"
                Case "sphere" : a = 6370997 : rf = 0 : ename = "Sphere"
            End Select
            If p.ContainsKey("a") Then
                a = dbl("a", a) : ename = "Custom"
                If p.ContainsKey("rf") Then
                    rf = dbl("rf", rf)
                ElseIf p.ContainsKey("b") Then
                    Dim b As Double = dbl("b", a)
                    rf = If(a = b, 0, a / (a - b))
                End If
            End If
            Dim geog As String = "GEOGCS[""GCS"",DATUM[""D"",SPHEROID[""" & ename & """," & N(a) & "," & N(rf) & "]],PRIMEM[""Greenwich"",0],UNIT[""Degree"",0.0174532925199433]]"

            Dim proj As String = If(p.ContainsKey("proj"), p("proj").ToLowerInvariant(), "longlat")
            If proj = "longlat" OrElse proj = "latlong" OrElse proj = "lonlat" OrElse proj = "latlon" Then Return geog

            Dim toMeter As Double = 1, unitName As String = "Meter"
            If p.ContainsKey("units") Then
                Select Case p("units").ToLowerInvariant()
                    Case "us-ft" : toMeter = 0.304800609601219 : unitName = "Foot_US"
                    Case "ft" : toMeter = 0.3048 : unitName = "Foot"
                    Case "km" : toMeter = 1000 : unitName = "Kilometer"
                End Select
            End If
            If p.ContainsKey("to_meter") Then toMeter = dbl("to_meter", 1) : unitName = "Unit"

            Dim cls As String
            Dim pars As New List(Of KeyValuePair(Of String, Double))
            Dim add As Action(Of String, Double) = Sub(k, v) pars.Add(New KeyValuePair(Of String, Double)(k, v))
            ' false easting/northing are in metres in proj4, in the CS unit in WKT
            Dim x0 As Double = dbl("x_0", 0) / toMeter, y0 As Double = dbl("y_0", 0) / toMeter
            Select Case proj
                Case "utm"
                    Dim zone As Integer = CInt(dbl("zone", 0))
                    If zone < 1 OrElse zone > 60 Then Throw New ArgumentException("utm needs +zone=1..60")
                    cls = "Transverse_Mercator"
                    add("latitude_of_origin", 0) : add("central_meridian", zone * 6 - 183) : add("scale_factor", 0.9996)
                    add("false_easting", 500000 / toMeter) : add("false_northing", If(p.ContainsKey("south"), 10000000, 0) / toMeter)
                Case "tmerc"
                    cls = "Transverse_Mercator"
                    add("latitude_of_origin", dbl("lat_0", 0)) : add("central_meridian", dbl("lon_0", 0))
                    add("scale_factor", dbl("k_0", dbl("k", 1))) : add("false_easting", x0) : add("false_northing", y0)
                Case "aea"
                    cls = "Albers_Conic_Equal_Area"
                    add("standard_parallel_1", dbl("lat_1", 0)) : add("standard_parallel_2", dbl("lat_2", dbl("lat_1", 0)))
                    add("latitude_of_center", dbl("lat_0", 0)) : add("longitude_of_center", dbl("lon_0", 0))
                    add("false_easting", x0) : add("false_northing", y0)
                Case "lcc"
                    cls = "Lambert_Conformal_Conic_2SP"
                    add("standard_parallel_1", dbl("lat_1", 0)) : add("standard_parallel_2", dbl("lat_2", dbl("lat_1", 0)))
                    add("latitude_of_origin", dbl("lat_0", 0)) : add("central_meridian", dbl("lon_0", 0))
                    add("false_easting", x0) : add("false_northing", y0)
                Case "merc"
                    If p.ContainsKey("lat_ts") Then
                        cls = "Mercator_2SP" : add("standard_parallel_1", dbl("lat_ts", 0))
                    Else
                        cls = "Mercator_1SP" : add("scale_factor", dbl("k_0", dbl("k", 1)))
                    End If
                    add("central_meridian", dbl("lon_0", 0)) : add("latitude_of_origin", 0)
                    add("false_easting", x0) : add("false_northing", y0)
                Case Else
                    Throw New NotSupportedException("proj4 projection '" & proj & "' is not supported")
            End Select
            Dim sb As New StringBuilder("PROJCS[""PCS""," & geog & ",PROJECTION[""" & cls & """]")
            For Each kv In pars
                sb.Append(",PARAMETER[""" & kv.Key & """," & N(kv.Value) & "]")
            Next
            sb.Append(",UNIT[""" & unitName & """," & N(toMeter) & "]]")
            Return sb.ToString()
        End Function

        ' ---- WKT -> proj4 ----

        ''' <summary>The proj4 string of a WKT projection ("" when there is none or it can't be read).</summary>
        Public Function WktToProj4(ByVal aWkt As String) As String
            If String.IsNullOrWhiteSpace(aWkt) Then Return ""
            Dim cs As CoordinateSystem
            Try
                cs = Parse(aWkt)
            Catch ex As Exception
                Return ""
            End Try
            Dim geog As GeographicCoordinateSystem
            Dim sb As New StringBuilder
            Dim pcs As ProjectedCoordinateSystem = TryCast(cs, ProjectedCoordinateSystem)
            If pcs Is Nothing Then
                geog = TryCast(cs, GeographicCoordinateSystem)
                If geog Is Nothing Then Return ""
                sb.Append("+proj=longlat")
            Else
                geog = pcs.GeographicCoordinateSystem
                Dim toMeter As Double = pcs.LinearUnit.MetersPerUnit
                Dim par As Func(Of String, Double, Double) =
                    Function(name, d)
                        Dim pp As ProjectionParameter = pcs.Projection.GetParameter(name)
                        Return If(pp Is Nothing, d, pp.Value)
                    End Function
                Dim cls As String = pcs.Projection.ClassName.ToLowerInvariant().Replace(" ", "_")
                If cls.Contains("transverse_mercator") Then
                    sb.Append("+proj=tmerc +lat_0=" & N(par("latitude_of_origin", 0)) & " +lon_0=" & N(par("central_meridian", 0)) &
                              " +k=" & N(par("scale_factor", 1)))
                ElseIf cls.Contains("albers") Then
                    sb.Append("+proj=aea +lat_1=" & N(par("standard_parallel_1", 0)) & " +lat_2=" & N(par("standard_parallel_2", 0)) &
                              " +lat_0=" & N(par("latitude_of_center", par("latitude_of_origin", 0))) &
                              " +lon_0=" & N(par("longitude_of_center", par("central_meridian", 0))))
                ElseIf cls.Contains("lambert_conformal_conic") Then
                    Dim lat1 As Double = par("standard_parallel_1", par("latitude_of_origin", 0))
                    sb.Append("+proj=lcc +lat_1=" & N(lat1) & " +lat_2=" & N(par("standard_parallel_2", lat1)) &
                              " +lat_0=" & N(par("latitude_of_origin", 0)) & " +lon_0=" & N(par("central_meridian", 0)))
                ElseIf cls.Contains("mercator") Then
                    sb.Append("+proj=merc +lon_0=" & N(par("central_meridian", 0)))
                    If pcs.Projection.GetParameter("standard_parallel_1") IsNot Nothing Then
                        sb.Append(" +lat_ts=" & N(par("standard_parallel_1", 0)))
                    Else
                        sb.Append(" +k=" & N(par("scale_factor", 1)))
                    End If
                Else
                    Return ""
                End If
                sb.Append(" +x_0=" & N(par("false_easting", 0) * toMeter) & " +y_0=" & N(par("false_northing", 0) * toMeter))
                If Math.Abs(toMeter - 1) > 0.000000001 Then
                    If Math.Abs(toMeter - 0.304800609601219) < 0.0000000001 Then
                        sb.Append(" +units=us-ft")
                    ElseIf Math.Abs(toMeter - 0.3048) < 0.0000000001 Then
                        sb.Append(" +units=ft")
                    Else
                        sb.Append(" +to_meter=" & N(toMeter))
                    End If
                Else
                    sb.Append(" +units=m")
                End If
            End If
            Dim e As Ellipsoid = geog.HorizontalDatum.Ellipsoid
            sb.Append(" +a=" & N(e.SemiMajorAxis))
            If e.InverseFlattening > 0 AndAlso Not Double.IsInfinity(e.InverseFlattening) Then
                sb.Append(" +rf=" & N(e.InverseFlattening))
            Else
                sb.Append(" +b=" & N(e.SemiMinorAxis))
            End If
            sb.Append(" +no_defs")
            Return sb.ToString()
        End Function
    End Module

End Namespace
