/*
 * Builds a small set of land-use, impervious, elevation and soil GeoTIFFs and subbasin, soil and
 * sinkhole shapefiles in a fresh temporary folder, then drives a real frmGIS by filling its path
 * boxes and clicking Run. It compares the basins_GIS.csv it writes with text that Expected
 * rebuilds from hand-counted cells. The static constructor must register the GeoTIFF tags before
 * any WriteTiff call can set them. A WinForms timer records and closes any other form that opens
 * during a run, so that a failing run cannot block the test. Dispose removes the folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using BitMiracle.LibTiff.Classic;
using NetTopologySuite.Features;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO.Esri;
using Xunit;

namespace LSPCGIS.Tests
{
    // The GIS tabulation job, run through frmGIS's Run button on data the tests write: two 300 m x 300 m
    // subbasins (101 west, 102 east) over GeoTIFF grids of 10 rows x 20 columns of 30 m cells.
    public class TabulationTests : IDisposable
    {
        /// <summary>
        /// (X0, Y0) is the grid's north-west corner, so the 20 x 10 cells span 600 m east and 300 m
        /// south of it. Each 300 m subbasin therefore covers 10 columns x 10 rows, which is 100
        /// cells.
        /// </summary>
        const double X0 = 500000, Y0 = 4000300, Cell = 30;
        const int Rows = 10, Cols = 20;
        const string Prj = "PROJCS[\"NAD_1983_UTM_Zone_17N\",GEOGCS[\"GCS_North_American_1983\",DATUM[\"D_North_American_1983\",SPHEROID[\"GRS_1980\",6378137.0,298.257222101]],PRIMEM[\"Greenwich\",0.0],UNIT[\"Degree\",0.0174532925199433]],PROJECTION[\"Transverse_Mercator\"],PARAMETER[\"False_Easting\",500000.0],PARAMETER[\"False_Northing\",0.0],PARAMETER[\"Central_Meridian\",-81.0],PARAMETER[\"Scale_Factor\",0.9996],PARAMETER[\"Latitude_Of_Origin\",0.0],UNIT[\"Meter\",1.0]]";
        /// <summary>
        /// 900 m² / 4046.8564224 m² per acre gives about 0.2224 acres.
        /// </summary>
        static readonly double A = Cell * Cell / 4046.8564224;   // acres in one cell

        /// <summary>
        /// Each test gets its own instance and therefore its own folder, so files written by one
        /// test never reach another.
        /// </summary>
        readonly string dir = Path.Combine(Path.GetTempPath(), "lspcgis_" + Guid.NewGuid().ToString("N"));

        static Tiff.TiffExtendProc parentExtender;
        static TabulationTests()
        {
            // SetTagExtender hands back the extender that was already installed. The new one calls
            // that extender after merging its own tags, so both sets of tags stay registered.
            parentExtender = Tiff.SetTagExtender(tif =>
            {
                // Declaring these tags lets WriteTiff's SetField calls store them. The two DOUBLE
                // tags take a variable count that is passed before the array. The NoData tag is a
                // plain ASCII string.
                tif.MergeFieldInfo(new[]
                {
                    new TiffFieldInfo(TiffTag.GEOTIFF_MODELPIXELSCALETAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, false, true, "ModelPixelScale"),
                    new TiffFieldInfo(TiffTag.GEOTIFF_MODELTIEPOINTTAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, false, true, "ModelTiepoint"),
                    new TiffFieldInfo(TiffTag.GDAL_NODATA, -1, -1, TiffType.ASCII, FieldBit.Custom, false, false, "GDALNoData"),
                }, 3);
                parentExtender?.Invoke(tif);
            });
        }

        public TabulationTests()
        {
            Directory.CreateDirectory(dir);
            // Land use: 101 holds 41 above 21 (cell 0,0 unclassified); 102 holds 11, 81 along the last row
            // and 82 down the last column. Impervious: 50 % under the 21s, 10 % under the 82s.
            WriteTiff("landuse.tif", (r, c) => c < 10 ? (r == 0 && c == 0 ? 0 : r < 5 ? 41 : 21) : c == 19 ? 82 : r == 9 ? 81 : 11, 8, SampleFormat.UINT, null);
            // At 50 % over 50 cells, the impervious area is 25 cells in 101. At 10 % over 10
            // cells, it is 1 cell in 102.
            WriteTiff("impervious.tif", (r, c) => c < 10 ? (r >= 5 ? 50 : 0) : c == 19 ? 10 : 0, 8, SampleFormat.UINT, null);
            // Elevation 100 + row + column in metres; the last cell is NoData.
            WriteTiff("elev.tif", (r, c) => r == 9 && c == 19 ? -9999 : 100 + r + c, 32, SampleFormat.IEEEFP, "-9999");
            WriteShapefile("basins.shp", "Subbasin", Tuple.Create<object, double, double>(101, 0, 300), Tuple.Create<object, double, double>(102, 300, 600));
        }

        public void Dispose()
        {
            Directory.Delete(dir, true);
        }

        [Fact]
        public void TabulatesLandUseElevationAndShapefileSoils()
        {
            // AL001 covers all of 101 (90000 m²) and the western 150 m of 102 (45000 m²). AL002
            // covers the remaining 45000 m².
            WriteShapefile("soils.shp", "MUID", Tuple.Create<object, double, double>("AL001", 0, 450), Tuple.Create<object, double, double>("AL002", 450, 600));

            // after a run in the same window that failed on a missing elevation grid
            string csv = Run("soils.shp", "", failFirst: true);

            Assert.Equal(Expected(new Dictionary<string, double>(),
                "101,AL001," + (90000 / 4046.856).ToString("0.00000"),
                "102,AL001," + (45000 / 4046.856).ToString("0.00000"),
                "102,AL002," + (45000 / 4046.856).ToString("0.00000")), csv);
        }

        [Fact]
        public void SinkholesComeOutOfPerviousArea()
        {
            // Soils as a grid this time: 1001 west of column 15, 1002 from there.
            WriteTiff("soils.tif", (r, c) => c < 15 ? 1001 : 1002, 16, SampleFormat.INT, null);
            // Sinkhole one covers 4 cells of 41 in 101; sinkhole two the 2 x 2 cells in 102's corner.
            WriteShapefile("sinks.shp", "ID", Tuple.Create<object, double, double>(1, 30, 90), Tuple.Create<object, double, double>(2, 540, 600),
                s => s == 1 ? new[] { 210.0, 270 } : new[] { 0.0, 60 });

            string csv = Run("soils.tif", "sinks.shp");

            var sinks = new Dictionary<string, double> { { "101,41", 4 }, { "102,11", 1 }, { "102,81", 1 }, { "102,82", 2 } };
            Assert.Equal(Expected(sinks,
                "101,1001," + (100 * A).ToString("0.00000"),
                "102,1001," + (50 * A).ToString("0.00000"),
                "102,1002," + (50 * A).ToString("0.00000")), csv);
        }

        // The whole _GIS.csv: land-use rows for every code in both subbasins (pervious, impervious and
        // sinkhole acres, in cells), then the mean elevations, then the given soil rows.
        static string Expected(Dictionary<string, double> sinkCells, params string[] soilRows)
        {
            // The values are in cells rather than acres: area is every cell of the code, and imp
            // is the impervious share in cell-equivalents. The row order here is the order the CSV
            // must have.
            var cells = new[]
            {
                new { b = "101", lu = "21", area = 50.0, imp = 25.0 }, new { b = "101", lu = "41", area = 49.0, imp = 0.0 },
                new { b = "101", lu = "11", area = 0.0, imp = 0.0 }, new { b = "101", lu = "81", area = 0.0, imp = 0.0 },
                new { b = "101", lu = "82", area = 0.0, imp = 0.0 }, new { b = "102", lu = "21", area = 0.0, imp = 0.0 },
                new { b = "102", lu = "41", area = 0.0, imp = 0.0 }, new { b = "102", lu = "11", area = 81.0, imp = 0.0 },
                new { b = "102", lu = "81", area = 9.0, imp = 0.0 }, new { b = "102", lu = "82", area = 10.0, imp = 1.0 },
            };
            var lines = new List<string> { "@LANDUSE,NLCD", "@NLCD_BASIN,LUCODE,PERVIOUS(AC),IMPERVIOUS(AC),SINKHOLE(AC)" };
            foreach (var x in cells)
            {
                double sink;
                // A missing key leaves sink at 0. For example, 101,41 in the sinkhole test gives
                // (49 - 0 - 4) x A pervious and 4 x A sinkhole acres.
                sinkCells.TryGetValue(x.b + "," + x.lu, out sink);
                lines.Add(x.b + "," + x.lu + "," + ((x.area - x.imp - sink) * A).ToString("0.00000") + ","
                    + (x.imp * A).ToString("0.00000") + "," + (sink * A).ToString("0.00000"));
            }
            lines.Add("@ELEV_BASIN, MEANELEV");
            lines.Add("101," + 109.0.ToString("0.0000"));
            lines.Add("102," + (11772 / 99.0).ToString("0.0000"));   // 100 cells averaging 119, less the NoData one of 128
            lines.Add("@SOILS_BASIN, SOILS, AREA(AC)");
            lines.AddRange(soilRows);
            return string.Join(Environment.NewLine, lines) + Environment.NewLine;
        }

        string Run(string soil, string sink, bool failFirst = false)
        {
            var dialogs = new List<string>();
            // A WinForms timer ticks on the UI thread only while messages are pumped. During the
            // synchronous PerformClick, that happens only inside a modal loop such as an error
            // dialog.
            using (var form = new frmGIS())
            using (var guard = new Timer { Interval = 300 })
            {
                // An error message box would stop the run: note it and close it.
                guard.Tick += (s, e) =>
                {
                    // The list is copied first because closing a form changes
                    // Application.OpenForms while it is being read.
                    foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != form).ToList())
                    {
                        dialogs.Add(f.GetType().Name + " " + f.Text);
                        f.Close();
                    }
                };
                guard.Start();
                // The form is shown first because PerformClick has no effect unless the button is
                // visible and enabled.
                form.Show();
                form.txtBasin.Text = Path.Combine(dir, "basins.shp");
                form.txtLanduse.Text = Path.Combine(dir, "landuse.tif");
                form.txtImpervious.Text = Path.Combine(dir, "impervious.tif");
                form.txtSoil.Text = Path.Combine(dir, soil);
                // An empty sinkhole path means the run has no sinkhole layer.
                form.txtSink.Text = sink == "" ? "" : Path.Combine(dir, sink);
                if (failFirst)
                {
                    form.btnRun.PerformClick();
                    Assert.True(form.isProcGISErr);
                    // Exactly one dialog must have appeared. Clearing the list lets the second
                    // run's Assert.Empty see only its own dialogs.
                    Assert.Single(dialogs);
                    dialogs.Clear();
                }
                form.txtElev.Text = Path.Combine(dir, "elev.tif");
                form.btnRun.PerformClick();

                Assert.Empty(dialogs);
                Assert.False(form.isProcGISErr);
                Assert.StartsWith("Results in ", form.lblStatus.Text);
            }
            // The CSV is named after the basin shapefile and written beside it.
            return File.ReadAllText(Path.Combine(dir, "basins_GIS.csv"));
        }

        /// <summary>
        /// Each grid is written as a single strip holding all rows. The tiepoint puts pixel (0,0)
        /// at (X0, Y0), and the pixel scale makes each cell 30 m. Cells of 8 bits are written as
        /// bytes, 16 bits as shorts and anything else as floats, the last two in the machine's byte
        /// order from BitConverter.
        /// </summary>
        void WriteTiff(string name, Func<int, int, double> value, int bits, SampleFormat format, string nodata)
        {
            using (Tiff t = Tiff.Open(Path.Combine(dir, name), "w"))
            {
                t.SetField(TiffTag.IMAGEWIDTH, Cols);
                t.SetField(TiffTag.IMAGELENGTH, Rows);
                t.SetField(TiffTag.SAMPLESPERPIXEL, 1);
                t.SetField(TiffTag.BITSPERSAMPLE, bits);
                t.SetField(TiffTag.SAMPLEFORMAT, format);
                t.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISBLACK);
                t.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
                t.SetField(TiffTag.ROWSPERSTRIP, Rows);
                t.SetField(TiffTag.GEOTIFF_MODELPIXELSCALETAG, 3, new double[] { Cell, Cell, 0 });
                t.SetField(TiffTag.GEOTIFF_MODELTIEPOINTTAG, 6, new double[] { 0, 0, 0, X0, Y0, 0 });
                if (nodata != null) t.SetField(TiffTag.GDAL_NODATA, nodata);
                for (int r = 0; r < Rows; r++)
                {
                    byte[] line = Enumerable.Range(0, Cols).SelectMany(c =>
                        bits == 8 ? new[] { (byte)value(r, c) } :
                        bits == 16 ? BitConverter.GetBytes((short)value(r, c)) : BitConverter.GetBytes((float)value(r, c))).ToArray();
                    t.WriteScanline(line, r);
                }
            }
            File.WriteAllText(Path.Combine(dir, Path.ChangeExtension(name, ".prj")), Prj);
        }

        // Rectangles from x1 to x2 (metres east of X0), by default over the whole 300 m height.
        void WriteShapefile(string name, string field, Tuple<object, double, double> first, Tuple<object, double, double> second,
            Func<int, double[]> ys = null)
        {
            var gf = new GeometryFactory();
            var features = new[] { first, second }.Select((b, i) =>
            {
                double[] y = ys == null ? new[] { 0.0, 300 } : ys(i + 1);
                // The ring runs up the west side, across the top and down the east side, which is
                // clockwise. It ends on its first point, closing the polygon.
                var ring = new[] { new Coordinate(X0 + b.Item2, Y0 - 300 + y[0]), new Coordinate(X0 + b.Item2, Y0 - 300 + y[1]),
                    new Coordinate(X0 + b.Item3, Y0 - 300 + y[1]), new Coordinate(X0 + b.Item3, Y0 - 300 + y[0]), new Coordinate(X0 + b.Item2, Y0 - 300 + y[0]) };
                return new Feature(gf.CreatePolygon(ring), new AttributesTable { { field, b.Item1 } });
            }).ToList();
            Shapefile.WriteAllFeatures(features, Path.Combine(dir, name), Prj);
        }
    }
}
