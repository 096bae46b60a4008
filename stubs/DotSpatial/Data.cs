// Stand-in for DotSpatial.Data (DotSpatial 1.x): the members that 005_LSPCGIS (clsProcLanduse.cs)
// calls. Polygon shapefiles and their .dbf attributes are read through NetTopologySuite.IO.Esri.Shapefile,
// geometry is NetTopologySuite's, and rasters are single-band GeoTIFFs read and written through
// BitMiracle.LibTiff.NET.
//
// Raster bounds: StartRow = StartColumn = 0, and EndRow and EndColumn are the indices of the last
// row and column, as in DotSpatial: EndRow = NumRows - 1, EndColumn = NumColumns - 1.
//
// NoData: NoDataValue is the GeoTIFF's GDAL_NODATA tag, or Raster.DefaultNoData (float.MinValue)
// when the file has none. Clipped rasters (DotSpatial.Analysis.ClipRaster) always use DefaultNoData.
// Cell (row, col) has its centre at (X + (col + 0.5) * CellWidth, Y - (row + 0.5) * CellHeight),
// where X, Y is the top-left corner taken from the ModelTiepoint and ModelPixelScale tags.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using BitMiracle.LibTiff.Classic;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO.Esri;
using NetTopologySuite.IO.Esri.Dbf.Fields;
using DotSpatial.Topology;

namespace DotSpatial.Data
{
    public class Extent
    {
        public Extent(double xMin, double yMin, double xMax, double yMax)
        {
            MinX = xMin; MinY = yMin; MaxX = xMax; MaxY = yMax;
        }

        public double MinX { get; private set; }
        public double MinY { get; private set; }
        public double MaxX { get; private set; }
        public double MaxY { get; private set; }
    }

    public static class EnvelopeExt
    {
        public static Extent ToExtent(this IEnvelope env)
        {
            return new Extent(env.MinX, env.MinY, env.MaxX, env.MaxY);
        }
    }

    public interface IFeature
    {
        int RecordNumber { get; }
        int Fid { get; }
        DataRow DataRow { get; }
        IEnvelope Envelope { get; }
        Geometry Geometry { get; }
    }

    public class Feature : IFeature
    {
        public Feature() { }

        internal Feature(Geometry geometry, DataRow row, int recordNumber)
        {
            Geometry = geometry; DataRow = row; RecordNumber = recordNumber;
        }

        /// <summary>1-based position of the record in the shapefile.</summary>
        public int RecordNumber { get; private set; }
        /// <summary>0-based feature index.</summary>
        public int Fid { get { return RecordNumber - 1; } }
        public DataRow DataRow { get; private set; }
        public IEnvelope Envelope { get { return new Topology.Envelope(Geometry.EnvelopeInternal); } }
        public Geometry Geometry { get; private set; }
    }

    public static class FeatureExt
    {
        public static bool Intersects(this IFeature self, IFeature other)
        {
            return self.Geometry.Intersects(other.Geometry);
        }

        public static bool Contains(this IFeature self, IFeature other)
        {
            return self.Geometry.Contains(other.Geometry);
        }

        /// <summary>The common part as a new feature, or null when the two do not overlap.</summary>
        public static IFeature Intersection(this IFeature self, IFeature other)
        {
            Geometry g = self.Geometry.Intersection(other.Geometry);
            return g == null || g.IsEmpty ? null : new Feature(g, null, 0);
        }

        public static double Area(this IFeature self)
        {
            return self.Geometry.Area;
        }
    }

    public interface IFeatureSet
    {
        IList<IFeature> Features { get; }
        DataTable DataTable { get; }
        List<IFeature> Select(Extent region);
        void Close();
    }

    public class FeatureSet : IFeatureSet
    {
        public FeatureSet()
        {
            Features = new List<IFeature>();
            DataTable = new DataTable();
        }

        public IList<IFeature> Features { get; private set; }
        public DataTable DataTable { get; private set; }

        /// <summary>Reads a shapefile: one feature per record, in record order, with its .dbf row.</summary>
        public static IFeatureSet Open(string fileName)
        {
            FeatureSet fs = new FeatureSet();
            using (var reader = Shapefile.OpenRead(fileName))
            {
                foreach (DbfField field in reader.Fields)
                    fs.DataTable.Columns.Add(field.Name, typeof(object));
                int record = 0;
                while (reader.Read(out bool deleted))
                {
                    if (deleted) continue;
                    DataRow row = fs.DataTable.NewRow();
                    foreach (DbfField field in reader.Fields)
                        row[field.Name] = field.Value ?? DBNull.Value;
                    fs.DataTable.Rows.Add(row);
                    fs.Features.Add(new Feature(reader.Geometry, row, ++record));
                }
            }
            return fs;
        }

        public static IFeatureSet OpenFile(string fileName)
        {
            return Open(fileName);
        }

        /// <summary>The features whose bounding box meets the region.</summary>
        public List<IFeature> Select(Extent region)
        {
            var box = new NetTopologySuite.Geometries.Envelope(region.MinX, region.MaxX, region.MinY, region.MaxY);
            List<IFeature> found = new List<IFeature>();
            foreach (IFeature f in Features)
                if (box.Intersects(f.Geometry.EnvelopeInternal)) found.Add(f);
            return found;
        }

        /// <summary>Nothing to release: Open reads the whole file and closes it.</summary>
        public void Close() { }
    }

    public interface IValueGrid
    {
        double this[int row, int column] { get; }
    }

    public interface IRaster : IDisposable
    {
        int StartRow { get; }
        int EndRow { get; }
        int StartColumn { get; }
        int EndColumn { get; }
        int NumRows { get; }
        int NumColumns { get; }
        double CellWidth { get; }
        double CellHeight { get; }
        double NoDataValue { get; }
        IValueGrid Value { get; }
        double Mean { get; }
        string Filename { get; }
        void Close();
    }

    public class Raster : IRaster, IValueGrid
    {
        /// <summary>NoData of a GeoTIFF without a GDAL_NODATA tag and of every clipped raster.</summary>
        public const double DefaultNoData = float.MinValue;

        internal double[,] Data;
        internal double X, Y;                       // top-left corner
        internal FieldValue[] GeoKeys, GeoDoubles, GeoAscii;

        internal Raster(int rows, int columns, double x, double y, double cellWidth, double cellHeight, double noData)
        {
            Data = new double[rows, columns];
            X = x; Y = y; CellWidth = cellWidth; CellHeight = cellHeight; NoDataValue = noData;
        }

        public int StartRow { get { return 0; } }
        public int EndRow { get { return NumRows - 1; } }
        public int StartColumn { get { return 0; } }
        public int EndColumn { get { return NumColumns - 1; } }
        public int NumRows { get { return Data.GetLength(0); } }
        public int NumColumns { get { return Data.GetLength(1); } }
        public double CellWidth { get; private set; }
        public double CellHeight { get; private set; }
        public double NoDataValue { get; private set; }
        public string Filename { get; internal set; }
        public IValueGrid Value { get { return this; } }
        public double this[int row, int column] { get { return Data[row, column]; } }

        /// <summary>Mean of the cells that hold data.</summary>
        public double Mean
        {
            get
            {
                double sum = 0; int n = 0;
                foreach (double v in Data)
                    if (v != NoDataValue && !double.IsNaN(v)) { sum += v; n++; }
                return sum / n;
            }
        }

        public void Close() { }
        public void Dispose() { }

        static readonly Tiff.TiffExtendProc parentExtender = Tiff.SetTagExtender(GeoTiffTags);

        // LibTiff knows the GeoTIFF and GDAL tag numbers but not their layout; register it.
        static void GeoTiffTags(Tiff tif)
        {
            tif.MergeFieldInfo(new[]
            {
                new TiffFieldInfo(TiffTag.GEOTIFF_MODELPIXELSCALETAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, false, true, "ModelPixelScale"),
                new TiffFieldInfo(TiffTag.GEOTIFF_MODELTIEPOINTTAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, false, true, "ModelTiepoint"),
                new TiffFieldInfo(TiffTag.GEOTIFF_GEOKEYDIRECTORYTAG, -1, -1, TiffType.SHORT, FieldBit.Custom, false, true, "GeoKeyDirectory"),
                new TiffFieldInfo(TiffTag.GEOTIFF_GEODOUBLEPARAMSTAG, -1, -1, TiffType.DOUBLE, FieldBit.Custom, false, true, "GeoDoubleParams"),
                new TiffFieldInfo(TiffTag.GEOTIFF_GEOASCIIPARAMSTAG, -1, -1, TiffType.ASCII, FieldBit.Custom, false, false, "GeoASCIIParams"),
                new TiffFieldInfo(TiffTag.GDAL_NODATA, -1, -1, TiffType.ASCII, FieldBit.Custom, false, false, "GDALNoData"),
            }, 6);
            if (parentExtender != null) parentExtender(tif);
        }

        /// <summary>Reads the first band of a GeoTIFF (stripped or tiled, 8 to 64 bit, integer or float) into memory.</summary>
        public static IRaster Open(string fileName)
        {
            using (Tiff tif = Tiff.Open(fileName, "r"))
            {
                if (tif == null) throw new IOException("Cannot open the GeoTIFF " + fileName);
                int cols = tif.GetField(TiffTag.IMAGEWIDTH)[0].ToInt();
                int rows = tif.GetField(TiffTag.IMAGELENGTH)[0].ToInt();
                int bits = tif.GetFieldDefaulted(TiffTag.BITSPERSAMPLE)[0].ToInt();
                int spp = tif.GetFieldDefaulted(TiffTag.SAMPLESPERPIXEL)[0].ToInt();
                SampleFormat format = (SampleFormat)tif.GetFieldDefaulted(TiffTag.SAMPLEFORMAT)[0].ToInt();
                double[] scale = tif.GetField(TiffTag.GEOTIFF_MODELPIXELSCALETAG)[1].ToDoubleArray();
                double[] tie = tif.GetField(TiffTag.GEOTIFF_MODELTIEPOINTTAG)[1].ToDoubleArray();
                FieldValue[] nodata = tif.GetField(TiffTag.GDAL_NODATA);
                double nd = DefaultNoData;
                if (nodata != null && !double.TryParse(nodata[0].ToString().Trim('\0', ' '), NumberStyles.Float, CultureInfo.InvariantCulture, out nd))
                    nd = double.NaN;

                Raster r = new Raster(rows, cols, tie[3] - tie[0] * scale[0], tie[4] + tie[1] * scale[1], scale[0], scale[1], nd);
                r.Filename = fileName;
                r.GeoKeys = tif.GetField(TiffTag.GEOTIFF_GEOKEYDIRECTORYTAG);
                r.GeoDoubles = tif.GetField(TiffTag.GEOTIFF_GEODOUBLEPARAMSTAG);
                r.GeoAscii = tif.GetField(TiffTag.GEOTIFF_GEOASCIIPARAMSTAG);

                int step = spp * bits / 8;
                if (tif.IsTiled())
                {
                    int tw = tif.GetField(TiffTag.TILEWIDTH)[0].ToInt();
                    int th = tif.GetField(TiffTag.TILELENGTH)[0].ToInt();
                    byte[] buf = new byte[tif.TileSize()];
                    for (int ty = 0; ty < rows; ty += th)
                        for (int tx = 0; tx < cols; tx += tw)
                        {
                            tif.ReadTile(buf, 0, tx, ty, 0, 0);
                            for (int i = 0; i < th && ty + i < rows; i++)
                                for (int j = 0; j < tw && tx + j < cols; j++)
                                    r.Data[ty + i, tx + j] = Sample(buf, (i * tw + j) * step, bits, format);
                        }
                }
                else
                {
                    byte[] buf = new byte[tif.ScanlineSize()];
                    for (int i = 0; i < rows; i++)
                    {
                        tif.ReadScanline(buf, i);
                        for (int j = 0; j < cols; j++)
                            r.Data[i, j] = Sample(buf, j * step, bits, format);
                    }
                }
                return r;
            }
        }

        static double Sample(byte[] b, int at, int bits, SampleFormat format)
        {
            switch (bits)
            {
                case 8: return format == SampleFormat.INT ? (sbyte)b[at] : (double)b[at];
                case 16: return format == SampleFormat.INT ? BitConverter.ToInt16(b, at) : (double)BitConverter.ToUInt16(b, at);
                case 32:
                    if (format == SampleFormat.IEEEFP) return BitConverter.ToSingle(b, at);
                    return format == SampleFormat.INT ? BitConverter.ToInt32(b, at) : (double)BitConverter.ToUInt32(b, at);
                default: return BitConverter.ToDouble(b, at);
            }
        }

        /// <summary>Writes the raster as a 64-bit float GeoTIFF with its georeferencing and NoData.</summary>
        internal void Save(string fileName)
        {
            using (Tiff tif = Tiff.Open(fileName, "w"))
            {
                if (tif == null) throw new IOException("Cannot write the GeoTIFF " + fileName);
                tif.SetField(TiffTag.IMAGEWIDTH, NumColumns);
                tif.SetField(TiffTag.IMAGELENGTH, NumRows);
                tif.SetField(TiffTag.SAMPLESPERPIXEL, 1);
                tif.SetField(TiffTag.BITSPERSAMPLE, 64);
                tif.SetField(TiffTag.SAMPLEFORMAT, SampleFormat.IEEEFP);
                tif.SetField(TiffTag.PHOTOMETRIC, Photometric.MINISBLACK);
                tif.SetField(TiffTag.PLANARCONFIG, PlanarConfig.CONTIG);
                tif.SetField(TiffTag.ROWSPERSTRIP, NumRows);
                tif.SetField(TiffTag.GEOTIFF_MODELPIXELSCALETAG, 3, new double[] { CellWidth, CellHeight, 0 });
                tif.SetField(TiffTag.GEOTIFF_MODELTIEPOINTTAG, 6, new double[] { 0, 0, 0, X, Y, 0 });
                if (GeoKeys != null) tif.SetField(TiffTag.GEOTIFF_GEOKEYDIRECTORYTAG, GeoKeys[0].ToInt(), GeoKeys[1].ToShortArray());
                if (GeoDoubles != null) tif.SetField(TiffTag.GEOTIFF_GEODOUBLEPARAMSTAG, GeoDoubles[0].ToInt(), GeoDoubles[1].ToDoubleArray());
                if (GeoAscii != null) tif.SetField(TiffTag.GEOTIFF_GEOASCIIPARAMSTAG, GeoAscii[0].ToString().TrimEnd('\0'));
                tif.SetField(TiffTag.GDAL_NODATA, NoDataValue.ToString("R", CultureInfo.InvariantCulture));
                byte[] buf = new byte[NumColumns * 8];
                for (int i = 0; i < NumRows; i++)
                {
                    Buffer.BlockCopy(Data, i * buf.Length, buf, 0, buf.Length);
                    tif.WriteScanline(buf, i);
                }
            }
        }
    }
}
