// Stand-in for WinHspfLt.exe, the batch HSPF watershed simulation program, which can't be had. The LSPC plug-in
// (007 clsWDMAir.vb) writes the deck <host folder>\Plugins\LSPC\cache\wdm.uci, runs "WinHspfLt.exe <deck>" (through
// cache\wdm.bat), waits, and rewrites the plot file the run writes into a weather (.air) file.
//
//   WinHspfLt.exe <deck.uci>
//
// This stand-in runs the part of HSPF such a deck uses: time series read from a WDM file (EXT SOURCES) into COPY
// operations, sent on (NETWORK) to PLTGEN operations, which write them to plot files. The WDM file is in the text
// form of the atcWDM stand-in (stubs/atc/atcWDM.vb) and is read through that stand-in (atc.dll, in the install
// folder above this one). What is read from the deck (lines holding *** are comments):
//   GLOBAL        START yyyy[/mm[/dd[ hh[:mm]]]]   END yyyy[/mm[/dd[ hh[:mm]]]]   (parts left out: the start of
//                 the first, the end of the last year, month or day)
//   FILES         <type> <unit> <file>: WDM (the WDM file), MESSU (the run's messages) and units with no type
//                 (plot files); a relative name is taken from the deck's folder
//   OPN SEQUENCE  INDELT hh:mm (the time step) and the COPY and PLTGEN operations run
//   EXT SOURCES   WDM <dsn> <member> <ENGL|METR><ZERO|UNDF> [<mult>] <SAME|AVER|DIV|SUM> COPY <n> INPUT MEAN
//   NETWORK       COPY <n> OUTPUT MEAN 1 [<mult>] PLTGEN <m> INPUT MEAN <curve>
//   PLTGEN        PLOTINFO (columns 11-15 file unit, 16-20 point-valued and 21-25 mean-valued curves, 26-30 label
//                 flag, 31-35 last month of the printout year (12 if blank), 36-40 PIVL: steps per plot line,
//                 1 if blank), GEN-LABELS (title, columns 11-50; y-axis label, 51-70), SCALING (YMIN, YMAX,
//                 IVLIN in columns 11-20, 21-30, 31-40), CURV-DATA (label in columns 11-30, line type 31-35,
//                 integration code 36-40, colour code 41-45, TRAN 46-50), one CURV-DATA table per curve
// A dataset's value for a time step comes from its values whose intervals overlap the step, weighted by the
// overlap: SAME and AVER average them (an hourly step of a daily dataset gets the day's value), DIV and SUM add
// them up (a daily value spreads evenly over the day's steps); times the multiplier. A step with none of the
// dataset's values is a gap: 0 with ZERO, -1.0E30 with UNDF. Several inputs into one member add up.
// The plot file: a header of 11 lines, a line per curve and 7 lines ("Date/time ... Values" is the fifth of
// these), every line starting with "1"; then one line per PIVL steps in fixed columns: "1" in columns 1-6, year
// (7-10), month, day, hour (1-24, the end of the line's time), minute (3 columns each), then the curves' values,
// 14 columns each (E format, 0.12345E+01), point-valued curves first. With PIVL > 1 a curve's TRAN makes one
// value of the steps (AVER, SUM, MAX, MIN or LAST).
// HSPF opens the files of the FILES block first: the plot files are emptied before the rest of the deck is read.
// A deck HSPF would stop on (a bad date, a dataset not in the WDM file, ...) ends the run with the message in the
// MESSU file and on standard error, and exit code 1.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using System.Text.RegularExpressions;
using atcData;
using atcWDM;

namespace HspfStandIn
{
    sealed class DeckException : Exception
    {
        public DeckException(string message) : base(message) { }
    }

    static class Program
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        static int Main(string[] args)
        {
            AppDomain.CurrentDomain.AssemblyResolve += FindInParentFolders;
            if (args.Length == 0)
            {
                Console.Error.WriteLine("usage: WinHspfLt.exe <deck.uci>");
                return 2;
            }
            // The batch file passes the deck unquoted, so a path with spaces arrives as several arguments.
            return Run(Local(string.Join(" ", args)));
        }

        // atc.dll is installed in out/, above out/Plugins/LSPC/ (the folder may be named with backslashes).
        static Assembly FindInParentFolders(object sender, ResolveEventArgs e)
        {
            string file = new AssemblyName(e.Name).Name + ".dll";
            for (var dir = new DirectoryInfo(Path.GetDirectoryName(Local(typeof(Program).Assembly.Location))); dir != null; dir = dir.Parent)
                if (File.Exists(Path.Combine(dir.FullName, file))) return Assembly.LoadFrom(Path.Combine(dir.FullName, file));
            return null;
        }

        // The deck's paths are Windows paths (built with backslashes).
        internal static string Local(string path)
        {
            return Path.DirectorySeparatorChar == '\\' ? path : path.Replace('\\', Path.DirectorySeparatorChar);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        static int Run(string uci)
        {
            var run = new HspfRun();
            try
            {
                run.Read(uci);
                run.Simulate();
                run.Message("Run finished: " + run.Summary);
                return 0;
            }
            catch (Exception ex)
            {
                string msg = ex is DeckException || ex is IOException || ex is UnauthorizedAccessException ? ex.Message : ex.ToString();
                run.Message("Run stopped: " + msg);
                Console.Error.WriteLine("WinHspfLt: " + uci + ": " + msg);
                return 1;
            }
            finally
            {
                run.Close();
            }
        }
    }

    sealed class HspfRun
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        sealed class ExtSource { public int Dsn; public string Member; public bool Zero; public double Mult = 1; public bool Amount; public int Copy; }
        sealed class Curve { public string Label = ""; public int LineType, IntegCode, ColourCode; public string Tran = "AVER"; public int Copy; public double Mult = 1; }
        sealed class Plot
        {
            public int Number, Unit, Npt, Nmn, Labl, Pyr = 12, Pivl = 1;
            public string Title = "", YLabel = "";
            public double YMin, YMax, Ivlin;
            public List<Curve> Curves = new List<Curve>();
        }

        string deckFolder = "";
        string wdmFile;
        StreamWriter messu;
        readonly Dictionary<int, string> unitFiles = new Dictionary<int, string>();
        DateTime start, end;
        int stepMinutes = 60;
        readonly List<int> copies = new List<int>();
        readonly SortedDictionary<int, Plot> plots = new SortedDictionary<int, Plot>();
        readonly List<ExtSource> sources = new List<ExtSource>();
        public string Summary = "";

        public void Message(string text)
        {
            if (messu != null) messu.WriteLine(text);
        }

        public void Close()
        {
            if (messu != null) messu.Dispose();
            messu = null;
        }

        string FilePath(string name)
        {
            name = Program.Local(name.Trim());
            return Path.IsPathRooted(name) ? name : Path.Combine(deckFolder, name);
        }

        static string Field(string line, int from, int to)
        {
            if (line.Length <= from) return "";
            return line.Substring(from, Math.Min(to, line.Length) - from).Trim();
        }

        static int IntField(string line, int from, int to, int blank)
        {
            string s = Field(line, from, to);
            int v;
            if (s == "") return blank;
            if (!int.TryParse(s, NumberStyles.Integer, Inv, out v)) throw new DeckException("not a whole number in columns " + (from + 1) + "-" + to + ": " + line.Trim());
            return v;
        }

        static double RealField(string line, int from, int to)
        {
            string s = Field(line, from, to);
            double v;
            if (s == "") return 0;
            if (!double.TryParse(s, NumberStyles.Float, Inv, out v)) throw new DeckException("not a number in columns " + (from + 1) + "-" + to + ": " + line.Trim());
            return v;
        }

        public void Read(string uci)
        {
            deckFolder = Path.GetDirectoryName(Path.GetFullPath(uci));
            var lines = File.ReadAllLines(uci).Where(l => !l.Contains("***")).Select(l => l.TrimEnd()).ToList();
            string global = null;
            var block = new List<string>();
            Plot plot = null;
            string section = "", sub = "";
            foreach (string line in lines)
            {
                string t = line.Trim();
                if (t == "") continue;
                if (section == "")
                {
                    if (t == "RUN" || t == "END RUN") continue;
                    section = t;
                    continue;
                }
                if (t == "END " + section)
                {
                    section = "";
                    continue;
                }
                switch (section)
                {
                    case "GLOBAL":
                        if (Regex.IsMatch(t, @"^START\s")) global = t;
                        break;
                    case "FILES":
                        Match f = Regex.Match(line, @"^(\S*)\s+(\d+)\s+(\S.*)$");
                        if (!f.Success) throw new DeckException("FILES: cannot read: " + t);
                        string type = f.Groups[1].Value.ToUpperInvariant(), file = FilePath(f.Groups[3].Value);
                        if (type.StartsWith("WDM")) wdmFile = file;
                        else
                        {
                            unitFiles[int.Parse(f.Groups[2].Value, Inv)] = file;
                            // HSPF opens its files first: the messages file and the plot files start empty.
                            if (type == "MESSU") messu = new StreamWriter(file);
                            else File.WriteAllText(file, "");
                        }
                        break;
                    case "OPN SEQUENCE":
                        Match d = Regex.Match(t, @"INDELT\s+(\d+):\s*(\d+)");
                        if (d.Success) stepMinutes = int.Parse(d.Groups[1].Value, Inv) * 60 + int.Parse(d.Groups[2].Value, Inv);
                        Match op = Regex.Match(t, @"^(COPY|PLTGEN)\s+(\d+)$");
                        if (op.Success && op.Groups[1].Value == "COPY") copies.Add(int.Parse(op.Groups[2].Value, Inv));
                        if (op.Success && op.Groups[1].Value == "PLTGEN") plots[int.Parse(op.Groups[2].Value, Inv)] = new Plot { Number = int.Parse(op.Groups[2].Value, Inv) };
                        break;
                    case "COPY":
                        break;
                    case "PLTGEN":
                        if (sub == "")
                        {
                            sub = t.Split(' ')[0];
                            if (sub == "CURV-DATA") plot = null;
                            continue;
                        }
                        if (t == "END " + sub)
                        {
                            sub = "";
                            continue;
                        }
                        Plot p = PlotOf(line);
                        switch (sub)
                        {
                            case "PLOTINFO":
                                p.Unit = IntField(line, 10, 15, 0);
                                p.Npt = IntField(line, 15, 20, 0);
                                p.Nmn = IntField(line, 20, 25, 0);
                                p.Labl = IntField(line, 25, 30, 0);
                                p.Pyr = IntField(line, 30, 35, 12);
                                p.Pivl = IntField(line, 35, 40, 1);
                                break;
                            case "GEN-LABELS":
                                p.Title = Field(line, 10, 50);
                                p.YLabel = Field(line, 50, 70);
                                break;
                            case "SCALING":
                                p.YMin = RealField(line, 10, 20);
                                p.YMax = RealField(line, 20, 30);
                                p.Ivlin = RealField(line, 30, 40);
                                break;
                            case "CURV-DATA":
                                p.Curves.Add(new Curve
                                {
                                    Label = Field(line, 10, 30),
                                    LineType = IntField(line, 30, 35, 0),
                                    IntegCode = IntField(line, 35, 40, 0),
                                    ColourCode = IntField(line, 40, 45, 0),
                                    Tran = Field(line, 45, 50) == "" ? "AVER" : Field(line, 45, 50).ToUpperInvariant(),
                                    Copy = 0
                                });
                                break;
                        }
                        break;
                    case "EXT SOURCES":
                        sources.Add(ReadExtSource(t));
                        break;
                    case "NETWORK":
                        ReadNetwork(t);
                        break;
                    default:
                        throw new DeckException("block " + section + " is not run by this stand-in");
                }
            }
            if (section != "") throw new DeckException("no END " + section);
            if (global == null) throw new DeckException("GLOBAL: no START ... END line");
            Match g = Regex.Match(global, @"^START\s+(.*?)\s+END\s+(.*)$");
            if (!g.Success) throw new DeckException("GLOBAL: cannot read: " + global);
            start = ReadDate(g.Groups[1].Value.Trim(), false);
            end = ReadDate(g.Groups[2].Value.Trim(), true);
            if (end <= start) throw new DeckException("GLOBAL: END is not after START");
            if (stepMinutes <= 0 || (end - start).Ticks % TimeSpan.FromMinutes(stepMinutes).Ticks != 0)
                throw new DeckException("the run span is not a whole number of " + stepMinutes + "-minute steps");
            if (wdmFile == null && sources.Count > 0) throw new DeckException("FILES: no WDM file");
            foreach (Plot p in plots.Values)
            {
                if (!unitFiles.ContainsKey(p.Unit)) throw new DeckException("PLTGEN " + p.Number + ": file unit " + p.Unit + " is not in FILES");
                if (p.Curves.Count != p.Npt + p.Nmn || p.Npt != 0)
                    throw new DeckException("PLTGEN " + p.Number + ": " + p.Curves.Count + " CURV-DATA tables for " + p.Npt + " point-valued and " + p.Nmn + " mean-valued curves (this stand-in draws mean-valued curves)");
                for (int k = 0; k < p.Curves.Count; k++)
                    if (p.Curves[k].Copy == 0) throw new DeckException("PLTGEN " + p.Number + ": curve " + (k + 1) + " has no input in NETWORK");
            }
        }

        Plot PlotOf(string line)
        {
            int n = IntField(line, 0, 5, 0);
            Plot p;
            if (!plots.TryGetValue(n, out p)) throw new DeckException("PLTGEN " + n + " is not in OPN SEQUENCE");
            return p;
        }

        static readonly string[] Trans = { "SAME", "AVER", "DIV", "SUM" };

        ExtSource ReadExtSource(string t)
        {
            string[] w = t.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            var s = new ExtSource();
            int i = 0;
            if (w.Length < 8 || !w[0].StartsWith("WDM")) throw new DeckException("EXT SOURCES: not a WDM source: " + t);
            s.Dsn = int.Parse(w[1], Inv);
            s.Member = w[2];
            i = 3;
            string sys = w[i].ToUpperInvariant();
            if (!Regex.IsMatch(sys, "^(ENGL|METR)(ZERO|UNDF)?$")) throw new DeckException("EXT SOURCES: units and gap code expected: " + t);
            s.Zero = !sys.EndsWith("UNDF");
            i++;
            double mult;
            if (double.TryParse(w[i], NumberStyles.Float, Inv, out mult)) { s.Mult = mult; i++; }
            string tran = w[i].ToUpperInvariant();
            if (!Trans.Contains(tran)) throw new DeckException("EXT SOURCES: transformation " + tran + " is not run by this stand-in");
            s.Amount = tran == "DIV" || tran == "SUM";
            i++;
            if (w.Length < i + 4 || w[i] != "COPY" || w[i + 2] != "INPUT" || w[i + 3] != "MEAN") throw new DeckException("EXT SOURCES: target COPY <n> INPUT MEAN expected: " + t);
            s.Copy = int.Parse(w[i + 1], Inv);
            if (!copies.Contains(s.Copy)) throw new DeckException("EXT SOURCES: COPY " + s.Copy + " is not in OPN SEQUENCE");
            return s;
        }

        void ReadNetwork(string t)
        {
            string[] w = t.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            int i = 0;
            if (w.Length < 9 || w[0] != "COPY" || w[2] != "OUTPUT" || w[3] != "MEAN") throw new DeckException("NETWORK: COPY <n> OUTPUT MEAN expected: " + t);
            int copy = int.Parse(w[1], Inv);
            i = 5;
            double mult = 1;
            if (double.TryParse(w[i], NumberStyles.Float, Inv, out mult)) i++; else mult = 1;
            if (w.Length < i + 5 || w[i] != "PLTGEN" || w[i + 2] != "INPUT" || w[i + 3] != "MEAN") throw new DeckException("NETWORK: target PLTGEN <m> INPUT MEAN <curve> expected: " + t);
            Plot p;
            if (!plots.TryGetValue(int.Parse(w[i + 1], Inv), out p)) throw new DeckException("NETWORK: PLTGEN " + w[i + 1] + " is not in OPN SEQUENCE");
            int curve = int.Parse(w[i + 4], Inv);
            if (curve < 1 || curve > p.Curves.Count) throw new DeckException("NETWORK: PLTGEN " + p.Number + " has no curve " + curve);
            if (!copies.Contains(copy)) throw new DeckException("NETWORK: COPY " + copy + " is not in OPN SEQUENCE");
            p.Curves[curve - 1].Copy = copy;
            p.Curves[curve - 1].Mult = mult;
        }

        // yyyy[/mm[/dd[ hh[:mm]]]]: a start takes the first moment of what is left out, an end the last.
        static DateTime ReadDate(string s, bool isEnd)
        {
            Match m = Regex.Match(s, @"^(\d{4})(?:/(\d{1,2})(?:/(\d{1,2})(?:\s+(\d{1,2})(?::(\d{1,2}))?)?)?)?$");
            if (!m.Success) throw new DeckException("GLOBAL: not a date (yyyy/mm/dd hh:mm): " + s);
            try
            {
                int y = int.Parse(m.Groups[1].Value, Inv);
                if (!m.Groups[2].Success) return isEnd ? new DateTime(y + 1, 1, 1) : new DateTime(y, 1, 1);
                int mo = int.Parse(m.Groups[2].Value, Inv);
                if (!m.Groups[3].Success) return isEnd ? new DateTime(y, mo, 1).AddMonths(1) : new DateTime(y, mo, 1);
                var day = new DateTime(y, mo, int.Parse(m.Groups[3].Value, Inv));
                if (!m.Groups[4].Success) return isEnd ? day.AddDays(1) : day;
                int h = int.Parse(m.Groups[4].Value, Inv), mi = m.Groups[5].Success ? int.Parse(m.Groups[5].Value, Inv) : 0;
                if (h > 24 || mi > 59 || (h == 24 && mi > 0)) throw new ArgumentOutOfRangeException();
                return day.AddHours(h).AddMinutes(mi);
            }
            catch (ArgumentOutOfRangeException)
            {
                throw new DeckException("GLOBAL: not a date: " + s);
            }
        }

        public void Simulate()
        {
            long step = TimeSpan.FromMinutes(stepMinutes).Ticks;
            int n = (int)((end - start).Ticks / step);
            // COPY operations: the sum of their inputs for each step.
            var copyValues = copies.Distinct().ToDictionary(c => c, c => new double[n]);
            if (sources.Count > 0)
            {
                var wdm = new atcDataSourceWDM();
                if (!wdm.Open(wdmFile)) throw new DeckException("WDM file: " + wdm.LastError);
                foreach (ExtSource s in sources)
                {
                    atcTimeseries ts = wdm.DataSet(s.Dsn);
                    if (ts == null) throw new DeckException("EXT SOURCES: the WDM file has no dataset " + s.Dsn + " (" + s.Member + ")");
                    var series = new Series(ts);
                    double[] into = copyValues[s.Copy];
                    int gaps = 0;
                    for (int i = 0; i < n; i++)
                    {
                        long a = start.Ticks + i * step;
                        double v;
                        if (series.Over(a, a + step, s.Amount, out v)) into[i] += s.Mult * v;
                        else { into[i] += s.Zero ? 0.0 : -1.0E30; gaps++; }
                    }
                    Message("EXT SOURCES: WDM " + s.Dsn + " " + s.Member + " into COPY " + s.Copy + ": " + n + " steps, " + gaps + " without data");
                }
            }
            foreach (Plot p in plots.Values) WritePlot(p, copyValues, n, step);
            Summary = start.ToString("yyyy/MM/dd HH:mm", Inv) + " to " + end.ToString("yyyy/MM/dd HH:mm", Inv) + ", " + n + " steps of " + stepMinutes + " minutes";
        }

        void WritePlot(Plot p, Dictionary<int, double[]> copyValues, int n, long step)
        {
            string file = unitFiles[p.Unit];
            using (var sw = new StreamWriter(file))
            {
                sw.WriteLine("1    HSPF FILE FOR DRIVING SEPARATE PLOT PROGRAM");
                sw.WriteLine("1    Time interval:" + I(stepMinutes, 4) + " mins          Last month in printout year:" + I(p.Pyr, 3));
                sw.WriteLine("1    No. of curves plotted:  Point-valued:" + I(p.Npt, 3) + "   Mean-valued:" + I(p.Nmn, 3) + "   Total" + I(p.Npt + p.Nmn, 3));
                sw.WriteLine("1    Label flag:" + I(p.Labl, 3) + "          Pivl:" + I(p.Pivl, 5) + "          Idelt:" + I(stepMinutes, 4));
                sw.WriteLine("1    Plot title: " + p.Title);
                sw.WriteLine("1    Y-axis label: " + p.YLabel);
                sw.WriteLine("1    Scale info:  Ymin:" + E(p.YMin, 12) + "               Threshold:" + E(-1.0E30, 12).Trim());
                sw.WriteLine("1                 Ymax:" + E(p.YMax, 12));
                sw.WriteLine("1                 Time:" + p.Ivlin.ToString("0.000", Inv).PadLeft(9) + "     intervals/inch");
                sw.WriteLine("1    Data for each curve (Point-valued first, then mean-valued):");
                sw.WriteLine("1    Label                   LINTYP     INTEQ    COLCOD      TRAN   TRANCOD");
                foreach (Curve c in p.Curves)
                    sw.WriteLine("1    " + c.Label.PadRight(20) + I(c.LineType, 10) + I(c.IntegCode, 10) + I(c.ColourCode, 10) + c.Tran.PadLeft(10) + I(TranCode(c.Tran), 10));
                sw.WriteLine("1   ");
                sw.WriteLine("1   ");
                sw.WriteLine("1    Time series (pt-valued, then mean-valued):");
                sw.WriteLine("1   ");
                sw.WriteLine("1    Date/time                      Values");
                sw.WriteLine("1   ");
                sw.WriteLine("1   ");
                int lines = 0;
                for (int first = 0; first + p.Pivl <= n; first += p.Pivl)
                {
                    var e = new DateTime(start.Ticks + (first + p.Pivl) * step);
                    DateTime day = e.TimeOfDay == TimeSpan.Zero ? e.AddDays(-1) : e;
                    var line = new StringBuilder("1".PadRight(6));
                    line.Append(I(day.Year, 4)).Append(I(day.Month, 3)).Append(I(day.Day, 3));
                    line.Append(I(e.TimeOfDay == TimeSpan.Zero ? 24 : e.Hour, 3)).Append(I(e.Minute, 3));
                    foreach (Curve c in p.Curves)
                        line.Append(E(c.Mult * Aggregate(copyValues[c.Copy], first, p.Pivl, c.Tran), 14));
                    sw.WriteLine(line.ToString());
                    lines++;
                }
                Message("PLTGEN " + p.Number + ": " + lines + " lines of " + p.Curves.Count + " curves to " + file);
            }
        }

        static int TranCode(string tran)
        {
            switch (tran)
            {
                case "SUM": return 1;
                case "AVER": return 2;
                case "MAX": return 3;
                case "MIN": return 4;
                case "LAST": return 5;
                default: throw new DeckException("CURV-DATA: TRAN " + tran + " is not one of SUM, AVER, MAX, MIN, LAST");
            }
        }

        static double Aggregate(double[] v, int first, int count, string tran)
        {
            var part = new ArraySegment<double>(v, first, count);
            switch (tran)
            {
                case "SUM": return part.Sum();
                case "MAX": return part.Max();
                case "MIN": return part.Min();
                case "LAST": return v[first + count - 1];
                default: return part.Average();
            }
        }

        static string I(int v, int width)
        {
            return v.ToString(Inv).PadLeft(width);
        }

        // FORTRAN E format with 5 digits: 0.12345E+01.
        static string E(double v, int width)
        {
            string s = "0.00000E+00";
            if (v != 0 && !double.IsNaN(v))
            {
                int exp = (int)Math.Floor(Math.Log10(Math.Abs(v))) + 1;
                string mant = (Math.Abs(v) / Math.Pow(10, exp)).ToString("0.00000", Inv);
                if (mant == "1.00000") { mant = "0.10000"; exp++; }
                s = (v < 0 ? "-" : "") + mant + "E" + (exp < 0 ? "-" : "+") + Math.Abs(exp).ToString("00", Inv);
            }
            return s.PadLeft(width);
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

            // The value over [a, b), asked for in time order; False when no value overlaps.
            public bool Over(long a, long b, bool amount, out double value)
            {
                while (cursor < values.Length && ends[cursor] <= a) cursor++;
                double sum = 0, weight = 0;
                for (int i = cursor; i < values.Length && starts[i] < b; i++)
                {
                    long overlap = Math.Min(b, ends[i]) - Math.Max(a, starts[i]);
                    if (overlap <= 0 || double.IsNaN(values[i])) continue;
                    sum += amount ? values[i] * overlap / (ends[i] - starts[i]) : values[i] * overlap;
                    weight += overlap;
                }
                value = amount ? sum : (weight > 0 ? sum / weight : 0);
                return weight > 0;
            }
        }
    }
}
