// Stand-in for DotSpatial.Topology (DotSpatial 1.x): only IEnvelope, the type of a feature's
// Envelope that 005_LSPCGIS hands to EnvelopeExt.ToExtent. Geometry itself is NetTopologySuite's.
namespace DotSpatial.Topology
{
    public interface IEnvelope
    {
        double MinX { get; }
        double MinY { get; }
        double MaxX { get; }
        double MaxY { get; }
    }

    public class Envelope : IEnvelope
    {
        public Envelope(NetTopologySuite.Geometries.Envelope env)
        {
            MinX = env.MinX; MinY = env.MinY; MaxX = env.MaxX; MaxY = env.MaxY;
        }

        public double MinX { get; private set; }
        public double MinY { get; private set; }
        public double MaxX { get; private set; }
        public double MaxY { get; private set; }
    }
}
