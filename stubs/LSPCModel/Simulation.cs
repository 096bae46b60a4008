// Stand-in for the watershed model engine LSPCModel50.exe: its simulation, a plain daily water balance.
// For each subbasin and land use, from the subbasin's weather: rain and PET (times the land use's multipliers)
// fall on a soil store; surface runoff is the rain the store can't take in (P*P/(P+deficit)), evapotranspiration
// draws the store in proportion to its wetness, and the store drains into an interflow store and a groundwater
// store that empty as linear reservoirs. Water quality: each land use's outflow carries its concentrations from
// the input (sediment with surface runoff only). The reach passes each day's inflow on; its depth, velocity and
// shear follow from the flow by hydraulic geometry, its temperature from the air and its oxygen is saturation.
using System;
using System.Collections.Generic;
using System.Linq;

namespace LSPCModel
{
    static class Units
    {
        public const double Ft3PerAcIn = 43560.0 / 12.0;
        public const double LitresPerFt3 = 28.316846592;
        public const double MgPerLb = 453592.37;
        public const double MgPerTon = 907184740.0;     // short ton
        // load (lb) of water of volume v (ac-in) at concentration c (mg/l)
        public static double Lb(double acin, double mgl) { return acin * Ft3PerAcIn * LitresPerFt3 * mgl / MgPerLb; }
        public static double Tons(double acin, double mgl) { return acin * Ft3PerAcIn * LitresPerFt3 * mgl / MgPerTon; }
    }

    // Daily results of one land use in one subbasin: depths in inches over the land use's area.
    class LandResult
    {
        public LandUse Use;
        public double Area;
        public double[] Rain, Pet, Aet, Suro, Ifwo, Agwo, Soil, GwStore;
        public double Total(int d) { return Suro[d] + Ifwo[d] + Agwo[d]; }
    }

    // Daily results of one subbasin and its reach: volumes in acre-inches over the subbasin, loads in lb or tons.
    class BasinResult
    {
        public Basin Basin;
        public string AirFile;
        public double Area;
        public List<LandResult> Lands = new List<LandResult>();
        public double[] Rain, Pet, Aet, Suro, Ifwo, Agwo, Soil, GwStore, AirTempF;
        public double[] Sed, Bod, Tn, Tp, BodSuro, TnSuro, TpSuro, BodIfwo, TnIfwo, TpIfwo, BodAgwo, TnAgwo, TpAgwo;
        public double Cfs(int d) { return (Suro[d] + Ifwo[d] + Agwo[d]) * Units.Ft3PerAcIn / 86400.0; }
        public double Ft3(double[] acin, int d) { return acin[d] * Units.Ft3PerAcIn; }
        // Reach hydraulics from the day's flow Q (cfs): width 4 Q^0.5 ft, depth 0.3 Q^0.4 ft.
        public double Depth(int d) { return 0.3 * Math.Pow(Cfs(d), 0.4); }
        public double Width(int d) { return 4.0 * Math.Pow(Cfs(d), 0.5); }
        public double Velocity(int d) { double a = Depth(d) * Width(d); return a > 0 ? Cfs(d) / a : 0.0; }
        public double Tau(int d) { double v = Velocity(d); return 1.94 * 0.003 * v * v; }      // lb/ft2
        public double WaterTempC(int d) { return Math.Max(0.0, (AirTempF[d] - 32.0) * 5.0 / 9.0); }
        public double DOsat(int d) { double t = WaterTempC(d); return 14.652 - 0.41022 * t + 0.007991 * t * t - 0.000077774 * t * t * t; }
        // concentration (mg/l) of a load (lb) in the day's outflow
        public double Conc(double lb, int d) { double v = Suro[d] + Ifwo[d] + Agwo[d]; return v > 0 ? lb / Units.Lb(v, 1.0) : 0.0; }
        public double SedConc(int d) { double v = Suro[d] + Ifwo[d] + Agwo[d]; return v > 0 ? Sed[d] / Units.Tons(v, 1.0) : 0.0; }
    }

    class Simulation
    {
        // soil store capacity (in), its drainage rate (1/day) and the part of the drainage that becomes
        // interflow; recession rates (1/day) of the interflow and groundwater stores
        const double SoilMax = 4.0, Drain = 0.1, ToInterflow = 0.3, KInterflow = 0.3, KGround = 0.03;

        public ModelInput Input;
        public DateTime[] Days;
        public List<BasinResult> Basins = new List<BasinResult>();

        public Simulation(ModelInput input) { Input = input; }

        public void Run()
        {
            int n = (Input.EndDate - Input.BeginDate).Days + 1;
            Days = Enumerable.Range(0, n).Select(i => Input.BeginDate.AddDays(i)).ToArray();
            var airCache = new Dictionary<string, SortedDictionary<DateTime, DayWeather>>();
            foreach (Basin b in Input.Basins)
            {
                string air = Input.AirFile(b);
                SortedDictionary<DateTime, DayWeather> wea;
                if (!airCache.TryGetValue(air, out wea)) airCache[air] = wea = ModelInput.ReadAir(air);
                if (!wea.ContainsKey(Days[0]) || !wea.ContainsKey(Days[n - 1]))
                    Console.Error.WriteLine("warning: " + air + " does not cover the whole run period; days without weather have no rain or PET");
                var br = new BasinResult { Basin = b, AirFile = air };
                br.AirTempF = new double[n];
                double lastT = 32.0;
                for (int d = 0; d < n; d++)
                {
                    DayWeather w;
                    if (wea.TryGetValue(Days[d], out w)) lastT = w.AirTempF;
                    br.AirTempF[d] = lastT;
                }
                foreach (var kv in b.Areas)
                    br.Lands.Add(RunLand(Input.LandUse(kv.Key), kv.Value, wea, n));
                Sum(br, n);
                Basins.Add(br);
            }
        }

        LandResult RunLand(LandUse lu, double area, SortedDictionary<DateTime, DayWeather> wea, int n)
        {
            var r = new LandResult { Use = lu, Area = area };
            r.Rain = new double[n]; r.Pet = new double[n]; r.Aet = new double[n]; r.Suro = new double[n];
            r.Ifwo = new double[n]; r.Agwo = new double[n]; r.Soil = new double[n]; r.GwStore = new double[n];
            double soil = SoilMax / 2, inter = 0.0, ground = 0.0;
            for (int d = 0; d < n; d++)
            {
                DayWeather w;
                double p = 0.0, pet = 0.0;
                if (wea.TryGetValue(Days[d], out w)) { p = w.Rain * lu.RainMult; pet = w.Pet * lu.PetMult; }
                double deficit = SoilMax - soil;
                double suro = p > 0 ? p * p / (p + deficit) : 0.0;
                soil += p - suro;
                double aet = Math.Min(soil, pet * soil / SoilMax);
                soil -= aet;
                double drain = Drain * soil * soil / SoilMax;
                soil -= drain;
                inter += drain * ToInterflow;
                ground += drain * (1.0 - ToInterflow);
                double ifwo = KInterflow * inter, agwo = KGround * ground;
                inter -= ifwo;
                ground -= agwo;
                r.Rain[d] = p; r.Pet[d] = pet; r.Aet[d] = aet; r.Suro[d] = suro; r.Ifwo[d] = ifwo; r.Agwo[d] = agwo;
                r.Soil[d] = soil; r.GwStore[d] = ground;
            }
            return r;
        }

        static void Sum(BasinResult b, int n)
        {
            Func<Func<LandResult, int, double>, double[]> total = f =>
                Enumerable.Range(0, n).Select(d => b.Lands.Sum(l => f(l, d))).ToArray();
            b.Area = b.Lands.Sum(l => l.Area);
            b.Rain = total((l, d) => l.Rain[d] * l.Area);
            b.Pet = total((l, d) => l.Pet[d] * l.Area);
            b.Aet = total((l, d) => l.Aet[d] * l.Area);
            b.Suro = total((l, d) => l.Suro[d] * l.Area);
            b.Ifwo = total((l, d) => l.Ifwo[d] * l.Area);
            b.Agwo = total((l, d) => l.Agwo[d] * l.Area);
            b.Soil = total((l, d) => b.Area > 0 ? l.Soil[d] * l.Area / b.Area : 0.0);
            b.GwStore = total((l, d) => b.Area > 0 ? l.GwStore[d] * l.Area / b.Area : 0.0);
            b.Sed = total((l, d) => Units.Tons(l.Suro[d] * l.Area, l.Use.SedConc));
            b.BodSuro = total((l, d) => Units.Lb(l.Suro[d] * l.Area, l.Use.BodConc));
            b.BodIfwo = total((l, d) => Units.Lb(l.Ifwo[d] * l.Area, l.Use.BodConc));
            b.BodAgwo = total((l, d) => Units.Lb(l.Agwo[d] * l.Area, l.Use.BodConc));
            b.TnSuro = total((l, d) => Units.Lb(l.Suro[d] * l.Area, l.Use.TnConc));
            b.TnIfwo = total((l, d) => Units.Lb(l.Ifwo[d] * l.Area, l.Use.TnConc));
            b.TnAgwo = total((l, d) => Units.Lb(l.Agwo[d] * l.Area, l.Use.TnConc));
            b.TpSuro = total((l, d) => Units.Lb(l.Suro[d] * l.Area, l.Use.TpConc));
            b.TpIfwo = total((l, d) => Units.Lb(l.Ifwo[d] * l.Area, l.Use.TpConc));
            b.TpAgwo = total((l, d) => Units.Lb(l.Agwo[d] * l.Area, l.Use.TpConc));
            b.Bod = Enumerable.Range(0, n).Select(d => b.BodSuro[d] + b.BodIfwo[d] + b.BodAgwo[d]).ToArray();
            b.Tn = Enumerable.Range(0, n).Select(d => b.TnSuro[d] + b.TnIfwo[d] + b.TnAgwo[d]).ToArray();
            b.Tp = Enumerable.Range(0, n).Select(d => b.TpSuro[d] + b.TpIfwo[d] + b.TpAgwo[d]).ToArray();
        }
    }
}
