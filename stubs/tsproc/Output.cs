// Part of the stand-in for tsproc64.exe: LIST_OUTPUT, the text layouts the plug-in reads back.
//
// series (SERIES_FORMAT long):  TIME_SERIES "<name>" ---->
//                                 <column header>
//                                 <name>  <date>  <hh:mm:ss>  <value>       one line per term
// g_table:                      G_TABLE "<name>" ---->
//                                 <column header naming the series>
//                                 <code>  <description>  :  <value>         the 163 indices of Indices.cs
// c_table:                      C_TABLE "<name>" ---->
//                                 Simulation series name  : "<sim>"
//                                 Observation series name, beginning and end of the comparison, exponent
//                                 Number of terms compared : <n>
//                                 <statistic>  : <value>                     one line per statistic asked for
// Items are separated by one blank line; the file ends on the last item's last line.
// Values are written with up to 8 significant digits; a value that can't be worked out is written NaN.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;

namespace TsprocStandIn
{
    static class Output
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        internal static string Fmt(double v)
        {
            return double.IsNaN(v) || double.IsInfinity(v) ? "NaN" : v.ToString("G8", Inv);
        }

        static string When(DateTime t)
        {
            if (t == DateTime.MinValue) return "start of series";
            if (t == DateTime.MaxValue) return "end of series";
            return t.ToString(Program.DateFormat, Inv) + " " + t.ToString("HH:mm:ss", Inv);
        }

        public static void List(Block b, Func<string, Series> find)
        {
            string file = Program.LocalPath(b.Need("FILE"));
            var items = new List<string>();
            foreach (var kv in b.Items)
            {
                string name = kv.Value.ToLowerInvariant();
                if (kv.Key == "SERIES_NAME") items.Add(SeriesText(find(name)));
                else if (kv.Key == "G_TABLE_NAME")
                {
                    Indices g;
                    if (!Program.gTables.TryGetValue(name, out g)) throw new Exception("no g_table named " + kv.Value);
                    items.Add(GTableText(g));
                }
                else if (kv.Key == "C_TABLE_NAME")
                {
                    Comparison c;
                    if (!Program.cTables.TryGetValue(name, out c)) throw new Exception("no c_table named " + kv.Value);
                    items.Add(CTableText(c));
                }
            }
            File.WriteAllText(file, string.Join(Environment.NewLine + Environment.NewLine, items) + Environment.NewLine);
            Console.WriteLine("LIST_OUTPUT: " + items.Count + " item(s) to " + file);
        }

        static string SeriesText(Series s)
        {
            var w = new StringWriter(Inv);
            w.WriteLine(" TIME_SERIES \"" + s.Name + "\" ---->");
            w.Write("   {0,-20} {1,-12} {2,-10} {3}", "Series", "Date", "Time", "Value");
            for (int i = 0; i < s.V.Count; i++)
            {
                w.WriteLine();
                w.Write("   {0,-20} {1,-12} {2,-10} {3}", s.Name, s.T[i].ToString(Program.DateFormat, Inv),
                        s.T[i].ToString("HH:mm:ss", Inv), Fmt(s.V[i]));
            }
            return w.ToString();
        }

        static string GTableText(Indices g)
        {
            var w = new StringWriter(Inv);
            w.WriteLine(" G_TABLE \"" + g.Name + "\" ---->");
            w.Write("   {0,-6} {1,-70}   {2}", "Index", "Description (series \"" + g.SeriesName + "\", " + g.Terms + " terms)", "Value");
            foreach (var r in g.Rows)
            {
                w.WriteLine();
                w.Write("   {0,-6} {1,-70} : {2}", r.Code, r.Description, Fmt(r.Value));
            }
            return w.ToString();
        }

        static string CTableText(Comparison c)
        {
            var w = new StringWriter(Inv);
            const string f = "   {0,-40} : {1}";
            w.WriteLine(" C_TABLE \"" + c.Name + "\" ---->");
            w.WriteLine(f, "Simulation series name", "\"" + c.Sim + "\"");
            w.WriteLine(f, "Observation series name", "\"" + c.Obs + "\"");
            w.WriteLine(f, "Beginning of comparison", When(c.From));
            w.WriteLine(f, "End of comparison", When(c.To));
            w.WriteLine(f, "Exponent", Fmt(c.Exponent));
            w.Write(f, "Number of terms compared", c.Count);
            foreach (var kv in c.Stats)
            {
                w.WriteLine();
                w.Write(f, kv.Key, Fmt(kv.Value));
            }
            return w.ToString();
        }
    }
}
