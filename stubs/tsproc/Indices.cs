// Part of the stand-in for tsproc64.exe: the hydrologic indices of a HYDROLOGIC_INDICES block (a g_table).
//
// 163 indices of daily flow, in the usual families: magnitude of average (MA), low (ML) and high (MH) flows,
// frequency of low (FL) and high (FH) pulses, duration of low (DL) and high (DH) flows, timing (TA, TL, TH) and
// rate of change (RA). Left out of the usual 171: MA41, ML22 and MH20 (they need the drainage area, which the block
// does not give) and FH11, DH22, DH23, DH24 and TA3 (flood events above the 1.67-year flood), so that the table has
// the 163 lines the plug-in reads (clsTSPROC.Read_HydrologicIndices).
// Conventions: the terms are taken as daily values in order; years are calendar years; "percentile p" is the
// linear-interpolation percentile of the sorted values (position (n-1)p); the "x% exceedance flow" is
// percentile 1-x; "median" alone is the median of all daily flows; CV is 100 sd / mean with the n-1 sd; an event
// above (below) a threshold is a run of consecutive terms above (below) it, counted in the year it starts;
// logs skip zero flows; NaN values (e.g. the CV of a one-day year) are left out of means across years. An index
// that can't be worked out (no terms, a zero divisor) is NaN.
using System;
using System.Collections.Generic;
using System.Linq;

namespace TsprocStandIn
{
    class Indices
    {
        public class Row { public string Code, Description; public double Value; }

        public string Name, SeriesName;
        public int Terms;
        public List<Row> Rows = new List<Row>();

        static readonly string[] MonthNames = { "January", "February", "March", "April", "May", "June", "July",
                                                "August", "September", "October", "November", "December" };
        static readonly int[] Days = { 1, 3, 7, 30, 90 };

        double[] q;
        DateTime[] t;
        int[] years;
        // Per calendar year: its daily flows and their dates.
        List<double[]> yq = new List<double[]>();
        List<DateTime[]> yt = new List<DateTime[]>();

        void Add(string code, string description, double value)
        {
            Rows.Add(new Row { Code = code, Description = description, Value = value });
        }

        public Indices(string name, string seriesName, List<DateTime> dates, List<double> values)
        {
            Name = name; SeriesName = seriesName; Terms = values.Count;
            q = values.ToArray();
            t = dates.ToArray();
            years = t.Select(d => d.Year).Distinct().OrderBy(y => y).ToArray();
            foreach (int y in years)
            {
                var idx = Enumerable.Range(0, q.Length).Where(i => t[i].Year == y).ToArray();
                yq.Add(idx.Select(i => q[i]).ToArray());
                yt.Add(idx.Select(i => t[i]).ToArray());
            }
            Magnitude();
            FrequencyAndDuration();
            TimingAndRate();
        }

        // ---- helpers ----
        static double Div(double a, double b) { return b == 0 || double.IsNaN(b) ? double.NaN : a / b; }
        // Values that are NaN themselves (e.g. a one-day year's CV) are left out of means, spreads and percentiles.
        static double[] Defined(IEnumerable<double> x) { return x.Where(v => !double.IsNaN(v)).ToArray(); }
        static double Mean(IEnumerable<double> x) { var a = Defined(x); return a.Length == 0 ? double.NaN : a.Average(); }
        static double Sd(IEnumerable<double> x)
        {
            var a = Defined(x);
            if (a.Length < 2) return double.NaN;
            double m = a.Average();
            return Math.Sqrt(a.Sum(v => (v - m) * (v - m)) / (a.Length - 1));
        }
        static double Cv(IEnumerable<double> x) { var a = Defined(x); return 100 * Div(Sd(a), Mean(a)); }
        static double Pct(IEnumerable<double> x, double p)
        {
            var a = Defined(x).OrderBy(v => v).ToArray();
            if (a.Length == 0) return double.NaN;
            double h = (a.Length - 1) * p;
            int lo = (int)Math.Floor(h);
            return lo + 1 < a.Length ? a[lo] + (h - lo) * (a[lo + 1] - a[lo]) : a[lo];
        }
        static double Median(IEnumerable<double> x) { return Pct(x, 0.5); }
        static double Skew(double[] x)
        {
            var a = Defined(x);
            int n = a.Length;
            if (n < 3) return double.NaN;
            double m = a.Average(), s = Sd(a);
            return (double)n / ((n - 1) * (n - 2)) * a.Sum(v => Math.Pow(Div(v - m, s), 3));
        }

        // Runs of consecutive terms above (high) or below (low) a threshold: start index and length.
        List<int[]> Events(double thr, bool high)
        {
            var ev = new List<int[]>();
            for (int i = 0; i < q.Length; i++)
            {
                bool inside = high ? q[i] > thr : q[i] < thr;
                if (!inside) continue;
                if (i > 0 && ev.Count > 0 && ev[ev.Count - 1][0] + ev[ev.Count - 1][1] == i) ev[ev.Count - 1][1]++;
                else ev.Add(new[] { i, 1 });
            }
            return ev;
        }
        double[] EventsPerYear(List<int[]> ev) { return years.Select(y => (double)ev.Count(e => t[e[0]].Year == y)).ToArray(); }
        double EventsOverYears(List<int[]> ev) { return Div(ev.Count, years.Length); }
        double MeanDuration(List<int[]> ev) { return Mean(ev.Select(e => (double)e[1])); }
        double MeanVolume(List<int[]> ev, double thr)
        {
            return Div(ev.Sum(e => Enumerable.Range(e[0], e[1]).Sum(i => q[i] - thr)), ev.Count);
        }
        double MeanPeak(List<int[]> ev) { return Mean(ev.Select(e => Enumerable.Range(e[0], e[1]).Max(i => q[i]))); }

        // Per year: the lowest (highest) mean of k consecutive days; years shorter than k are left out.
        double[] MovingExtreme(int k, bool max)
        {
            var r = new List<double>();
            foreach (var a in yq)
            {
                if (a.Length < k) continue;
                double sum = a.Take(k).Sum(), best = sum;
                for (int i = k; i < a.Length; i++)
                {
                    sum += a[i] - a[i - k];
                    best = max ? Math.Max(best, sum) : Math.Min(best, sum);
                }
                r.Add(best / k);
            }
            return r.ToArray();
        }

        // Day of the year 1..365 (29 February counts as 28 February).
        static int Day365(DateTime d)
        {
            int doy = d.DayOfYear;
            return DateTime.IsLeapYear(d.Year) && d.Month > 2 ? doy - 1 : (d.Month == 2 && d.Day == 29 ? 59 : doy);
        }

        // Mean day of the year of each year's first extreme, averaged on the circle, and the CV of those days.
        double[] TimingOfExtreme(bool max)
        {
            var days = new List<double>();
            for (int k = 0; k < yq.Count; k++)
            {
                double ext = max ? yq[k].Max() : yq[k].Min();
                days.Add(yt[k][Array.IndexOf(yq[k], ext)].DayOfYear);
            }
            double sx = days.Sum(d => Math.Cos(2 * Math.PI * d / 365.25)), sy = days.Sum(d => Math.Sin(2 * Math.PI * d / 365.25));
            double mean = double.NaN;
            if (days.Count > 0 && Math.Sqrt(sx * sx + sy * sy) > 1e-9)
            {
                double ang = Math.Atan2(sy, sx);
                if (ang <= 0) ang += 2 * Math.PI;
                mean = ang * 365.25 / (2 * Math.PI);
            }
            return new[] { mean, Cv(days) };
        }

        // Longest run of days of the year (1..365) on which no year had a day in the set, as a share of the year.
        double LongestFreeShare(Func<int, bool> inSet)
        {
            var hit = new bool[366];
            for (int i = 0; i < q.Length; i++)
                if (inSet(i)) hit[Day365(t[i])] = true;
            int best = 0, run = 0;
            for (int d = 1; d <= 365; d++) { run = hit[d] ? 0 : run + 1; best = Math.Max(best, run); }
            return q.Length == 0 ? double.NaN : best / 365.0;
        }

        // ---- magnitude ----
        void Magnitude()
        {
            double mean = Mean(q), med = Median(q);
            double p10 = Pct(q, .1), p20 = Pct(q, .2), p25 = Pct(q, .25), p75 = Pct(q, .75), p80 = Pct(q, .8), p90 = Pct(q, .9);
            var logs = q.Where(v => v > 0).Select(v => Math.Log10(v)).ToArray();
            var logPct = Enumerable.Range(1, 19).Select(k => Pct(logs, k * 0.05)).ToArray();

            // Monthly means, minima and maxima of each year and month that has terms.
            var ym = Enumerable.Range(0, q.Length).GroupBy(i => new { t[i].Year, t[i].Month })
                .Select(g => new { g.Key.Month, Mean = g.Average(i => q[i]), Min = g.Min(i => q[i]), Max = g.Max(i => q[i]) }).ToList();
            var monthlyMeans = ym.Select(m => m.Mean).ToArray();
            var annualMeans = yq.Select(a => a.Average()).ToArray();
            var annualMins = yq.Select(a => a.Min()).ToArray();
            var annualMaxs = yq.Select(a => a.Max()).ToArray();
            var annualMeds = yq.Select(a => Median(a)).ToArray();

            Add("MA1", "Mean of the daily flows", mean);
            Add("MA2", "Median of the daily flows", med);
            Add("MA3", "Mean of the yearly CV (%) of daily flows", Mean(yq.Select(a => Cv(a))));
            Add("MA4", "CV (%) of the 5th to 95th percentiles of log10 daily flows", Cv(logPct));
            Add("MA5", "Skewness of daily flows: mean / median", Div(mean, med));
            Add("MA6", "Range of daily flows: 10% / 90% exceedance flow", Div(p90, p10));
            Add("MA7", "Range of daily flows: 20% / 80% exceedance flow", Div(p80, p20));
            Add("MA8", "Range of daily flows: 25% / 75% exceedance flow", Div(p75, p25));
            Add("MA9", "Spread of daily flows: (10% - 90% exceedance flow) / median", Div(p90 - p10, med));
            Add("MA10", "Spread of daily flows: (20% - 80% exceedance flow) / median", Div(p80 - p20, med));
            Add("MA11", "Spread of daily flows: (25% - 75% exceedance flow) / median", Div(p75 - p25, med));
            for (int m = 1; m <= 12; m++)
                Add("MA" + (11 + m), "Mean " + MonthNames[m - 1] + " flow", Mean(Enumerable.Range(0, q.Length).Where(i => t[i].Month == m).Select(i => q[i])));
            for (int m = 1; m <= 12; m++)
                Add("MA" + (23 + m), "CV (%) of the " + MonthNames[m - 1] + " mean flows of the years", Cv(ym.Where(x => x.Month == m).Select(x => x.Mean)));
            double mmMed = Median(monthlyMeans);
            Add("MA36", "Range of monthly mean flows: (max - min) / median", Div(monthlyMeans.DefaultIfEmpty(double.NaN).Max() - monthlyMeans.DefaultIfEmpty(double.NaN).Min(), mmMed));
            Add("MA37", "Spread of monthly mean flows: (75th - 25th percentile) / median", Div(Pct(monthlyMeans, .75) - Pct(monthlyMeans, .25), mmMed));
            Add("MA38", "Spread of monthly mean flows: (90th - 10th percentile) / median", Div(Pct(monthlyMeans, .9) - Pct(monthlyMeans, .1), mmMed));
            Add("MA39", "CV (%) of monthly mean flows", Cv(monthlyMeans));
            Add("MA40", "Skewness of monthly mean flows: (mean - median) / median", Div(Mean(monthlyMeans) - mmMed, mmMed));
            double amMed = Median(annualMeans);
            Add("MA42", "Range of annual mean flows: (max - min) / median", Div(annualMeans.DefaultIfEmpty(double.NaN).Max() - annualMeans.DefaultIfEmpty(double.NaN).Min(), amMed));
            Add("MA43", "Spread of annual mean flows: (75th - 25th percentile) / median", Div(Pct(annualMeans, .75) - Pct(annualMeans, .25), amMed));
            Add("MA44", "Spread of annual mean flows: (90th - 10th percentile) / median", Div(Pct(annualMeans, .9) - Pct(annualMeans, .1), amMed));
            Add("MA45", "Skewness of annual mean flows: (mean - median) / median", Div(Mean(annualMeans) - amMed, amMed));

            for (int m = 1; m <= 12; m++)
                Add("ML" + m, "Mean of the yearly minimum " + MonthNames[m - 1] + " flows", Mean(ym.Where(x => x.Month == m).Select(x => x.Min)));
            Add("ML13", "CV (%) of monthly minimum flows", Cv(ym.Select(x => x.Min)));
            var minByMed = annualMins.Select((v, k) => Div(v, annualMeds[k])).ToArray();
            var minByMean = annualMins.Select((v, k) => Div(v, annualMeans[k])).ToArray();
            Add("ML14", "Mean of yearly (minimum flow / median flow)", Mean(minByMed));
            Add("ML15", "Low flow index: mean of yearly (minimum flow / mean flow)", Mean(minByMean));
            Add("ML16", "Median of yearly (minimum flow / median flow)", Median(minByMed));
            var sevenByMean = new List<double>();
            for (int k = 0; k < yq.Count; k++)
                if (yq[k].Length >= 7) sevenByMean.Add(Div(MovingMin(yq[k], 7), annualMeans[k]));
            Add("ML17", "Base flow: mean of yearly (7-day minimum flow / mean flow)", Mean(sevenByMean));
            Add("ML18", "CV (%) of yearly (7-day minimum flow / mean flow)", Cv(sevenByMean));
            Add("ML19", "Base flow: mean of yearly (minimum flow / mean flow) x 100", 100 * Mean(minByMean));
            Add("ML20", "Base flow index from 5-day block minima: base flow / total flow", BlockBaseFlowIndex());
            Add("ML21", "CV (%) of annual minimum flows", Cv(annualMins));

            for (int m = 1; m <= 12; m++)
                Add("MH" + m, "Mean of the yearly maximum " + MonthNames[m - 1] + " flows", Mean(ym.Where(x => x.Month == m).Select(x => x.Max)));
            Add("MH13", "CV (%) of monthly maximum flows", Cv(ym.Select(x => x.Max)));
            Add("MH14", "Median of yearly (maximum flow / median flow)", Median(annualMaxs.Select((v, k) => Div(v, annualMeds[k]))));
            Add("MH15", "High flow index: 1% exceedance flow / median", Div(Pct(q, .99), med));
            Add("MH16", "High flow index: 10% exceedance flow / median", Div(p90, med));
            Add("MH17", "High flow index: 25% exceedance flow / median", Div(p75, med));
            var logMax = annualMaxs.Where(v => v > 0).Select(v => Math.Log10(v)).ToArray();
            Add("MH18", "CV (%) of log10 annual maximum flows", Cv(logMax));
            Add("MH19", "Skewness of log10 annual maximum flows", Skew(logMax));
            double[] mult = { 1, 3, 7 };
            string[] above = { "the median", "3 x median", "7 x median" };
            for (int k = 0; k < 3; k++)
                Add("MH" + (21 + k), "Mean volume above " + above[k] + " per event / median", Div(MeanVolume(Events(mult[k] * med, true), mult[k] * med), med));
            for (int k = 0; k < 3; k++)
                Add("MH" + (24 + k), "Mean peak of events above " + above[k] + " / median", Div(MeanPeak(Events(mult[k] * med, true)), med));
            Add("MH27", "Mean peak of events above the 75th percentile / median", Div(MeanPeak(Events(p75, true)), med));
        }

        static double MovingMin(double[] a, int k)
        {
            double sum = a.Take(k).Sum(), best = sum;
            for (int i = k; i < a.Length; i++) { sum += a[i] - a[i - k]; best = Math.Min(best, sum); }
            return best / k;
        }

        // Minima of consecutive 5-term blocks; a block minimum is a turning point when 0.9 times it is below the
        // minima of both neighbouring blocks. Base flow runs straight between turning points (never above the
        // flow); the index is total base flow / total flow from the first to the last turning point.
        double BlockBaseFlowIndex()
        {
            int nb = q.Length / 5;
            var pos = new List<int>();
            var min = new List<double>();
            for (int b = 0; b < nb; b++)
            {
                int at = b * 5;
                for (int i = b * 5; i < b * 5 + 5; i++) if (q[i] < q[at]) at = i;
                pos.Add(at); min.Add(q[at]);
            }
            var tp = new List<int>();
            for (int b = 1; b < nb - 1; b++)
                if (0.9 * min[b] < min[b - 1] && 0.9 * min[b] < min[b + 1]) tp.Add(b);
            if (tp.Count < 2) return double.NaN;
            double baseSum = 0, flowSum = 0;
            for (int k = 0; k + 1 < tp.Count; k++)
            {
                int i0 = pos[tp[k]], i1 = pos[tp[k + 1]];
                for (int i = i0; i < i1 || (k + 2 == tp.Count && i == i1); i++)
                {
                    double bf = min[tp[k]] + (min[tp[k + 1]] - min[tp[k]]) * (i - i0) / (double)(i1 - i0);
                    baseSum += Math.Min(bf, q[i]);
                    flowSum += q[i];
                }
            }
            return Div(baseSum, flowSum);
        }

        // ---- frequency and duration ----
        void FrequencyAndDuration()
        {
            double mean = Mean(q), med = Median(q), p25 = Pct(q, .25), p75 = Pct(q, .75);
            var low25 = Events(p25, false);
            var fl = EventsPerYear(low25);
            Add("FL1", "Low pulse count: mean yearly events below the 25th percentile", Mean(fl));
            Add("FL2", "CV (%) of the yearly low pulse counts", Cv(fl));
            Add("FL3", "Events per year below 5% of the mean flow", EventsOverYears(Events(0.05 * mean, false)));

            var high75 = Events(p75, true);
            var fh = EventsPerYear(high75);
            Add("FH1", "High pulse count: mean yearly events above the 75th percentile", Mean(fh));
            Add("FH2", "CV (%) of the yearly high pulse counts", Cv(fh));
            Add("FH3", "Mean yearly number of days above 3 x median", Mean(yq.Select(a => (double)a.Count(v => v > 3 * med))));
            Add("FH4", "Mean yearly number of days above 7 x median", Mean(yq.Select(a => (double)a.Count(v => v > 7 * med))));
            Add("FH5", "Events per year above the median", EventsOverYears(Events(med, true)));
            Add("FH6", "Events per year above 3 x median", EventsOverYears(Events(3 * med, true)));
            Add("FH7", "Events per year above 7 x median", EventsOverYears(Events(7 * med, true)));
            Add("FH8", "Events per year above the 25% exceedance flow", EventsOverYears(high75));
            Add("FH9", "Events per year above the 75% exceedance flow", EventsOverYears(Events(p25, true)));
            Add("FH10", "Events per year above the median of the annual minimum flows", EventsOverYears(Events(Median(yq.Select(a => a.Min())), true)));

            var minK = Days.Select(k => MovingExtreme(k, false)).ToArray();
            for (int k = 0; k < 5; k++) Add("DL" + (1 + k), "Mean annual minimum " + Days[k] + "-day mean flow", Mean(minK[k]));
            for (int k = 0; k < 5; k++) Add("DL" + (6 + k), "CV (%) of the annual minimum " + Days[k] + "-day mean flows", Cv(minK[k]));
            Add("DL11", "Mean annual minimum 1-day flow / median", Div(Mean(minK[0]), med));
            Add("DL12", "Mean annual minimum 7-day mean flow / median", Div(Mean(minK[2]), med));
            Add("DL13", "Mean annual minimum 30-day mean flow / median", Div(Mean(minK[3]), med));
            Add("DL14", "Low exceedance flow: 75% exceedance flow / median", Div(p25, med));
            Add("DL15", "Low exceedance flow: 90% exceedance flow / median", Div(Pct(q, .1), med));
            Add("DL16", "Median duration (days) of low pulses below the 25th percentile", Median(low25.Select(e => (double)e[1])));
            Add("DL17", "CV (%) of the low pulse durations", Cv(low25.Select(e => (double)e[1])));
            var zero = yq.Select(a => (double)a.Count(v => v == 0)).ToArray();
            Add("DL18", "Mean yearly number of zero-flow days", Mean(zero));
            Add("DL19", "CV (%) of the yearly zero-flow days", Cv(zero));
            var monthlyMeans = Enumerable.Range(0, q.Length).GroupBy(i => new { t[i].Year, t[i].Month }).Select(g => g.Average(i => q[i])).ToArray();
            Add("DL20", "Percent of months with zero mean flow", 100 * Div(monthlyMeans.Count(v => v == 0), monthlyMeans.Length));

            var maxK = Days.Select(k => MovingExtreme(k, true)).ToArray();
            for (int k = 0; k < 5; k++) Add("DH" + (1 + k), "Mean annual maximum " + Days[k] + "-day mean flow", Mean(maxK[k]));
            for (int k = 0; k < 5; k++) Add("DH" + (6 + k), "CV (%) of the annual maximum " + Days[k] + "-day mean flows", Cv(maxK[k]));
            Add("DH11", "Mean annual maximum 1-day flow / median", Div(Mean(maxK[0]), med));
            Add("DH12", "Mean annual maximum 7-day mean flow / median", Div(Mean(maxK[2]), med));
            Add("DH13", "Mean annual maximum 30-day mean flow / median", Div(Mean(maxK[3]), med));
            Add("DH14", "95th percentile of monthly mean flows / mean monthly flow", Div(Pct(monthlyMeans, .95), Mean(monthlyMeans)));
            var yearlyDur = years.Select(y => high75.Where(e => t[e[0]].Year == y).Select(e => (double)e[1]).ToArray())
                                 .Where(a => a.Length > 0).Select(a => a.Average()).ToArray();
            Add("DH15", "Median of the yearly mean durations (days) above the 75th percentile", Median(yearlyDur));
            Add("DH16", "CV (%) of the yearly mean durations above the 75th percentile", Cv(yearlyDur));
            Add("DH17", "Mean duration (days) of events above the median", MeanDuration(Events(med, true)));
            Add("DH18", "Mean duration (days) of events above 3 x median", MeanDuration(Events(3 * med, true)));
            Add("DH19", "Mean duration (days) of events above 7 x median", MeanDuration(Events(7 * med, true)));
            Add("DH20", "Mean duration (days) of events above the 75th percentile", MeanDuration(high75));
            Add("DH21", "Mean duration (days) of events above the 25th percentile", MeanDuration(Events(p25, true)));
        }

        // ---- timing and rate of change ----
        void TimingAndRate()
        {
            // Colwell's constancy and predictability: 11 flow states (log10 flow against multiples of the log10
            // mean flow; zero flows in the lowest) by 365 days of the year.
            double logMean = Math.Log10(Mean(q));
            var bounds = new[] { .1, .25, .5, .75, 1, 1.25, 1.5, 1.75, 2, 2.25 }.Select(c => c * logMean).OrderBy(v => v).ToArray();
            var n = new double[11, 366];
            for (int i = 0; i < q.Length; i++)
            {
                int state = q[i] > 0 ? bounds.Count(b => Math.Log10(q[i]) > b) : 0;
                n[state, Day365(t[i])]++;
            }
            double z = q.Length, hx = 0, hy = 0, hxy = 0;
            for (int d = 1; d <= 365; d++)
            {
                double col = 0;
                for (int s = 0; s < 11; s++) { col += n[s, d]; if (n[s, d] > 0) hxy -= n[s, d] / z * Math.Log(n[s, d] / z); }
                if (col > 0) hx -= col / z * Math.Log(col / z);
            }
            for (int s = 0; s < 11; s++)
            {
                double row = 0;
                for (int d = 1; d <= 365; d++) row += n[s, d];
                if (row > 0) hy -= row / z * Math.Log(row / z);
            }
            double constancy = z == 0 || double.IsNaN(logMean) ? double.NaN : 1 - hy / Math.Log(11);
            Add("TA1", "Constancy of daily flows (Colwell)", constancy);
            Add("TA2", "Predictability of daily flows (Colwell): constancy + contingency", constancy + (hx + hy - hxy) / Math.Log(11));

            var low = TimingOfExtreme(false);
            Add("TL1", "Mean day of the year of the annual minimum", low[0]);
            Add("TL2", "CV (%) of the day of the year of the annual minimum", low[1]);
            // The 5-year low flow: the 20th percentile of the annual minima.
            double low5 = Pct(yq.Select(a => a.Min()), 0.2);
            var seasons = new double[6];
            for (int i = 0; i < q.Length; i++) if (q[i] <= low5) seasons[(t[i].Month - 1) / 2]++;
            Add("TL3", "Largest share of the 5-year low flow days in one 2-month season", Div(seasons.Max(), seasons.Sum()));
            Add("TL4", "Longest share of the year with no 5-year low flow day in any year", LongestFreeShare(i => q[i] <= low5));
            var high = TimingOfExtreme(true);
            Add("TH1", "Mean day of the year of the annual maximum", high[0]);
            Add("TH2", "CV (%) of the day of the year of the annual maximum", high[1]);
            // The 1.67-year flood: the annual maximum exceeded in 60% of the years (40th percentile).
            double flood = Pct(yq.Select(a => a.Max()), 0.4);
            Add("TH3", "Longest share of the year with no 1.67-year flood day in any year", LongestFreeShare(i => q[i] > flood));

            var rises = new List<double>();
            var falls = new List<double>();
            var logRises = new List<double>();
            var logFalls = new List<double>();
            for (int i = 1; i < q.Length; i++)
            {
                double d = q[i] - q[i - 1];
                if (d > 0) rises.Add(d);
                if (d < 0) falls.Add(d);
                if (q[i] > 0 && q[i - 1] > 0)
                {
                    double dl = Math.Log(q[i]) - Math.Log(q[i - 1]);
                    if (dl > 0) logRises.Add(dl);
                    if (dl < 0) logFalls.Add(dl);
                }
            }
            Add("RA1", "Rise rate: mean of the positive day-to-day changes", Mean(rises));
            Add("RA2", "CV (%) of the positive day-to-day changes", Cv(rises));
            Add("RA3", "Fall rate: mean of the negative day-to-day changes", Mean(falls));
            Add("RA4", "CV (%) of the negative day-to-day changes (as magnitudes)", Cv(falls.Select(Math.Abs)));
            Add("RA5", "Share of days with a rising flow", Div(rises.Count, Math.Max(q.Length - 1, 0)));
            Add("RA6", "Median of the rises in ln flow", Median(logRises));
            Add("RA7", "Median of the falls in ln flow", Median(logFalls));
            var rev = new List<double>();
            for (int k = 0; k < yq.Count; k++)
            {
                int count = 0, last = 0;
                for (int i = 1; i < yq[k].Length; i++)
                {
                    int sign = Math.Sign(yq[k][i] - yq[k][i - 1]);
                    if (sign == 0) continue;
                    if (last != 0 && sign != last) count++;
                    last = sign;
                }
                rev.Add(count);
            }
            Add("RA8", "Mean yearly number of reversals between rising and falling", Mean(rev));
            Add("RA9", "CV (%) of the yearly number of reversals", Cv(rev));
        }
    }
}
