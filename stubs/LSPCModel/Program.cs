// Stand-in for the watershed model engine LSPCModel50.exe, which can't be had.
//
//   LSPCModel50.exe <X.inp | X.inp_run>   runs the model input file X.inp (X.inp_run means X.inp, run in batch)
//                                         and writes its output files into the input's c30 output folder
//   LSPCModel50.exe <model.mdb>           lists the model database's tables and subbasins and exits
//                                         (the engine's own window is not rebuilt)
//
// The run is a plain daily water balance per subbasin and land use from the subbasin's weather (.air) file
// (see Simulation.cs); the files written are the ones the plug-in reads back (see OutputFiles.cs).
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;

namespace LSPCModel
{
    static class Program
    {
        static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.Error.WriteLine("usage: LSPCModel50.exe <input file (.inp or .inp_run)> | <model database (.mdb)>");
                return 2;
            }
            string arg = args[0].Replace('\\', Path.DirectorySeparatorChar);
            try
            {
                if (arg.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase))
                    return ListDatabase(arg);
                string inp = arg.EndsWith("_run", StringComparison.OrdinalIgnoreCase) ? arg.Substring(0, arg.Length - 4) : arg;
                if (!File.Exists(inp))
                {
                    Console.Error.WriteLine("Input file not found: " + inp);
                    return 2;
                }
                var input = new ModelInput(Path.GetFullPath(inp));
                var sim = new Simulation(input);
                sim.Run();
                var files = new OutputFiles(input, sim).WriteAll();
                Console.WriteLine("Model run of " + inp + ": " + input.Basins.Count + " subbasins, " +
                                  input.BeginDate.ToString("yyyy-MM-dd") + " to " + input.EndDate.ToString("yyyy-MM-dd"));
                foreach (string f in files) Console.WriteLine("  wrote " + f);
                return 0;
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("Model run failed: " + ex.Message);
                return 1;
            }
        }

        // The model database is the SQLite file written by the OleDb stand-in; Mono's own SQLite provider
        // (Mono.Data.Sqlite, in Mono's GAC) is loaded when there, else the listing is skipped.
        static int ListDatabase(string mdb)
        {
            Type tConn = Type.GetType("Mono.Data.Sqlite.SqliteConnection, Mono.Data.Sqlite, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756");
            if (tConn == null || !File.Exists(mdb))
            {
                Console.Error.WriteLine("Model database " + mdb + " can't be opened here; nothing listed.");
                return 0;
            }
            try
            {
                using (var cn = (IDbConnection)Activator.CreateInstance(tConn, "Data Source=" + mdb + ";Read Only=True"))
                {
                    cn.Open();
                    var tables = Query(cn, "SELECT name FROM sqlite_master WHERE type='table' ORDER BY name").Select(r => r[0].ToString()).ToList();
                    Console.WriteLine("Model database " + mdb + ": " + tables.Count + " tables");
                    var basins = new SortedSet<string>(StringComparer.Ordinal);
                    foreach (string t in tables)
                    {
                        var cols = Query(cn, "PRAGMA table_info([" + t + "])").Select(r => r[1].ToString()).ToList();
                        long n = Convert.ToInt64(Query(cn, "SELECT COUNT(*) FROM [" + t + "]").First()[0]);
                        Console.WriteLine("  " + t + " (" + n + " rows)");
                        string col = cols.FirstOrDefault(c => c.Equals("SUBBASIN", StringComparison.OrdinalIgnoreCase));
                        if (col != null)
                            foreach (var r in Query(cn, "SELECT DISTINCT [" + col + "] FROM [" + t + "] WHERE [" + col + "] IS NOT NULL"))
                                basins.Add(r[0].ToString());
                    }
                    Console.WriteLine("Subbasins (" + basins.Count + "): " + string.Join(" ", basins.OrderBy(b => b.Length).ThenBy(b => b, StringComparer.Ordinal)));
                }
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("Model database " + mdb + " can't be opened here (" + ex.Message + "); nothing listed.");
            }
            return 0;
        }

        static List<object[]> Query(IDbConnection cn, string sql)
        {
            var rows = new List<object[]>();
            using (var cmd = cn.CreateCommand())
            {
                cmd.CommandText = sql;
                using (var rd = cmd.ExecuteReader())
                    while (rd.Read())
                    {
                        var v = new object[rd.FieldCount];
                        rd.GetValues(v);
                        rows.Add(v);
                    }
            }
            return rows;
        }
    }
}
