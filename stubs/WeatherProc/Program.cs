// Stand-in for LSPCWriteAir.exe, the weather writer of the LSPC suite, which can't be had. The plug-in
// (007 clsImportWdm.vb) writes the control file dsn.wea into the project's weather folder and starts
//
//   <host folder>\WeatherProc\LSPCWriteAir.exe "<weather folder>\dsn.wea"
//
// without waiting for it (the working folder is the host's). This program writes each weather (.air) file that
// dsn.wea lists, from the datasets of the weather database (WDM) file it names. That file is in the text form of
// the atcWDM stand-in (stubs/atc/atcWDM.vb) and is read through that stand-in (atc.dll, found in the install
// folder above this one).
//
// dsn.wea:
//   <WDM file>,<number of weather files>,<start MM/dd/yyyy>,<end MM/dd/yyyy>
//   <weather file>,<DSN of PREC>,<PEVT>,<ATEM>,<WIND>,<SOLR>,<DEWP>,<CLOU>        one line per weather file
//
// A weather file has the layout of the plug-in's own writers (frmImportWea.WriteAirFile, clsImportWdm's
// WriteAirFileRevOLD062317): 23 header lines starting with "1", then one tab-separated row per hour
//   1  year  month  day  hour  0  PREC  PEVT  ATEM  WIND  SOLR  DEWP  CLOU
// Hour h (1..24) is the hour ending at h:00, so midnight is hour 24 of the day before. The rows run over the
// hours that all seven datasets cover, within the period (its start day 00:00 to its end day 24:00). A
// dataset's value for an hour comes from the values whose intervals overlap the hour, weighted by the overlap:
// PREC, PEVT, WIND and SOLR are amounts per time step (a daily value spreads evenly over its 24 hours,
// quarter-hourly values add up), ATEM, DEWP and CLOU are averaged. A missing value (NaN) counts for nothing;
// an hour with none of a dataset's values gets 0. Values are written with the formats of clsImportWdm's WDM
// reader: 0.##### (PREC, PEVT), 0.## (ATEM), 0.### (WIND), 0.## (SOLR, DEWP, CLOU).
// A weather file whose datasets are not in the WDM file, or share no hour in the period, is not written: the
// reason goes to standard error and the exit code is 1 (2 when dsn.wea or the WDM file can't be read).
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using atcData;
using atcWDM;

namespace WeatherProcStandIn
{
    static class Program
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        // The order of the DSNs on a dsn.wea line and of the value columns of a weather file.
        static readonly string[] Names = { "PREC", "PEVT", "ATEM", "WIND", "SOLR", "DEWP", "CLOU" };
        static readonly bool[] IsAmount = { true, true, false, true, true, false, false };
        static readonly string[] Formats = { "0.#####", "0.#####", "0.##", "0.###", "0.##", "0.##", "0.##" };

        static int Main(string[] args)
        {
            AppDomain.CurrentDomain.AssemblyResolve += FindInParentFolders;
            if (args.Length == 0)
            {
                Console.Error.WriteLine("usage: LSPCWriteAir.exe <dsn.wea>");
                return 2;
            }
            return Run(Local(string.Join(" ", args)));
        }

        // atc.dll is installed in out/, above out/WeatherProc/ (the folder may be named with backslashes).
        static Assembly FindInParentFolders(object sender, ResolveEventArgs e)
        {
            string file = new AssemblyName(e.Name).Name + ".dll";
            for (var dir = new DirectoryInfo(Path.GetDirectoryName(Local(typeof(Program).Assembly.Location))); dir != null; dir = dir.Parent)
                if (File.Exists(Path.Combine(dir.FullName, file))) return Assembly.LoadFrom(Path.Combine(dir.FullName, file));
            return null;
        }

        // The paths in dsn.wea are Windows paths (built with backslashes).
        static string Local(string path)
        {
            return Path.DirectorySeparatorChar == '\\' ? path : path.Replace('\\', Path.DirectorySeparatorChar);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static int Run(string weaFile)
        {
            string[] lines;
            string[] head;
            DateTime start, end;
            var wdm = new atcDataSourceWDM();
            try
            {
                lines = File.ReadAllLines(weaFile);
                head = lines[0].Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                start = DateTime.ParseExact(head[2].Trim(), "MM/dd/yyyy", Inv);
                end = DateTime.ParseExact(head[3].Trim(), "MM/dd/yyyy", Inv).AddDays(1);
                if (!wdm.Open(Local(head[0].Trim()))) throw new InvalidDataException(wdm.LastError);
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("LSPCWriteAir: " + weaFile + ": " + ex.Message);
                return 2;
            }
            int count = int.Parse(head[1].Trim(), Inv);
            int failed = 0;
            for (int f = 1; f <= count; f++)
            {
                string airFile = "(line " + (f + 1) + ")";
                try
                {
                    string[] p = lines[f].Split(',');
                    airFile = p[0].Trim();
                    var series = new Series[Names.Length];
                    for (int k = 0; k < Names.Length; k++)
                    {
                        int dsn = int.Parse(p[k + 1].Trim(), Inv);
                        atcTimeseries ts = wdm.DataSet(dsn);
                        if (ts == null) throw new InvalidDataException("the WDM file has no dataset " + dsn + " (" + Names[k] + ")");
                        series[k] = new Series(ts);
                    }
                    DateTime from = new DateTime(Math.Max(start.Ticks, series.Max(s => s.Start)));
                    DateTime to = new DateTime(Math.Min(end.Ticks, series.Min(s => s.End)));
                    if (from.Ticks % TimeSpan.TicksPerHour != 0) from = from.AddTicks(TimeSpan.TicksPerHour - from.Ticks % TimeSpan.TicksPerHour);
                    if (from.AddHours(1) > to)
                        throw new InvalidDataException("its datasets share no hour from " + start.ToString("yyyy-MM-dd", Inv) + " to " + end.AddDays(-1).ToString("yyyy-MM-dd", Inv));
                    int rows = WriteAirFile(airFile, from, to, series);
                    Console.WriteLine("LSPCWriteAir: wrote " + airFile + " (" + rows + " hours from " + from.ToString("yyyy-MM-dd HH:mm", Inv) + ")");
                }
                catch (Exception ex)
                {
                    failed++;
                    Console.Error.WriteLine("LSPCWriteAir: " + airFile + " not written: " + ex.Message);
                }
            }
            return failed == 0 ? 0 : 1;
        }

        static int WriteAirFile(string airFile, DateTime from, DateTime to, Series[] series)
        {
            int rows = 0;
            using (var sw = new StreamWriter(Local(airFile)))
            {
                sw.WriteLine("1    LSPC METEOROLOGICAL DATA FILE FOR DRIVING WATERSHED MODEL");
                sw.WriteLine("1    Time interval:  60 mins          Last month in printout year: 12");
                sw.WriteLine("1    No. of curves plotted:  Point-valued:  0   Mean-valued:  7   Total  7");
                sw.WriteLine("1    Label flag:  0          Pivl:    1          Idelt:  60");
                sw.WriteLine("1    Plot title: " + airFile);
                sw.WriteLine("1    Scale info:  Ymin:  0.00000               Threshold:-0.10000E+31");
                sw.WriteLine("1                 Ymax:   1000.0");
                sw.WriteLine("1                 Time:   20.000     intervals/inch");
                sw.WriteLine("1    Data for each curve (Point-valued first, then mean-valued):");
                sw.WriteLine("1    Label                   LINTYP     INTEQ    COLCOD      TRAN   TRANCOD");
                sw.WriteLine("1    PRECIPI IN/TIMESTEP          0         5         1      AVER         2");
                sw.WriteLine("1    POT ET, IN/TIMESTEP          0         5         1      AVER         2");
                sw.WriteLine("1    AIR TEMP, DEG F              0         5         1      AVER         2");
                sw.WriteLine("1    WIND SPEED,MI/TIMESTEP       0         5         1      AVER         2");
                sw.WriteLine("1    SOLAR RAD,LY/TIMESTEP        0         5         1      AVER         2");
                sw.WriteLine("1    DEW POINT, DEG F             0         5         1      AVER         2");
                sw.WriteLine("1    CLOUD COVER, TENTHS          0         5         1      AVER         2");
                sw.WriteLine("1   ");
                sw.WriteLine("1   ");
                sw.WriteLine("1    Time series (pt-valued, then mean-valued):");
                sw.WriteLine("1   ");
                sw.WriteLine("1    Date/time                      Values");
                sw.WriteLine("1   ");
                for (DateTime h = from; h.AddHours(1) <= to; h = h.AddHours(1))
                {
                    DateTime e = h.AddHours(1);
                    DateTime day = e.Hour == 0 ? e.AddDays(-1) : e;
                    var line = new StringBuilder("1");
                    line.Append('\t').Append(day.Year).Append('\t').Append(day.Month).Append('\t').Append(day.Day);
                    line.Append('\t').Append(e.Hour == 0 ? 24 : e.Hour).Append('\t').Append('0');
                    for (int k = 0; k < series.Length; k++)
                        line.Append('\t').Append(series[k].Over(h.Ticks, e.Ticks, IsAmount[k]).ToString(Formats[k], Inv));
                    sw.WriteLine(line.ToString());
                    rows++;
                }
            }
            return rows;
        }

        // A dataset as intervals [start, end) in ticks with their values.
        sealed class Series
        {
            readonly long[] starts, ends;
            readonly double[] values;
            int cursor;

            public Series(atcTimeseries ts)
            {
                int n = ts.numValues;
                starts = new long[n];
                ends = new long[n];
                values = new double[n];
                for (int i = 1; i <= n; i++)
                {
                    starts[i - 1] = DateTime.FromOADate(ts.Dates.get_Value(i - 1)).Ticks;
                    ends[i - 1] = DateTime.FromOADate(ts.Dates.get_Value(i)).Ticks;
                    values[i - 1] = ts.get_Value(i);
                }
            }

            public long Start { get { return values.Length > 0 ? starts[0] : DateTime.MaxValue.Ticks; } }
            public long End { get { return values.Length > 0 ? ends[values.Length - 1] : DateTime.MinValue.Ticks; } }

            // The value over [a, b): asked for in time order.
            public double Over(long a, long b, bool amount)
            {
                while (cursor < values.Length && ends[cursor] <= a) cursor++;
                double sum = 0, weight = 0;
                for (int i = cursor; i < values.Length && starts[i] < b; i++)
                {
                    long overlap = Math.Min(b, ends[i]) - Math.Max(a, starts[i]);
                    if (overlap <= 0 || double.IsNaN(values[i])) continue;
                    if (amount) sum += values[i] * overlap / (ends[i] - starts[i]);
                    else { sum += values[i] * overlap; weight += overlap; }
                }
                return amount ? sum : (weight > 0 ? sum / weight : 0.0);
            }
        }
    }
}
