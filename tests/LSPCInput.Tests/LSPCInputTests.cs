/*
 * Builds a small model input file in a fresh temp folder, reads it with clsLSPCInput, and checks
 * both the parsed values and the two copies the class writes from it. xUnit creates a new class
 * instance for each test, so each test gets its own folder and file, and Dispose removes them.
 * Each written copy is compared line by line against the input, so only the lines a test lists may
 * differ and every other line must pass through unchanged.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using LSPCInput;
using Xunit;

// One test per job of part 001: read a model input file, write its "no point source" copy and
// its "natural" copy. Each test writes its own small .inp in a temp folder.
public class LSPCInputTests : IDisposable
{
    /// <summary>
    /// A GUID in the folder name keeps instances from sharing files when tests run in parallel or
    /// are repeated.
    /// </summary>
    readonly string dir = Path.Combine(Path.GetTempPath(), "LSPCInputTests_" + Guid.NewGuid().ToString("N"));
    readonly string inp;
    readonly string[] lines;

    /// <summary>
    /// Yields n comment lines ("c"), used to pad the space between a section header and its data
    /// rows; the counts decide where the data rows fall.
    /// </summary>
    static IEnumerable<string> Blank(int n) => Enumerable.Repeat("c", n);

    public LSPCInputTests()
    {
        Directory.CreateDirectory(dir);
        inp = Path.Combine(dir, "model.inp");
        // The point-source rows list PS_B before PS_A, yet ReadsInputFile expects PointSources in
        // the order PS_A, PS_B.
        lines = new[] { "c test model", "", "c wfileid   wfilename   wparamnum   wparamid",
                "1   air1.air   2   1   2", "2   air2.air   2   1   2", "c------------------------------------------------------",
                "c30 output file path", "C:\\m\\out   C:\\m\\met",
                "c nsws   nrch    nrgroup    nlgroup    nlandp", "2   2   1   1   2",
                "c mstart   mend    deltm mostart    moend   optlevel", "1999/01/01 2000/12/31 60 2000/01/01 2000/12/31 1",
                "c subbasin   defid   nwst  wst1   wt1   wst2   wt2", "101  1  1  2  1.0", "102  1  1  1  1.0",
                "c deluid  deluname  premult  petmult", "1  Forest  1.0  1.0", "2  Urban  1.0  1.0",
                "c90  land use" }
            .Concat(Blank(11)).Concat(new[] {
                "101  1  1  1  40.000000  1.000000  2.000000", "101  2  2  1  10.000000  1.000000  2.000000",
                "102  3  1  1  60.000000  1.000000  2.000000", "102  4  2  1  5.500000  1.000000  2.000000",
                "c420 general point source" })
            .Concat(Blank(5)).Concat(new[] { "2", "c600 TMDL" })
            .Concat(Blank(11)).Concat(new[] { "2", "c660 TMDL" })
            .Concat(Blank(7)).Concat(new[] {
                "2  PS_B  102  0.000000  0.250000", "1  PS_A  101  0.000000  0.500000", "c end" })
            .ToArray();
        File.WriteAllLines(inp, lines);
    }

    public void Dispose() => Directory.Delete(dir, true);

    /// <summary>
    /// The constructor reports success only through the ref flag, so asserting it here makes a
    /// parse failure fail the test at its source.
    /// </summary>
    clsLSPCInput Read()
    {
        bool ok = false;
        var lspc = new clsLSPCInput(inp, ref ok);
        Assert.True(ok);
        return lspc;
    }

    // The copy has the input's lines except those listed (line index -> new text).
    void AssertChangedLines(string file, Dictionary<int, string> changed)
    {
        string[] outLines = File.ReadAllLines(file);
        // Equal lengths mean the writer neither added nor dropped a line.
        Assert.Equal(lines.Length, outLines.Length);
        for (int i = 0; i < lines.Length; i++)
            Assert.Equal(changed.ContainsKey(i) ? changed[i] : lines[i], outLines[i]);
    }

    /// <summary>
    /// Returns the first input line starting with the prefix, so a prefix must be long enough to
    /// skip earlier lines with the same start (e.g. "101  1  1  1  4" skips the subbasin row "101
    /// 1  1  2").
    /// </summary>
    int Row(string start) => Array.FindIndex(lines, l => l.StartsWith(start));

    [Fact]
    public void ReadsInputFile()
    {
        var lspc = Read();
        // The from-date comes from mostart (2000/01/01), not from mstart (1999/01/01).
        Assert.Equal(new DateTime(2000, 1, 1), lspc.LSPCFromDate);
        Assert.Equal(new DateTime(2000, 12, 31), lspc.LSPCToDate);
        Assert.Equal("C:\\m\\out", lspc.LSPCOutFolder);
        Assert.Equal("C:\\m\\met", lspc.LSPCMetFolder);
        Assert.Equal(new[] { "101", "102" }, lspc.LSPCBasins);
        // The value is the wst1 column of the subbasin row: subbasin 101 has wst1 = 2, subbasin
        // 102 has wst1 = 1.
        Assert.Equal("2", lspc.DictSubbasinAir["101"]);
        Assert.Equal("1", lspc.DictSubbasinAir["102"]);
        Assert.Equal("air2.air", lspc.DictAirFile["2"]);
        Assert.Equal(2, lspc.DictAirFile.Count);
        Assert.Equal("Urban", lspc.LanduseCategories[2]);
        Assert.Equal(2, lspc.LanduseCategories.Count);
        // Areas are keyed by the subbasin as an int and then by the land-use id as a string, and
        // hold the fifth column of the land-use row.
        Assert.Equal(40f, lspc.LanduseAreas[101]["1"]);
        Assert.Equal(5.5f, lspc.LanduseAreas[102]["2"]);
        Assert.Equal(2, lspc.LanduseAreas[102].Count);
        Assert.True(lspc.WithPS);
        Assert.Equal(2, lspc.NumPointSources);
        Assert.Equal(new[] { "PS_A", "PS_B" }, lspc.PointSources);
    }

    [Fact]
    public void WritesNoPointSourceCopy()
    {
        string outFile = Path.Combine(dir, "model_NOPS.inp");
        // Only PS_B is passed: its row is rewritten tab-separated with both trailing values set to
        // 1.000000 (from 0.000000 and 0.250000). The output folder is replaced by the third
        // argument while the met folder is kept, and the PS_A row stays as in the input.
        Assert.True(Read().WriteNOPSInputFile(new List<string> { "PS_B" }, outFile, "C:\\m\\nops"));
        AssertChangedLines(outFile, new Dictionary<int, string> {
            { Row("C:\\m\\out"), "\tC:\\m\\nops\tC:\\m\\met" },
            { Row("2  PS_B"), "\t2\tPS_B\t102\t1.000000\t1.000000" } });
    }

    [Fact]
    public void WritesNaturalCopy()
    {
        var lspc = Read();
        var areas = lspc.LanduseAreas;
        // Subbasin 101 goes from 40 and 10 to 50 and 0.
        areas[101]["1"] = 50f; areas[101]["2"] = 0f;
        string outFile = Path.Combine(dir, "model_Natural.inp");
        Assert.True(lspc.WriteNaturalInputFile(new List<string> { "PS_B" }, areas, outFile, "C:\\m\\nat"));
        // All four land-use rows are rewritten tab-separated with six decimals, even the unchanged
        // 102 rows. Here the point source not in the list (PS_A) gets 1.000000 twice, while the
        // PS_B row is kept as written.
        AssertChangedLines(outFile, new Dictionary<int, string> {
            { Row("C:\\m\\out"), "\tC:\\m\\nat\tC:\\m\\met" },
            { Row("101  1  1  1  4"), "\t101\t1\t1\t1\t50.000000\t1.000000\t2.000000" },
            { Row("101  2  2  1"), "\t101\t2\t2\t1\t0.000000\t1.000000\t2.000000" },
            { Row("102  3  1  1"), "\t102\t3\t1\t1\t60.000000\t1.000000\t2.000000" },
            { Row("102  4  2  1"), "\t102\t4\t2\t1\t5.500000\t1.000000\t2.000000" },
            { Row("1  PS_A"), "\t1\tPS_A\t101\t1.000000\t1.000000" } });
    }
}
