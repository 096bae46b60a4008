// Example for part 001: reads a model input file (.inp) with clsLSPCInput, prints what it read,
// and writes the "no point source" and the "natural" copies beside it.
//
//   LSPCInputExample <file.inp> [point source ...] [from=to ...]
//
// Point source names are the selection handed to both write methods: WriteNOPSInputFile changes
// the selected sources' c660 rows, WriteNaturalInputFile changes all the others.
// An argument from=to moves, in every subbasin, the area of land use "from" onto land use "to"
// in the areas handed to WriteNaturalInputFile (without any, the areas read are written back).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LSPCInput;

static class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 1)
        {
            Console.Error.WriteLine("usage: LSPCInputExample <file.inp> [point source ...] [from=to ...]");
            return 2;
        }
        string inp = Path.GetFullPath(args[0]);
        bool ok = false;
        var lspc = new clsLSPCInput(inp, ref ok);
        if (!ok) { Console.Error.WriteLine("could not read " + inp); return 1; }

        Console.WriteLine("Input file:      " + inp);
        Console.WriteLine("Period:          " + lspc.LSPCFromDate.ToString("yyyy-MM-dd") + " to " + lspc.LSPCToDate.ToString("yyyy-MM-dd"));
        Console.WriteLine("Output folder:   " + lspc.LSPCOutFolder);
        Console.WriteLine("Weather folder:  " + lspc.LSPCMetFolder);
        Console.WriteLine("Subbasins (" + lspc.LSPCBasins.Count + "):");
        foreach (string b in lspc.LSPCBasins)
            Console.WriteLine("  " + b + "  weather " + lspc.DictSubbasinAir[b]);
        Console.WriteLine("Land uses (" + lspc.LanduseCategories.Count + "):");
        foreach (var lu in lspc.LanduseCategories)
            Console.WriteLine("  " + lu.Key + "  " + lu.Value);
        Console.WriteLine("Land use areas by subbasin:");
        foreach (var basin in lspc.LanduseAreas)
            Console.WriteLine("  " + basin.Key + ": " + string.Join(", ", basin.Value.Select(a => a.Key + "=" + a.Value)));
        Console.WriteLine("Weather files (" + lspc.DictAirFile.Count + "):");
        foreach (var w in lspc.DictAirFile)
            Console.WriteLine("  " + w.Key + "  " + w.Value);
        Console.WriteLine("Point sources (" + lspc.NumPointSources + ", general point sources: " + (lspc.WithPS ? "yes" : "no") + "):");
        foreach (string ps in lspc.PointSources)
            Console.WriteLine("  " + ps);

        var selPS = args.Skip(1).Where(a => !a.Contains("=")).ToList();
        var areas = lspc.LanduseAreas.ToDictionary(b => b.Key, b => new SortedDictionary<string, float>(b.Value));
        foreach (string move in args.Skip(1).Where(a => a.Contains("=")))
        {
            string from = move.Split('=')[0], to = move.Split('=')[1];
            foreach (var basin in areas.Values)
                if (basin.ContainsKey(from) && basin.ContainsKey(to))
                {
                    basin[to] += basin[from];
                    basin[from] = 0f;
                }
        }

        string stem = Path.Combine(Path.GetDirectoryName(inp), Path.GetFileNameWithoutExtension(inp));
        string nops = stem + "_NOPS.inp", natural = stem + "_Natural.inp";
        Console.WriteLine("Selected point sources: " + (selPS.Count > 0 ? string.Join(", ", selPS) : "(none)"));
        bool okNops = lspc.WriteNOPSInputFile(selPS, nops, lspc.LSPCOutFolder + "_NOPS");
        Console.WriteLine((okNops ? "Wrote " : "FAILED ") + nops);
        bool okNat = lspc.WriteNaturalInputFile(selPS, areas, natural, lspc.LSPCOutFolder + "_Natural");
        Console.WriteLine((okNat ? "Wrote " : "FAILED ") + natural);
        return okNops && okNat ? 0 : 1;
    }
}
