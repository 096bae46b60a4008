// Stand-in for the watershed model engine LSPCModel50.exe: the output files it writes into the input's
// output folder, laid out the way the plug-in's readers take them (007 clsLSPCOutput, clsLanduseOut,
// clsStreamOut):
//  <subbasin>.out   14 header lines; one descriptor line per value column (the k-th describes tab field k+5);
//                   "TT Date/time     Values" and a column line; then one tab-separated row per day
//                   "id year month day hour minute" and 28 values, water temperature last.
//  Landuse.out/.csv (land-use output 1 average annual, 2 yearly, 3 monthly): the .out lists the fields under
//                   "TT Label"; the .csv has a header and, per subbasin, land use and period, one line per field:
//                   "subbasin,landuse,field,value" (average annual) or "subbasin,landuse,field,date,value".
//                   Fields: area (acres), then volumes (ac-in): rain, surface runoff, interflow, groundwater, total
//                   outflow, actual ET; with water quality on (pqalfg 1): surface runoff, interflow, groundwater,
//                   total outflow, actual ET, sediment (tons) and the BOD5, TN and TP loads (lb) - by flow path and
//                   total for average annual output, total only for yearly and monthly output.
//  Stream.out/.csv  (stream output 1-3): per reach and period a block of lines "reach,line,field,value" or
//                   "reach,line,field,date,value": volumes (ft3), sediment (tons), BOD/TN/TP (lb) and reach
//                   statistics; the .out lists all but the last 24 under "TT Label" and those 24 after it.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace LSPCModel
{
    class OutputFiles
    {
        readonly ModelInput inp;
        readonly Simulation sim;
        readonly List<string> written = new List<string>();

        public OutputFiles(ModelInput input, Simulation simulation) { inp = input; sim = simulation; }

        static string F(double v) { return v.ToString("0.######", CultureInfo.InvariantCulture); }

        public List<string> WriteAll()
        {
            Directory.CreateDirectory(inp.OutDir);
            foreach (BasinResult b in sim.Basins) WriteBasinOut(b);
            if (inp.LanduseOut >= 1 && inp.LanduseOut <= 3) WriteLanduse();
            if (inp.StreamOut >= 1 && inp.StreamOut <= 3) WriteStream();
            return written;
        }

        StreamWriter Create(string name)
        {
            string path = Path.Combine(inp.OutDir, name);
            written.Add(path);
            return new StreamWriter(path);
        }

        List<string> Header(string what)
        {
            return new List<string>
            {
                "Watershed model output: " + what,
                "Input file: " + inp.InputFile,
                "Run period: " + inp.BeginDate.ToString("yyyy-MM-dd") + " to " + inp.EndDate.ToString("yyyy-MM-dd") + " (" + sim.Days.Length + " days)",
                "Subbasins: " + inp.Basins.Count + "   Land uses: " + inp.LandUses.Count + "   Point sources: " + (inp.WithPS ? "yes" : "no"),
            };
        }

        // ---------------------------------------------------------------- <subbasin>.out
        class Column
        {
            public string Label;
            public Func<BasinResult, int, double> Value;
            public Column(string label, Func<BasinResult, int, double> value) { Label = label; Value = value; }
        }

        static readonly Column[] Columns =
        {
            new Column("PREC     precipitation on the subbasin (ac-in)", (b, d) => b.Rain[d]),
            new Column("SURO     surface outflow from the land (ac-in)", (b, d) => b.Suro[d]),
            new Column("IFWO     interflow outflow from the land (ac-in)", (b, d) => b.Ifwo[d]),
            new Column("AGWO     active groundwater outflow from the land (ac-in)", (b, d) => b.Agwo[d]),
            new Column("PERO     total outflow from the land (ac-in)", (b, d) => b.Suro[d] + b.Ifwo[d] + b.Agwo[d]),
            new Column("DEP      stream depth (ft)", (b, d) => b.Depth(d)),
            new Column("AVDEP    average depth of the reach (ft)", (b, d) => b.Depth(d) * 2.0 / 3.0),
            new Column("TAU      shear stress on the reach bed (lb/ft2)", (b, d) => b.Tau(d)),
            new Column("ROVOL    total rate of outflow from RCHRES (cfs)", (b, d) => b.Cfs(d)),
            null,   // the watershed area line, which carries the area as its 4th word
            new Column("TAET     total actual evapotranspiration (ac-in)", (b, d) => b.Aet[d]),
            new Column("PET      potential evapotranspiration (ac-in)", (b, d) => b.Pet[d]),
            new Column("SOIL     soil moisture storage (in)", (b, d) => b.Soil[d]),
            new Column("SSEDOUT  total suspended solid concentration in outflow from the RCHRES (mg/l)", (b, d) => b.SedConc(d)),
            new Column("POQUAL1  BOD load in outflow (lb/d)", (b, d) => b.Bod[d]),
            new Column("POQUAL2  TN load in outflow (lb/d)", (b, d) => b.Tn[d]),
            new Column("POQUAL3  TP load in outflow (lb/d)", (b, d) => b.Tp[d]),
            new Column("CONC1    BOD concentration in outflow (mg/l)", (b, d) => b.Conc(b.Bod[d], d)),
            new Column("CONC2    TN concentration in outflow (mg/l)", (b, d) => b.Conc(b.Tn[d], d)),
            new Column("CONC3    TP concentration in outflow (mg/l)", (b, d) => b.Conc(b.Tp[d], d)),
            new Column("DOX      dissolved oxygen instream concentration (mg/l)", (b, d) => b.DOsat(d)),
            new Column("SEDLOAD  sediment load in outflow (tons/d)", (b, d) => b.Sed[d]),
            new Column("AIRTMP   air temperature (deg F)", (b, d) => b.AirTempF[d]),
            new Column("VOLOUT   outflow volume (ac-ft)", (b, d) => b.Cfs(d) * 86400.0 / 43560.0),
            new Column("VELOC    flow velocity (ft/s)", (b, d) => b.Velocity(d)),
            new Column("WIDTH    reach top width (ft)", (b, d) => b.Width(d)),
            new Column("AGWS     active groundwater storage (in)", (b, d) => b.GwStore[d]),
            new Column("TEMP     reach temperature (deg C)", (b, d) => b.WaterTempC(d)),
        };

        void WriteBasinOut(BasinResult b)
        {
            List<string> head = Header("subbasin " + b.Basin.Id + ", daily values");
            head.Add("Weather file: " + b.AirFile);
            head.Add("Subbasin area (acres): " + F(b.Area));
            head.AddRange(b.Lands.Take(6).Select(l => "  land use " + l.Use.Id + " " + l.Use.Name + ": " + F(l.Area) + " acres"));
            while (head.Count < 13) head.Add("");
            head.Add("Value columns, one line each from tab field 6 on:");
            using (StreamWriter w = Create(b.Basin.Id + ".out"))
            {
                foreach (string h in head) w.WriteLine(h);
                foreach (Column c in Columns)
                    w.WriteLine(c == null ? "AREA     WATERSHED_AREA (acres) " + F(b.Area) : c.Label);
                w.WriteLine("TT Date/time     Values");
                w.WriteLine("TT id\tyr\tmo\tdy\thr\tmn\t" + string.Join("\t", Columns.Select(c => c == null ? "AREA" : c.Label.Split(' ')[0])));
                for (int d = 0; d < sim.Days.Length; d++)
                {
                    DateTime t = sim.Days[d];
                    w.WriteLine(b.Basin.Id + "\t" + t.Year + "\t" + t.Month + "\t" + t.Day + "\t24\t0\t" +
                                string.Join("\t", Columns.Select(c => F(c == null ? b.Area : c.Value(b, d)))));
                }
            }
        }

        // ---------------------------------------------------------------- periods
        // The days of each output period; average annual sums are scaled to one year.
        class Period
        {
            public DateTime Start;
            public int[] Days;
            public double Scale = 1.0;
        }

        List<Period> Periods(int mode)
        {
            int n = sim.Days.Length;
            if (mode == 1)
                return new List<Period> { new Period { Start = sim.Days[0], Days = Enumerable.Range(0, n).ToArray(), Scale = 365.25 / n } };
            return Enumerable.Range(0, n)
                .GroupBy(d => mode == 2 ? new DateTime(sim.Days[d].Year, 1, 1) : new DateTime(sim.Days[d].Year, sim.Days[d].Month, 1))
                .Select(g => new Period { Start = g.Key, Days = g.ToArray() }).ToList();
        }

        class Field<T>
        {
            public string Label;
            public Func<T, Period, double> Value;
            public Field(string label, Func<T, Period, double> value) { Label = label; Value = value; }
        }

        static double Sum(Period p, Func<int, double> f) { return p.Days.Sum(f) * p.Scale; }

        // One block per item and period, one csv line per field.
        void WriteSummary<T>(string name, string what, int mode, List<Field<T>> fields, int unlabelled,
                             IEnumerable<T> items, Func<T, string> key)
        {
            using (StreamWriter w = Create(name + ".out"))
            {
                foreach (string h in Header(what + (mode == 1 ? ", average annual" : mode == 2 ? ", yearly" : ", monthly"))) w.WriteLine(h);
                w.WriteLine("Lines of each block of " + name + ".csv:");
                w.WriteLine("TT Label");
                for (int i = 0; i < fields.Count - unlabelled; i++) w.WriteLine(string.Format("{0,4} {1}", i + 1, fields[i].Label));
                w.WriteLine("END");
                if (unlabelled > 0)
                {
                    w.WriteLine("TT Further lines");
                    for (int i = fields.Count - unlabelled; i < fields.Count; i++) w.WriteLine(string.Format("{0,4} {1}", i + 1, fields[i].Label));
                    w.WriteLine("END");
                }
            }
            List<Period> periods = Periods(mode);
            using (StreamWriter w = Create(name + ".csv"))
            {
                w.WriteLine(mode == 1 ? name == "Landuse" ? "Subbasin,Landuse,Field,Value" : "Reach,Line,Field,Value"
                                      : name == "Landuse" ? "Subbasin,Landuse,Field,Date,Value" : "Reach,Line,Field,Date,Value");
                foreach (T item in items)
                    foreach (Period p in periods)
                        for (int i = 0; i < fields.Count; i++)
                            w.WriteLine(key(item) + "," + (name == "Landuse" ? "" : (i + 1) + ",") + fields[i].Label.Replace(",", ";") +
                                        (mode == 1 ? "" : "," + p.Start.ToString("yyyy-MM-dd")) + "," + F(fields[i].Value(item, p)));
            }
        }

        // ---------------------------------------------------------------- Landuse.out/.csv
        void WriteLanduse()
        {
            var f = new List<Field<LandResult>>();
            Func<string, Func<LandResult, int, double>, Field<LandResult>> sum =
                (label, v) => new Field<LandResult>(label, (l, p) => Sum(p, d => v(l, d)));
            f.Add(new Field<LandResult>("Area (acres)", (l, p) => l.Area));
            if (inp.WaterQuality != 1)
            {
                f.Add(sum("Rainfall (ac-in)", (l, d) => l.Rain[d] * l.Area));
                f.Add(sum("Surface runoff (ac-in)", (l, d) => l.Suro[d] * l.Area));
                f.Add(sum("Interflow (ac-in)", (l, d) => l.Ifwo[d] * l.Area));
                f.Add(sum("Groundwater outflow (ac-in)", (l, d) => l.Agwo[d] * l.Area));
                f.Add(sum("Total outflow (ac-in)", (l, d) => l.Total(d) * l.Area));
                f.Add(sum("Actual ET (ac-in)", (l, d) => l.Aet[d] * l.Area));
            }
            else
            {
                f.Add(sum("Surface runoff (ac-in)", (l, d) => l.Suro[d] * l.Area));
                f.Add(sum("Interflow (ac-in)", (l, d) => l.Ifwo[d] * l.Area));
                f.Add(sum("Groundwater outflow (ac-in)", (l, d) => l.Agwo[d] * l.Area));
                f.Add(sum("Total outflow (ac-in)", (l, d) => l.Total(d) * l.Area));
                f.Add(sum("Actual ET (ac-in)", (l, d) => l.Aet[d] * l.Area));
                f.Add(sum("Sediment (tons)", (l, d) => Units.Tons(l.Suro[d] * l.Area, l.Use.SedConc)));
                var quals = new[] { Tuple.Create("BOD5", (Func<LandUse, double>)(u => u.BodConc)),
                                    Tuple.Create("TN", (Func<LandUse, double>)(u => u.TnConc)),
                                    Tuple.Create("TP", (Func<LandUse, double>)(u => u.TpConc)) };
                foreach (var q in quals)
                {
                    Func<LandUse, double> c = q.Item2;
                    if (inp.LanduseOut == 1)
                    {
                        f.Add(sum(q.Item1 + " surface (lb)", (l, d) => Units.Lb(l.Suro[d] * l.Area, c(l.Use))));
                        f.Add(sum(q.Item1 + " interflow (lb)", (l, d) => Units.Lb(l.Ifwo[d] * l.Area, c(l.Use))));
                        f.Add(sum(q.Item1 + " groundwater (lb)", (l, d) => Units.Lb(l.Agwo[d] * l.Area, c(l.Use))));
                    }
                    f.Add(sum(q.Item1 + " total (lb)", (l, d) => Units.Lb(l.Total(d) * l.Area, c(l.Use))));
                }
            }
            var lands = sim.Basins.SelectMany(b => b.Lands.Select(l => Tuple.Create(b, l)));
            var byLand = lands.ToDictionary(t => t.Item2, t => t.Item1);
            WriteSummary("Landuse", "land-use summary", inp.LanduseOut, f, 0, lands.Select(t => t.Item2),
                         l => byLand[l].Basin.Id + "," + l.Use.Id);
        }

        // ---------------------------------------------------------------- Stream.out/.csv
        // Budget lines of a reach for one constituent; the reach reads no upstream reaches, point source
        // series, withdrawals or deposition from the input, so those lines are 0 and the reach passes on
        // what its subbasin gives it.
        class Budget
        {
            public string Name, Unit;
            public Func<BasinResult, int, double> Surface, Interflow, Ground;
            public double Basin(BasinResult b, int d) { return Surface(b, d) + Interflow(b, d) + Ground(b, d); }
        }

        void WriteStream()
        {
            bool ps = inp.WithPS;
            Func<BasinResult, int, double> none = (b, d) => 0.0;
            var water = new Budget { Name = "Flow", Unit = "ft3", Surface = (b, d) => b.Ft3(b.Suro, d), Interflow = (b, d) => b.Ft3(b.Ifwo, d), Ground = (b, d) => b.Ft3(b.Agwo, d) };
            var sed = new Budget { Name = "Sediment", Unit = "tons", Surface = (b, d) => b.Sed[d], Interflow = none, Ground = none };
            var bod = new Budget { Name = "BOD5", Unit = "lb", Surface = (b, d) => b.BodSuro[d], Interflow = (b, d) => b.BodIfwo[d], Ground = (b, d) => b.BodAgwo[d] };
            var tn = new Budget { Name = "TN", Unit = "lb", Surface = (b, d) => b.TnSuro[d], Interflow = (b, d) => b.TnIfwo[d], Ground = (b, d) => b.TnAgwo[d] };
            var tp = new Budget { Name = "TP", Unit = "lb", Surface = (b, d) => b.TpSuro[d], Interflow = (b, d) => b.TpIfwo[d], Ground = (b, d) => b.TpAgwo[d] };

            var f = new List<Field<BasinResult>>();
            // flow and sediment: upstream, basin, basin surface, basin subsurface, [point sources, withdrawals,
            // net point sources,] total inflow, outflow; BOD5/TN/TP: the same with deposition before the total
            // inflow and the basin interflow and groundwater parts before the outflow.
            Action<Budget, bool> budget = (c, constituent) =>
            {
                Func<string, Func<BasinResult, int, double>, Field<BasinResult>> line =
                    (label, v) => new Field<BasinResult>(c.Name + " " + label + " (" + c.Unit + ")", (b, p) => Sum(p, d => v(b, d)));
                f.Add(line("upstream inflow", none));
                f.Add(line("basin inflow", c.Basin));
                f.Add(line("basin surface inflow", c.Surface));
                f.Add(line("basin subsurface inflow", (b, d) => c.Interflow(b, d) + c.Ground(b, d)));
                if (ps)
                {
                    f.Add(line("point source inflow", none));
                    f.Add(line("withdrawal", none));
                    f.Add(line("net point source inflow", none));
                }
                if (constituent) f.Add(line("atmospheric deposition", none));
                f.Add(line("total inflow", c.Basin));
                if (constituent)
                {
                    f.Add(line("basin interflow", c.Interflow));
                    f.Add(line("basin groundwater", c.Ground));
                }
                f.Add(line("outflow", c.Basin));
                if (constituent)
                    f.Add(new Field<BasinResult>(c.Name + " largest daily outflow (" + c.Unit + ")", (b, p) => p.Days.Max(d => c.Basin(b, d))));
            };
            budget(water, false);
            var waterExtra = new List<Field<BasinResult>>
            {
                new Field<BasinResult>("Flow basin interflow (ft3)", (b, p) => Sum(p, d => water.Interflow(b, d))),
                new Field<BasinResult>("Flow basin groundwater (ft3)", (b, p) => Sum(p, d => water.Ground(b, d))),
                new Field<BasinResult>("Precipitation on the basin (ft3)", (b, p) => Sum(p, d => b.Ft3(b.Rain, d))),
                new Field<BasinResult>("Actual ET from the basin (ft3)", (b, p) => Sum(p, d => b.Ft3(b.Aet, d))),
                new Field<BasinResult>("Potential ET on the basin (ft3)", (b, p) => Sum(p, d => b.Ft3(b.Pet, d))),
                new Field<BasinResult>("Flow largest daily outflow (ft3)", (b, p) => p.Days.Max(d => water.Basin(b, d))),
                new Field<BasinResult>("Flow smallest daily outflow (ft3)", (b, p) => p.Days.Min(d => water.Basin(b, d))),
                new Field<BasinResult>("Days in the period", (b, p) => p.Days.Length),
                new Field<BasinResult>("Flow mean daily outflow (ft3)", (b, p) => p.Days.Average(d => water.Basin(b, d))),
                new Field<BasinResult>("Basin area (acres)", (b, p) => b.Area),
                new Field<BasinResult>("Basin runoff depth (in)", (b, p) => b.Area > 0 ? Sum(p, d => b.Suro[d] + b.Ifwo[d] + b.Agwo[d]) / b.Area : 0.0),
            };
            f.AddRange(waterExtra.Take(ps ? 11 : 8));
            budget(sed, false);
            var stats = new List<Field<BasinResult>>();
            var daily = new[]
            {
                Tuple.Create("outflow depth (ft)", (Func<BasinResult, int, double>)((b, d) => b.Depth(d))),
                Tuple.Create("water temperature (deg C)", (Func<BasinResult, int, double>)((b, d) => b.WaterTempC(d))),
                Tuple.Create("dissolved oxygen (mg/l)", (Func<BasinResult, int, double>)((b, d) => b.DOsat(d))),
                Tuple.Create("suspended solids (mg/l)", (Func<BasinResult, int, double>)((b, d) => b.SedConc(d))),
                Tuple.Create("BOD5 concentration (mg/l)", (Func<BasinResult, int, double>)((b, d) => b.Conc(b.Bod[d], d))),
                Tuple.Create("TN concentration (mg/l)", (Func<BasinResult, int, double>)((b, d) => b.Conc(b.Tn[d], d))),
                Tuple.Create("TP concentration (mg/l)", (Func<BasinResult, int, double>)((b, d) => b.Conc(b.Tp[d], d))),
                Tuple.Create("outflow velocity (ft/s)", (Func<BasinResult, int, double>)((b, d) => b.Velocity(d))),
                Tuple.Create("outflow rate (cfs)", (Func<BasinResult, int, double>)((b, d) => b.Cfs(d))),
            };
            foreach (var v in daily)
            {
                var g = v.Item2;
                stats.Add(new Field<BasinResult>("Mean " + v.Item1, (b, p) => p.Days.Average(d => g(b, d))));
                stats.Add(new Field<BasinResult>("Lowest " + v.Item1, (b, p) => p.Days.Min(d => g(b, d))));
                stats.Add(new Field<BasinResult>("Highest " + v.Item1, (b, p) => p.Days.Max(d => g(b, d))));
            }
            f.AddRange(stats.Take(ps ? 27 : 21));
            budget(bod, true);
            budget(tn, true);
            budget(tp, true);
            WriteSummary("Stream", "stream summary", inp.StreamOut, f, 24, sim.Basins, b => b.Basin.Id);
        }
    }
}
