// Stand-in for the load estimation program loadest.exe (regression of daily load on flow, time and season).
// Run in the folder that holds control.inp, whose three lines name the header, calibration and estimation files.
//  header       records, '#' lines skipped, a blank record reads as 0: title, PRTOPT, SEOPT, LDOPT,
//               [LDOPT 1 or 3: NSEAS and NSEAS season lines], MODNO, NCONST, then NCONST lines
//               "<name, columns 1-45> <conc unit 1 mg/l, 2 ug/l> <load unit 1 kg/d, 2 g/d, 3 lb/d>".
//  calibration  '#' lines, then "yyyymmdd hhmm flow conc [conc ...]" (flow in cfs).
//  estimation   '#' lines, NOBSPD, then "yyyymmdd hhmm flow".
// ln(load) is fitted by least squares to the predefined models 1-9 on centred ln(flow) (lnQ), centred decimal time
// (dtime) and sin/cos(2 pi dtime); MODNO 0 takes the model with the lowest AIC. Loads are retransformed with the
// unbiased log-normal correction (AMLE = MLE, the data having no censored values) and, for LAD, with Duan's smearing.
// Writes <name>.out (the fit) and, with PRTOPT 1, <name>.ind: 8 header lines, then per estimation record with
// flow > 0 "date time flow AMLE MLE LAD". Calibration records with flow or concentration <= 0 are left out.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

static class Program
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

    // Terms of each predefined model after the intercept: q = lnQ, q2 = lnQ^2, s/c = sin/cos(2 pi dtime), t = dtime, t2 = dtime^2.
    static readonly string[][] Models = {
        null,
        new[] { "q" }, new[] { "q", "q2" }, new[] { "q", "t" }, new[] { "q", "s", "c" }, new[] { "q", "q2", "t" },
        new[] { "q", "q2", "s", "c" }, new[] { "q", "s", "c", "t" }, new[] { "q", "q2", "s", "c", "t" },
        new[] { "q", "q2", "s", "c", "t", "t2" } };

    static int Main()
    {
        try
        {
            string[] ctl = File.ReadAllLines("control.inp").Select(l => l.Trim()).Where(l => l.Length > 0).ToArray();
            var head = Records(ctl[0], true);
            int r = 1;
            int prtopt = Int(head[r++]), seopt = Int(head[r++]), ldopt = Int(head[r++]);
            if (ldopt == 1 || ldopt == 3) r += 1 + Int(head[r]);
            int modno = Int(head[r++]);
            if (modno < 0 || modno > 9) throw new Exception("MODNO " + modno + ": only the predefined models 0-9 are available");
            int nconst = Int(head[r++]);
            var names = new string[nconst]; var cunit = new int[nconst]; var lunit = new int[nconst];
            for (int k = 0; k < nconst; k++)
            {
                string line = head[r++];
                names[k] = line.Substring(0, Math.Min(45, line.Length)).Trim();
                var f = Fields(line.Length > 45 ? line.Substring(45) : "");
                cunit[k] = f.Length > 0 ? int.Parse(f[0]) : 1;
                lunit[k] = f.Length > 1 ? int.Parse(f[1]) : 1;
            }
            var cal = Records(ctl[1], false).Select(Fields).Where(f => f.Length >= 3 + nconst).ToList();
            var estRecs = Records(ctl[2], false);
            var est = estRecs.Skip(1).Select(Fields).Where(f => f.Length >= 3).ToList();   // first record: NOBSPD

            for (int k = 0; k < nconst; k++)
            {
                // load factor: (mg/l x cfs) -> kg/d, g/d or lb/d
                double factor = 28.316846592 * 86400.0 / (lunit[k] == 1 ? 1e6 : lunit[k] == 2 ? 1e3 : 453592.37);
                if (cunit[k] == 2) factor /= 1000.0;
                var q = new List<double>(); var t = new List<double>(); var y = new List<double>();
                int skipped = 0;
                foreach (var f in cal)
                {
                    double flow = Num(f[2]), conc = Num(f[3 + k]);
                    if (double.IsNaN(conc)) continue;
                    if (!(flow > 0) || !(conc > 0)) { skipped++; continue; }
                    q.Add(Math.Log(flow)); t.Add(DecTime(f[0], f[1])); y.Add(Math.Log(conc * flow * factor));
                }
                double qc = Centre(q), tc = Centre(t);
                Fit best = null; var fits = new List<Fit>();
                for (int m = 1; m <= 9; m++)
                {
                    if (modno != 0 && m != modno) continue;
                    var fit = Fit.Make(m, q, t, y, qc, tc);
                    if (fit == null) continue;
                    fits.Add(fit);
                    if (best == null || fit.Aic < best.Aic) best = fit;
                }
                using (var o = new StreamWriter(names[k] + ".out"))
                {
                    o.WriteLine(head[0].Trim());
                    o.WriteLine("Constituent: " + names[k] + "   calibration observations: " + y.Count + "   skipped (flow or conc <= 0): " + skipped);
                    o.WriteLine("Centring: lnQ " + qc.ToString("F4", Inv) + "   dtime " + tc.ToString("F4", Inv));
                    foreach (var f in fits) o.WriteLine("Model " + f.Model + "  AIC " + f.Aic.ToString("F3", Inv) + "  s2 " + f.S2.ToString("G5", Inv));
                    if (best == null) { o.WriteLine("Too few calibration observations for model " + modno + "."); Console.Error.WriteLine("loadest: too few calibration observations for " + names[k]); return 1; }
                    o.WriteLine("Selected model " + best.Model + (modno == 0 ? " (lowest AIC)" : ""));
                    o.WriteLine("Coefficients (a0, " + string.Join(", ", Models[best.Model]) + "): " + string.Join(" ", best.B.Select(b => b.ToString("G6", Inv))));
                }
                if (prtopt != 1) continue;
                using (var w = new StreamWriter(names[k] + ".ind"))
                {
                    w.WriteLine(" " + head[0].Trim());
                    w.WriteLine(" Individual load estimates for " + names[k] + ", model " + best.Model);
                    w.WriteLine(" Load unit: " + (lunit[k] == 1 ? "kg/d" : lunit[k] == 2 ? "g/d" : "lb/d") + "   flow: cfs");
                    w.WriteLine(" AMLE and MLE: log-normal retransformation; LAD: smearing");
                    w.WriteLine(" ----------------------------------------------------------------");
                    w.WriteLine("                          Flow        AMLE         MLE         LAD");
                    w.WriteLine("     Date  Time          [cfs]        Load        Load        Load");
                    w.WriteLine(" ----------------------------------------------------------------");
                    foreach (var f in est)
                    {
                        double flow = Num(f[2]);
                        if (!(flow > 0)) continue;   // ln(flow) undefined: no estimate for the day
                        var x = best.Row(Math.Log(flow), DecTime(f[0], f[1]));
                        double mle = best.Mle(x), lad = best.Lad(x);
                        w.WriteLine(" " + f[0] + " " + f[1].PadLeft(5) + " " + E(flow) + " " + E(mle) + " " + E(mle) + " " + E(lad));
                    }
                }
            }
            return 0;
        }
        catch (Exception ex)
        {
            Console.Error.WriteLine("loadest: " + ex.Message);
            return 1;
        }
    }

    // Non-comment lines; with keepBlank a blank line stays a record (read as 0), otherwise it is dropped.
    static List<string> Records(string file, bool keepBlank) =>
        File.ReadAllLines(file).Where(l => !l.StartsWith("#") && (keepBlank || l.Trim().Length > 0)).ToList();

    static string[] Fields(string line) => line.Split(new[] { ' ', '\t', ',' }, StringSplitOptions.RemoveEmptyEntries);

    static int Int(string rec)
    {
        var f = Fields(rec.Length > 5 ? rec.Substring(0, 5) : rec);
        return f.Length == 0 ? 0 : int.Parse(f[0], Inv);
    }

    static double Num(string s)
    {
        double v;
        if (double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, out v)) return v;
        return double.TryParse(s, NumberStyles.Float, Inv, out v) ? v : double.NaN;
    }

    static string E(double v) => v.ToString("0.0000E+00", Inv).PadLeft(11);

    // yyyymmdd and hhmm as decimal years
    static double DecTime(string date, string time)
    {
        var d = DateTime.ParseExact(date, "yyyyMMdd", Inv);
        int hhmm = int.Parse(time, Inv);
        double day = d.DayOfYear - 1 + (hhmm / 100 + hhmm % 100 / 60.0) / 24.0;
        return d.Year + day / (DateTime.IsLeapYear(d.Year) ? 366.0 : 365.0);
    }

    // centre that keeps a variable and its square nearly uncorrelated: mean + sum(d^3) / (2 sum(d^2))
    static double Centre(List<double> v)
    {
        if (v.Count == 0) return 0;
        double mean = v.Average(), s2 = v.Sum(x => (x - mean) * (x - mean)), s3 = v.Sum(x => Math.Pow(x - mean, 3));
        return s2 > 0 ? mean + s3 / (2 * s2) : mean;
    }

    class Fit
    {
        public int Model; public double[] B, BLad; public double[,] XtXi; public double S2, Aic, Smear; public int N;
        double qc, tc;

        public double[] Row(double lnq, double dt)
        {
            double a = lnq - qc, u = dt - tc;
            var x = new List<double> { 1 };
            foreach (var term in Models[Model])
                switch (term)
                {
                    case "q": x.Add(a); break;
                    case "q2": x.Add(a * a); break;
                    case "s": x.Add(Math.Sin(2 * Math.PI * dt)); break;
                    case "c": x.Add(Math.Cos(2 * Math.PI * dt)); break;
                    case "t": x.Add(u); break;
                    case "t2": x.Add(u * u); break;
                }
            return x.ToArray();
        }

        public static Fit Make(int model, List<double> q, List<double> t, List<double> y, double qc, double tc)
        {
            var f = new Fit { Model = model, qc = qc, tc = tc, N = y.Count };
            int p = Models[model].Length + 1, n = y.Count;
            if (n <= p) return null;
            var X = Enumerable.Range(0, n).Select(i => f.Row(q[i], t[i])).ToArray();
            f.XtXi = Inverse(XtWX(X, null));
            if (f.XtXi == null) return null;
            f.B = Solve(f.XtXi, X, y, null);
            double rss = Enumerable.Range(0, n).Sum(i => Math.Pow(y[i] - Dot(X[i], f.B), 2));
            f.S2 = rss / (n - p);
            f.Aic = n * Math.Log(2 * Math.PI * Math.Max(rss / n, 1e-300)) + n + 2 * p;
            // least absolute deviation by iteratively reweighted least squares
            f.BLad = f.B;
            for (int it = 0; it < 100; it++)
            {
                var w = Enumerable.Range(0, n).Select(i => 1.0 / Math.Max(Math.Abs(y[i] - Dot(X[i], f.BLad)), 1e-8)).ToArray();
                var inv = Inverse(XtWX(X, w));
                if (inv == null) break;
                f.BLad = Solve(inv, X, y, w);
            }
            f.Smear = Enumerable.Range(0, n).Average(i => Math.Exp(y[i] - Dot(X[i], f.BLad)));
            return f;
        }

        // exp(x b) times the unbiased estimate of exp((1 - V) sigma^2 / 2) from s2 with m = n - p degrees of freedom:
        // sum over k of (c s2 m)^k / (k! m (m + 2) ... (m + 2k - 2)), c = (1 - V) / 2, V = x (X'X)^-1 x'.
        public double Mle(double[] x)
        {
            int p = B.Length, m = N - p;
            double v = 0;
            for (int i = 0; i < p; i++) for (int j = 0; j < p; j++) v += x[i] * XtXi[i, j] * x[j];
            double z = (1 - v) / 2 * S2 * m, term = 1, sum = 1;
            for (int k = 1; k < 200 && Math.Abs(term) > 1e-15 * Math.Abs(sum); k++)
            {
                term *= z / (k * (m + 2.0 * (k - 1)));
                sum += term;
            }
            return Math.Exp(Dot(x, B)) * sum;
        }

        public double Lad(double[] x) => Math.Exp(Dot(x, BLad)) * Smear;
    }

    static double Dot(double[] a, double[] b) { double s = 0; for (int i = 0; i < a.Length; i++) s += a[i] * b[i]; return s; }

    static double[,] XtWX(double[][] X, double[] w)
    {
        int p = X[0].Length; var a = new double[p, p];
        for (int k = 0; k < X.Length; k++)
            for (int i = 0; i < p; i++) for (int j = 0; j < p; j++) a[i, j] += X[k][i] * X[k][j] * (w == null ? 1 : w[k]);
        return a;
    }

    static double[] Solve(double[,] inv, double[][] X, List<double> y, double[] w)
    {
        int p = X[0].Length; var xty = new double[p]; var b = new double[p];
        for (int k = 0; k < X.Length; k++) for (int i = 0; i < p; i++) xty[i] += X[k][i] * y[k] * (w == null ? 1 : w[k]);
        for (int i = 0; i < p; i++) for (int j = 0; j < p; j++) b[i] += inv[i, j] * xty[j];
        return b;
    }

    // Gauss-Jordan with partial pivoting; null when singular
    static double[,] Inverse(double[,] a)
    {
        int p = a.GetLength(0); var m = (double[,])a.Clone(); var inv = new double[p, p];
        for (int i = 0; i < p; i++) inv[i, i] = 1;
        for (int c = 0; c < p; c++)
        {
            int piv = c;
            for (int r = c + 1; r < p; r++) if (Math.Abs(m[r, c]) > Math.Abs(m[piv, c])) piv = r;
            if (Math.Abs(m[piv, c]) < 1e-12) return null;
            for (int j = 0; j < p; j++) { var t1 = m[c, j]; m[c, j] = m[piv, j]; m[piv, j] = t1; var t2 = inv[c, j]; inv[c, j] = inv[piv, j]; inv[piv, j] = t2; }
            double d = m[c, c];
            for (int j = 0; j < p; j++) { m[c, j] /= d; inv[c, j] /= d; }
            for (int r = 0; r < p; r++)
            {
                if (r == c) continue;
                double f = m[r, c];
                if (f == 0) continue;
                for (int j = 0; j < p; j++) { m[r, j] -= f * m[c, j]; inv[r, j] -= f * inv[c, j]; }
            }
        }
        return inv;
    }
}
