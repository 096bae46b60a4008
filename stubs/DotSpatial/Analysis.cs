// Stand-in for DotSpatial.Analysis (DotSpatial 1.x): ClipRaster.ClipRasterWithPolygon, the one member
// that 005_LSPCGIS calls. The point-in-polygon test is NetTopologySuite's; the clip is written as a
// GeoTIFF through BitMiracle.LibTiff.NET (DotSpatial.Data.Raster).
using System;
using NetTopologySuite.Algorithm.Locate;
using NetTopologySuite.Geometries;
using DotSpatial.Data;

namespace DotSpatial.Analysis
{
    public static class ClipRaster
    {
        /// <summary>
        /// Cuts the input down to the cells under the polygon's bounding box, on the input's own cell
        /// grid (so clips of two grids with the same layout line up cell for cell). A cell keeps its
        /// value when its centre lies in the polygon (or on its edge) and holds data; every other cell
        /// becomes Raster.DefaultNoData, the clip's NoDataValue. The clip is written to outputFileName
        /// and returned, also when the polygon misses the grid (then it is a single NoData cell).
        /// </summary>
        public static IRaster ClipRasterWithPolygon(IFeature polygon, IRaster input, string outputFileName, object cancelProgressHandler = null)
        {
            Raster src = (Raster)input;
            double dx = src.CellWidth, dy = src.CellHeight;
            Envelope env = polygon.Geometry.EnvelopeInternal;
            int c0 = Math.Max(0, (int)Math.Floor((env.MinX - src.X) / dx));
            int c1 = Math.Min(src.NumColumns, (int)Math.Ceiling((env.MaxX - src.X) / dx));
            int r0 = Math.Max(0, (int)Math.Floor((src.Y - env.MaxY) / dy));
            int r1 = Math.Min(src.NumRows, (int)Math.Ceiling((src.Y - env.MinY) / dy));
            if (c1 <= c0 || r1 <= r0) { c0 = 0; r0 = 0; c1 = 1; r1 = 1; }

            Raster clip = new Raster(r1 - r0, c1 - c0, src.X + c0 * dx, src.Y - r0 * dy, dx, dy, Raster.DefaultNoData);
            clip.GeoKeys = src.GeoKeys; clip.GeoDoubles = src.GeoDoubles; clip.GeoAscii = src.GeoAscii;
            var locator = new IndexedPointInAreaLocator(polygon.Geometry);
            for (int r = 0; r < clip.NumRows; r++)
                for (int c = 0; c < clip.NumColumns; c++)
                {
                    double v = src.Data[r0 + r, c0 + c];
                    var centre = new Coordinate(clip.X + (c + 0.5) * dx, clip.Y - (r + 0.5) * dy);
                    bool keep = locator.Locate(centre) != Location.Exterior && v != src.NoDataValue && !double.IsNaN(v);
                    clip.Data[r, c] = keep ? v : Raster.DefaultNoData;
                }
            clip.Save(outputFileName);
            clip.Filename = outputFileName;
            return clip;
        }
    }
}
