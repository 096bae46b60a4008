// Stand-in for the watershed model engine LSPCModel50.exe: its reading of the model input file (.inp) and of
// the weather (.air) files. The .inp is read by the same markers and fields as the parts' own readers
// (001 clsLSPCInput, 007 AllClasses.vb clsLSPCInput):
//   c wfileid   wfilename   wparamnum   wparamid      rows "id file ..." up to "c" + 54 dashes
//   c30 output file path                               next line "outdir metdir"
//   c nsws   nrch    nrgroup    nlgroup    nlandp      next line: field 0 subbasins, field 4 land uses
//   c snowfg  pwatfg  sedfg  pqalfg  tempfg            next line: field 3 water quality on, field 5 DO/BOD on
//   c Standard  Snow  Hydrology  Sediment              next line: field 7 land-use output, field 8 stream output
//                                                      (0 none, 1 average annual, 2 yearly, 3 monthly)
//   c mstart   mend    deltm mostart    moend   optlevel   next line: fields 3 and 4 the first and last day
//   c subbasin   defid   nwst  wst1   wt1   wst2   wt2 one row per subbasin: field 0 id, field 3 weather file id
//   c deluid  deluname  premult  petmult               one row per land use: id, name, rain and PET multipliers
//   c90 (first token)                                  11 lines skipped, then subbasins x land uses rows
//                                                      "subbasin deluid name n area ...", in subbasin order
//   c420 general point source                          5 lines skipped, then field 0 > 0: point sources present
// and the land-use water-quality rates (concentration in the land's outflow, mg/l), when the input has them:
//   c deluid  sedconc  bodconc  tnconc  tpconc         one row per land use
// A .air file holds, after its "Date/time ... Values" line, records "n year month day hour minute
// rain pet airtemp ..." (rain and PET in inches per step, air temperature in deg F), summed per day.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;

namespace LSPCModel
{
    class LandUse
    {
        public int Id;
        public string Name;
        public double RainMult = 1.0, PetMult = 1.0;
        public double SedConc, BodConc, TnConc, TpConc;
    }

    class Basin
    {
        public string Id;
        public string WeatherId;
        public List<KeyValuePair<int, double>> Areas = new List<KeyValuePair<int, double>>(); // land use id -> acres
    }

    class DayWeather
    {
        public double Rain, Pet, AirTempF;
    }

    class ModelInput
    {
        static readonly char[] Delims = { ' ', '\t' };
        public string InputFile, OutDir, MetDir;
        public DateTime BeginDate, EndDate;
        public int WaterQuality, DOBOD, LanduseOut, StreamOut;
        public bool WithPS;
        public Dictionary<string, string> WeatherFiles = new Dictionary<string, string>();
        public List<Basin> Basins = new List<Basin>();
        public List<LandUse> LandUses = new List<LandUse>();

        public ModelInput(string file)
        {
            InputFile = file;
            string[] lines = File.ReadAllLines(file);
            int nBasins = 0, nLanduse = 0;
            for (int i = 0; i < lines.Length; i++)
            {
                string s = lines[i];
                string[] f = Split(s);
                if (f.Length == 0) continue;
                if (s.Contains("c wfileid   wfilename   wparamnum   wparamid"))
                {
                    while (++i < lines.Length && !lines[i].Contains("c------------------------------------------------------"))
                    {
                        string[] w = Split(lines[i]);
                        if (w.Length >= 2) WeatherFiles[w[0]] = w[1];
                    }
                }
                else if (s.Contains("c30 output file path"))
                {
                    string[] w = Split(lines[++i]);
                    OutDir = Folder(w[0]);
                    MetDir = Folder(w[1]);
                }
                else if (s.Contains("c nsws   nrch    nrgroup    nlgroup    nlandp"))
                {
                    string[] w = Split(lines[++i]);
                    nBasins = int.Parse(w[0]);
                    nLanduse = int.Parse(w[4]);
                }
                else if (s.Contains("c snowfg  pwatfg  sedfg  pqalfg  tempfg"))
                {
                    string[] w = Split(lines[++i]);
                    WaterQuality = w.Length > 3 ? int.Parse(w[3]) : 0;
                    DOBOD = w.Length > 5 ? int.Parse(w[5]) : 0;
                }
                else if (s.Contains("c Standard  Snow  Hydrology  Sediment"))
                {
                    string[] w = Split(lines[++i]);
                    LanduseOut = int.Parse(w[7]);
                    StreamOut = int.Parse(w[8]);
                }
                else if (s.Contains("c mstart   mend    deltm mostart    moend   optlevel"))
                {
                    string[] w = Split(lines[++i]);
                    BeginDate = Convert.ToDateTime(w[3], CultureInfo.CurrentCulture).Date;
                    EndDate = Convert.ToDateTime(w[4], CultureInfo.CurrentCulture).Date;
                }
                else if (s.Contains("c subbasin   defid   nwst  wst1   wt1   wst2   wt2"))
                {
                    Basins.Clear();
                    for (int k = 0; k < nBasins; k++)
                    {
                        string[] w = Split(lines[++i]);
                        Basins.Add(new Basin { Id = w[0], WeatherId = w[3] });
                    }
                }
                else if (s.Contains("c deluid  deluname  premult  petmult"))
                {
                    LandUses.Clear();
                    for (int k = 0; k < nLanduse; k++)
                    {
                        string[] w = Split(lines[++i]);
                        var lu = new LandUse { Id = int.Parse(w[0]), Name = w[1] };
                        if (w.Length > 3) { lu.RainMult = Num(w[2]); lu.PetMult = Num(w[3]); }
                        LandUses.Add(lu);
                    }
                }
                else if (s.Contains("c deluid  sedconc  bodconc  tnconc  tpconc"))
                {
                    for (int k = 0; k < nLanduse; k++)
                    {
                        string[] w = Split(lines[++i]);
                        LandUse lu = LandUses.Find(l => l.Id == int.Parse(w[0]));
                        if (lu == null) throw new InvalidDataException("water-quality rates for unknown land use " + w[0]);
                        lu.SedConc = Num(w[1]); lu.BodConc = Num(w[2]); lu.TnConc = Num(w[3]); lu.TpConc = Num(w[4]);
                    }
                }
                else if (f[0] == "c90")
                {
                    i += 11;
                    for (int b = 0; b < nBasins; b++)
                        for (int k = 0; k < nLanduse; k++)
                        {
                            string[] w = Split(lines[++i]);
                            if (b < Basins.Count) Basins[b].Areas.Add(new KeyValuePair<int, double>(int.Parse(w[1]), Num(w[4])));
                        }
                }
                else if (s.Contains("c420 general point source"))
                {
                    i += 5;
                    WithPS = int.Parse(Split(lines[++i])[0]) > 0;
                }
            }
            if (OutDir == null) throw new InvalidDataException("no 'c30 output file path' section in " + file);
            if (Basins.Count == 0) throw new InvalidDataException("no subbasins in " + file);
            if (EndDate < BeginDate) throw new InvalidDataException("the run period ends before it starts");
        }

        static string[] Split(string s) { return s.Split(Delims, StringSplitOptions.RemoveEmptyEntries); }
        static double Num(string s) { return double.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture); }

        // Folders in the input may be written with backslashes and may be relative to the input file.
        string Folder(string p)
        {
            p = p.Replace('\\', Path.DirectorySeparatorChar);
            return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(InputFile), p));
        }

        public LandUse LandUse(int id) { return LandUses.Find(l => l.Id == id) ?? new LandUse { Id = id, Name = id.ToString() }; }

        public string AirFile(Basin b)
        {
            string name;
            if (!WeatherFiles.TryGetValue(b.WeatherId, out name))
                throw new InvalidDataException("subbasin " + b.Id + ": weather file id " + b.WeatherId + " is not listed");
            return Path.Combine(MetDir, name.Replace('\\', Path.DirectorySeparatorChar));
        }

        // Daily rain and PET totals and mean air temperature from a .air file.
        public static SortedDictionary<DateTime, DayWeather> ReadAir(string file)
        {
            var days = new SortedDictionary<DateTime, DayWeather>();
            var counts = new Dictionary<DateTime, int>();
            bool inData = false;
            foreach (string s in File.ReadLines(file))
            {
                if (!inData) { inData = s.Contains("Date/time") && s.Contains("Values"); continue; }
                string[] w = Split(s);
                int y, m, d;
                if (w.Length < 9 || !int.TryParse(w[1], out y) || !int.TryParse(w[2], out m) || !int.TryParse(w[3], out d)) continue;
                var day = new DateTime(y, m, d);
                DayWeather dw;
                if (!days.TryGetValue(day, out dw)) { days[day] = dw = new DayWeather(); counts[day] = 0; }
                dw.Rain += Num(w[6]);
                dw.Pet += Num(w[7]);
                dw.AirTempF += Num(w[8]);
                counts[day]++;
            }
            foreach (var kv in days) kv.Value.AirTempF /= counts[kv.Key];
            if (days.Count == 0) throw new InvalidDataException("no weather records in " + file);
            return days;
        }
    }
}
