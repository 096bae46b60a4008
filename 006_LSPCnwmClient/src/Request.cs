namespace LSPCnwmClient
{
    // The body of a streamflow request, serialised by Json.NET: the member names are the JSON keys.
    public class Request
    {
        public string source { get; set; }
        public DateTimeSpan dateTimeSpan { get; set; }
        public Geometry geometry { get; set; }
        public string temporalResolution { get; set; }
        public string timeLocalized { get; set; }
    }

    public class DateTimeSpan
    {
        public string startDate { get; set; }
        public string endDate { get; set; }
    }

    public class Geometry
    {
        public GeometryMetadata geometryMetadata { get; set; }
        public int comID { get; set; }
    }

    // Sent as an empty object.
    public class GeometryMetadata
    {
    }
}
