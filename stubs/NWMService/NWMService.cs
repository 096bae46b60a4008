// Stand-in for the water-model streamflow web service (POST .../hms/rest/api/hydrology/streamflow/)
// that LSPCnwmClient downloads from.
//
//   mono out/NWMService.exe <port> <flow folder>
//
// Listens on http://127.0.0.1:<port>/hms/rest/api/hydrology/streamflow/ until the process is ended.
// The flow folder holds one file per reach, <comID>.csv, with hourly flows in m3/s, one line each:
//   2000-01-01 00:00,1.25
// (lines whose first field is no date, such as a header, are skipped). A request
//   {"source":"nwm","dateTimeSpan":{"startDate":"1/1/2000","endDate":"12/31/2000"},
//    "geometry":{"geometryMetadata":{},"comID":123},"temporalResolution":"hourly","timeLocalized":"true"}
// is answered with {"data":{"2000-01-01 00":["1.25"], ...}}: the hours from the start of startDate to
// the end of endDate (dates in this machine's culture, as the client writes them), or, for a
// "daily" resolution, the mean of each day's hours keyed "YYYY-MM-DD 00". The stamps are those of the
// flow file; the client shifts hourly stamps to its time zone itself. An unknown reach or a request
// that can't be read gets status 400 with {"error": "..."}.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace NWMService
{
    static class Program
    {
        static readonly string[] StampFormats = { "yyyy-MM-dd HH:mm", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH", "yyyy-MM-dd" };

        static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: NWMService.exe <port> <flow folder>");
                return 1;
            }
            string prefix = "http://127.0.0.1:" + int.Parse(args[0]) + "/hms/rest/api/hydrology/streamflow/";
            string flowFolder = args[1];
            HttpListener listener = new HttpListener();
            listener.Prefixes.Add(prefix);
            listener.Start();
            Console.WriteLine("listening on " + prefix + " flows from " + Path.GetFullPath(flowFolder));
            while (true)
            {
                HttpListenerContext ctx = listener.GetContext();
                int status = 200;
                string answer;
                try
                {
                    string body;
                    using (StreamReader rdr = new StreamReader(ctx.Request.InputStream, Encoding.UTF8))
                        body = rdr.ReadToEnd();
                    Console.WriteLine("request " + ctx.Request.HttpMethod + " " + body);
                    answer = Answer(flowFolder, JObject.Parse(body)).ToString(Formatting.None);
                }
                catch (Exception ex)
                {
                    status = 400;
                    answer = new JObject(new JProperty("error", ex.Message)).ToString(Formatting.None);
                }
                Console.WriteLine("answer " + status + " " + (answer.Length > 200 ? answer.Substring(0, 200) + "..." : answer));
                byte[] bytes = Encoding.UTF8.GetBytes(answer);
                ctx.Response.StatusCode = status;
                ctx.Response.ContentType = "application/json";
                ctx.Response.ContentLength64 = bytes.Length;
                ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
                ctx.Response.OutputStream.Close();
            }
        }

        static JObject Answer(string flowFolder, JObject request)
        {
            int comID = (int)request["geometry"]["comID"];
            DateTime start = DateTime.Parse((string)request["dateTimeSpan"]["startDate"]).Date;
            DateTime end = DateTime.Parse((string)request["dateTimeSpan"]["endDate"]).Date.AddDays(1);
            bool daily = ((string)request["temporalResolution"] ?? "").ToLower().Contains("daily");

            string file = Path.Combine(flowFolder, comID + ".csv");
            if (!File.Exists(file))
                throw new ArgumentException("Unknown comID " + comID + ": no flow data");

            SortedDictionary<DateTime, double> hours = new SortedDictionary<DateTime, double>();
            foreach (string line in File.ReadLines(file))
            {
                string[] f = line.Split(',');
                DateTime t;
                if (f.Length < 2 || !DateTime.TryParseExact(f[0].Trim(), StampFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, out t))
                    continue;
                if (t >= start && t < end)
                    hours[t] = double.Parse(f[1], CultureInfo.InvariantCulture);
            }

            JObject data = new JObject();
            if (daily)
                foreach (var day in hours.GroupBy(h => h.Key.Date))
                    data.Add(day.Key.ToString("yyyy-MM-dd 00", CultureInfo.InvariantCulture),
                             new JArray(day.Average(h => h.Value).ToString(CultureInfo.InvariantCulture)));
            else
                foreach (var h in hours)
                    data.Add(h.Key.ToString("yyyy-MM-dd HH", CultureInfo.InvariantCulture),
                             new JArray(h.Value.ToString(CultureInfo.InvariantCulture)));
            return new JObject(new JProperty("data", data));
        }
    }
}
