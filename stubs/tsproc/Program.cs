// Stand-in for the time-series processor tsproc64.exe, which can't be had.
//
//   tsproc64.exe < tsproc.in     standard input holds two lines: the control file (.dat) and the run record file (.rec)
//
// It runs the blocks of the control file in order, as the plug-in writes them (clsTSPROC, clsTSPROCWQ):
//   SETTINGS            DATE_FORMAT mm/dd/yyyy | dd/mm/yyyy
//   GET_SERIES_SSF      FILE, SITE, NEW_SERIES_NAME: the terms of one site from a site-sample file
//                       (lines "site date time value"; blank lines are skipped)
//   REDUCE_TIME_SPAN    SERIES_NAME, NEW_SERIES_NAME, DATE_1/TIME_1, DATE_2/TIME_2: the terms inside the span, ends included
//   HYDROLOGIC_INDICES  SERIES_NAME, NEW_G_TABLE_NAME: the 163 hydrologic indices of Indices.cs
//   DIGITAL_FILTER      FILTER_TYPE baseflow_separation, SERIES_NAME, NEW_SERIES_NAME, ALPHA, PASSES, CLIP_INPUT, CLIP_ZERO:
//                       the quick-flow (surface runoff) part of the series, by the one-parameter recursive filter
//                       f(i) = ALPHA f(i-1) + (1+ALPHA)/2 (x(i) - x(i-1)), f(first) = 0, clipped to 0 (CLIP_ZERO) and to x(i)
//                       (CLIP_INPUT); pass 1 runs forward on the series, each further pass runs the other way on the base
//                       flow x - f of the pass before; the new series is the series minus the last base flow
//   NEW_TIME_BASE       SERIES_NAME, TB_SERIES_NAME, NEW_SERIES_NAME: the series interpolated linearly in time onto the
//                       terms of the time-base series (terms outside the series' span are left out)
//   SERIES_EQUATION     NEW_SERIES_NAME, EQUATION: series names and numbers joined by + - * / and brackets, worked out
//                       at each term of the first series named where every series named has a term
//   SERIES_COMPARE      SERIES_NAME_SIM, SERIES_NAME_OBS, NEW_C_TABLE_NAME, DATE_1/TIME_1, DATE_2/TIME_2, EXPONENT and
//                       BIAS, RELATIVE_BIAS, STANDARD_ERROR, RELATIVE_STANDARD_ERROR, NASH_SUTCLIFFE,
//                       COEFFICIENT_OF_EFFICIENCY, INDEX_OF_AGREEMENT (yes/no): statistics of the terms at equal times
//   LIST_OUTPUT         FILE, SERIES_NAME, G_TABLE_NAME, C_TABLE_NAME (each may repeat), SERIES_FORMAT long
// Any "END ..." line closes a block. Names are not case-sensitive and are written in lower case.
// The output layouts are in Output.cs; the run is logged to the record file and the console.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace TsprocStandIn
{
    class Block
    {
        public string Type;
        public List<KeyValuePair<string, string>> Items = new List<KeyValuePair<string, string>>();

        public string Get(string key)
        {
            foreach (var kv in Items)
                if (kv.Key == key) return kv.Value;
            return null;
        }

        public IEnumerable<string> All(string key)
        {
            return Items.Where(kv => kv.Key == key).Select(kv => kv.Value);
        }

        public string Need(string key)
        {
            string v = Get(key);
            if (string.IsNullOrEmpty(v)) throw new Exception(Type + " block: " + key + " is missing");
            return v;
        }
    }

    class Series
    {
        public string Name;
        public List<DateTime> T = new List<DateTime>();
        public List<double> V = new List<double>();
    }

    static class Program
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        internal static string DateFormat = "MM/dd/yyyy";
        static readonly Dictionary<string, Series> series = new Dictionary<string, Series>();
        internal static readonly Dictionary<string, Indices> gTables = new Dictionary<string, Indices>();
        internal static readonly Dictionary<string, Comparison> cTables = new Dictionary<string, Comparison>();
        static StreamWriter rec;

        static int Main()
        {
            // tsproc.in: the control file, then the record file.
            string datFile = LocalPath(Console.ReadLine());
            string recFile = LocalPath(Console.ReadLine());
            if (string.IsNullOrEmpty(datFile))
            {
                Console.Error.WriteLine("usage: tsproc64.exe < tsproc.in   (two lines: control file, record file)");
                return 2;
            }
            int rc = 0;
            try
            {
                if (!string.IsNullOrEmpty(recFile)) rec = new StreamWriter(recFile);
                Log("tsproc stand-in: control file " + datFile);
                foreach (Block b in ReadBlocks(datFile))
                    Run(b);
                Log("run complete");
            }
            catch (Exception ex)
            {
                Log("error: " + ex.Message);
                rc = 1;
            }
            if (rec != null) rec.Close();
            return rc;
        }

        // The plug-in writes Windows paths; on Linux the separators are turned round.
        internal static string LocalPath(string p)
        {
            if (p == null) return null;
            p = p.Trim().TrimStart('\uFEFF');
            return Path.DirectorySeparatorChar == '/' ? p.Replace('\\', '/') : p;
        }

        static void Log(string s)
        {
            Console.WriteLine(s);
            if (rec != null) rec.WriteLine(s);
        }

        static List<Block> ReadBlocks(string datFile)
        {
            var blocks = new List<Block>();
            Block cur = null;
            foreach (string raw in File.ReadAllLines(datFile))
            {
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith("#")) continue;
                int sp = line.IndexOfAny(new[] { ' ', '\t' });
                string key = (sp < 0 ? line : line.Substring(0, sp)).ToUpperInvariant();
                string val = sp < 0 ? "" : line.Substring(sp + 1).Trim();
                if (key == "START")
                {
                    cur = new Block { Type = val.ToUpperInvariant() };
                    blocks.Add(cur);
                }
                else if (key == "END")
                    cur = null;
                else if (cur != null)
                    cur.Items.Add(new KeyValuePair<string, string>(key, val));
                else
                    throw new Exception("line outside a block: " + line);
            }
            return blocks;
        }

        static void Run(Block b)
        {
            switch (b.Type)
            {
                case "SETTINGS":
                    string f = (b.Get("DATE_FORMAT") ?? "mm/dd/yyyy").ToLowerInvariant();
                    DateFormat = f.StartsWith("dd") ? "dd/MM/yyyy" : "MM/dd/yyyy";
                    Log("SETTINGS: date format " + f);
                    break;
                case "GET_SERIES_SSF": GetSeriesSsf(b); break;
                case "REDUCE_TIME_SPAN": ReduceTimeSpan(b); break;
                case "HYDROLOGIC_INDICES":
                    {
                        Series s = Find(b.Need("SERIES_NAME"));
                        string name = b.Need("NEW_G_TABLE_NAME").ToLowerInvariant();
                        gTables[name] = new Indices(name, s.Name, s.T, s.V);
                        Log("HYDROLOGIC_INDICES: g_table " + name + " from series " + s.Name + " (" + s.V.Count + " terms)");
                        break;
                    }
                case "DIGITAL_FILTER": DigitalFilter(b); break;
                case "NEW_TIME_BASE": NewTimeBase(b); break;
                case "SERIES_EQUATION": SeriesEquation(b); break;
                case "SERIES_COMPARE": SeriesCompare(b); break;
                case "LIST_OUTPUT": Output.List(b, Find); break;
                // Block types other than the nine above throw here and stop the run, unlike
                // TSPROC, which also handles blocks such as SERIES_STATISTICS, VOLUME_CALCULATION
                // and WRITE_PEST_FILES.
                default: throw new Exception("block type " + b.Type + " is not handled by this stand-in");
            }
        }

        internal static Series Find(string name)
        {
            Series s;
            if (!series.TryGetValue(name.ToLowerInvariant(), out s)) throw new Exception("no series named " + name);
            return s;
        }

        static Series Add(string name)
        {
            var s = new Series { Name = name.ToLowerInvariant() };
            series[s.Name] = s;
            return s;
        }

        internal static DateTime ParseDate(string d, string t)
        {
            string df = DateFormat == "MM/dd/yyyy" ? "M/d/yyyy" : "d/M/yyyy";
            DateTime day = DateTime.ParseExact(d.Trim(), df, Inv);
            if (string.IsNullOrEmpty(t)) return day;
            TimeSpan ts = DateTime.ParseExact(t.Trim(), new[] { "H:mm:ss", "H:mm" }, Inv, DateTimeStyles.None).TimeOfDay;
            return day + ts;
        }

        // DATE_n and TIME_n of a block; a missing date leaves that end open.
        static DateTime SpanEnd(Block b, int n, DateTime open)
        {
            string d = b.Get("DATE_" + n);
            return d == null ? open : ParseDate(d, b.Get("TIME_" + n));
        }

        static void GetSeriesSsf(Block b)
        {
            string file = LocalPath(b.Need("FILE"));
            string site = b.Need("SITE");
            Series s = Add(b.Need("NEW_SERIES_NAME"));
            foreach (string line in File.ReadAllLines(file))
            {
                string[] w = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                if (w.Length == 0) continue;
                if (w.Length < 4) throw new Exception("bad line in " + file + ": " + line);
                if (!string.Equals(w[0], site, StringComparison.OrdinalIgnoreCase)) continue;
                s.T.Add(ParseDate(w[1], w[2]));
                s.V.Add(double.Parse(w[3], NumberStyles.Float, Inv));
            }
            if (s.V.Count == 0) throw new Exception("no terms for site " + site + " in " + file);
            Log("GET_SERIES_SSF: series " + s.Name + " (" + s.V.Count + " terms) from " + file);
        }

        static void ReduceTimeSpan(Block b)
        {
            Series src = Find(b.Need("SERIES_NAME"));
            Series s = Add(b.Need("NEW_SERIES_NAME"));
            DateTime t1 = SpanEnd(b, 1, DateTime.MinValue), t2 = SpanEnd(b, 2, DateTime.MaxValue);
            for (int i = 0; i < src.T.Count; i++)
                if (src.T[i] >= t1 && src.T[i] <= t2) { s.T.Add(src.T[i]); s.V.Add(src.V[i]); }
            Log("REDUCE_TIME_SPAN: series " + s.Name + " (" + s.V.Count + " terms) from " + src.Name);
        }

        static void DigitalFilter(Block b)
        {
            string type = (b.Get("FILTER_TYPE") ?? "").ToLowerInvariant();
            // Only baseflow separation is handled in this stub, unlike TSPROC, whose
            // DIGITAL_FILTER block also offers Butterworth filtering.
            if (type != "baseflow_separation") throw new Exception("DIGITAL_FILTER: filter type " + type + " is not handled by this stand-in");
            Series src = Find(b.Need("SERIES_NAME"));
            double alpha = double.Parse(b.Need("ALPHA"), Inv);
            int passes = int.Parse(b.Get("PASSES") ?? "1", Inv);
            bool clipInput = (b.Get("CLIP_INPUT") ?? "no").ToLowerInvariant() == "yes";
            bool clipZero = (b.Get("CLIP_ZERO") ?? "no").ToLowerInvariant() == "yes";
            int n = src.V.Count;
            double[] x = src.V.ToArray();
            for (int p = 0; p < passes; p++)
            {
                bool forward = p % 2 == 0;
                double[] f = new double[n];
                for (int k = 1; k < n; k++)
                {
                    int i = forward ? k : n - 1 - k, prev = forward ? i - 1 : i + 1;
                    double v = alpha * f[prev] + (1 + alpha) / 2 * (x[i] - x[prev]);
                    if (clipZero && v < 0) v = 0;
                    if (clipInput && v > x[i]) v = x[i];
                    f[i] = v;
                }
                for (int i = 0; i < n; i++) x[i] -= f[i];
            }
            Series s = Add(b.Need("NEW_SERIES_NAME"));
            for (int i = 0; i < n; i++) { s.T.Add(src.T[i]); s.V.Add(src.V[i] - x[i]); }
            Log("DIGITAL_FILTER: series " + s.Name + " (" + n + " terms), quick flow of " + src.Name +
                ", alpha " + alpha.ToString(Inv) + ", " + passes + " pass(es)");
        }

        static void NewTimeBase(Block b)
        {
            Series src = Find(b.Need("SERIES_NAME"));
            Series tb = Find(b.Need("TB_SERIES_NAME"));
            Series s = Add(b.Need("NEW_SERIES_NAME"));
            int j = 0;
            foreach (DateTime t in tb.T)
            {
                while (j < src.T.Count - 1 && src.T[j + 1] <= t) j++;
                if (src.T.Count == 0 || t < src.T[0] || t > src.T[src.T.Count - 1]) continue;
                double v;
                if (src.T[j] == t || j == src.T.Count - 1) v = src.V[j];
                else
                {
                    double w = (t - src.T[j]).TotalSeconds / (src.T[j + 1] - src.T[j]).TotalSeconds;
                    v = src.V[j] + w * (src.V[j + 1] - src.V[j]);
                }
                s.T.Add(t); s.V.Add(v);
            }
            Log("NEW_TIME_BASE: series " + s.Name + " (" + s.V.Count + " terms), " + src.Name + " on the times of " + tb.Name);
        }

        static void SeriesEquation(Block b)
        {
            string eq = b.Need("EQUATION");
            List<string> tokens = Tokenize(eq);
            var names = tokens.Where(t => char.IsLetter(t[0]) || t[0] == '_').Select(t => t.ToLowerInvariant()).Distinct().ToList();
            if (names.Count == 0) throw new Exception("SERIES_EQUATION: no series in " + eq);
            var lookup = names.ToDictionary(nm => nm, nm =>
            {
                Series sr = Find(nm);
                var d = new Dictionary<DateTime, double>();
                for (int i = 0; i < sr.T.Count; i++) d[sr.T[i]] = sr.V[i];
                return d;
            });
            Series first = Find(names[0]);
            Series s = Add(b.Need("NEW_SERIES_NAME"));
            foreach (DateTime t in first.T)
            {
                if (!names.All(nm => lookup[nm].ContainsKey(t))) continue;
                int pos = 0;
                double v = Sum(tokens, ref pos, nm => lookup[nm.ToLowerInvariant()][t]);
                if (pos != tokens.Count) throw new Exception("SERIES_EQUATION: cannot read " + eq);
                s.T.Add(t); s.V.Add(v);
            }
            Log("SERIES_EQUATION: series " + s.Name + " (" + s.V.Count + " terms) = " + eq);
        }

        static List<string> Tokenize(string eq)
        {
            var list = new List<string>();
            int i = 0;
            while (i < eq.Length)
            {
                char c = eq[i];
                if (char.IsWhiteSpace(c)) { i++; continue; }
                int j = i + 1;
                if (char.IsLetter(c) || c == '_')
                    while (j < eq.Length && (char.IsLetterOrDigit(eq[j]) || eq[j] == '_')) j++;
                else if (char.IsDigit(c) || c == '.')
                    while (j < eq.Length && (char.IsDigit(eq[j]) || eq[j] == '.')) j++;
                else if ("+-*/()".IndexOf(c) < 0) throw new Exception("SERIES_EQUATION: unexpected '" + c + "' in " + eq);
                list.Add(eq.Substring(i, j - i));
                i = j;
            }
            return list;
        }

        static double Sum(List<string> tk, ref int pos, Func<string, double> val)
        {
            double v = Product(tk, ref pos, val);
            while (pos < tk.Count && (tk[pos] == "+" || tk[pos] == "-"))
            {
                bool plus = tk[pos++] == "+";
                double r = Product(tk, ref pos, val);
                v = plus ? v + r : v - r;
            }
            return v;
        }

        static double Product(List<string> tk, ref int pos, Func<string, double> val)
        {
            double v = Factor(tk, ref pos, val);
            while (pos < tk.Count && (tk[pos] == "*" || tk[pos] == "/"))
            {
                bool times = tk[pos++] == "*";
                double r = Factor(tk, ref pos, val);
                v = times ? v * r : v / r;
            }
            return v;
        }

        static double Factor(List<string> tk, ref int pos, Func<string, double> val)
        {
            if (pos >= tk.Count) throw new Exception("SERIES_EQUATION: the equation ends too early");
            string t = tk[pos++];
            if (t == "-") return -Factor(tk, ref pos, val);
            if (t == "(")
            {
                double v = Sum(tk, ref pos, val);
                if (pos >= tk.Count || tk[pos++] != ")") throw new Exception("SERIES_EQUATION: missing )");
                return v;
            }
            if (char.IsDigit(t[0]) || t[0] == '.') return double.Parse(t, Inv);
            if (char.IsLetter(t[0]) || t[0] == '_') return val(t);
            throw new Exception("SERIES_EQUATION: unexpected " + t);
        }

        static void SeriesCompare(Block b)
        {
            Series sim = Find(b.Need("SERIES_NAME_SIM"));
            Series obs = Find(b.Need("SERIES_NAME_OBS"));
            string name = b.Need("NEW_C_TABLE_NAME").ToLowerInvariant();
            DateTime t1 = SpanEnd(b, 1, DateTime.MinValue), t2 = SpanEnd(b, 2, DateTime.MaxValue);
            var obsAt = new Dictionary<DateTime, double>();
            for (int i = 0; i < obs.T.Count; i++) obsAt[obs.T[i]] = obs.V[i];
            var s = new List<double>();
            var o = new List<double>();
            for (int i = 0; i < sim.T.Count; i++)
            {
                double ov;
                if (sim.T[i] >= t1 && sim.T[i] <= t2 && obsAt.TryGetValue(sim.T[i], out ov)) { s.Add(sim.V[i]); o.Add(ov); }
            }
            double exponent = double.Parse(b.Get("EXPONENT") ?? "1", Inv);
            var wanted = new HashSet<string>(b.Items.Where(kv => kv.Value.Trim().ToLowerInvariant() == "yes").Select(kv => kv.Key));
            var c = new Comparison(name, sim.Name, obs.Name, t1, t2, exponent, s, o, wanted);
            cTables[name] = c;
            Log("SERIES_COMPARE: c_table " + name + ", " + sim.Name + " against " + obs.Name + " (" + s.Count + " terms)");
        }
    }
}
