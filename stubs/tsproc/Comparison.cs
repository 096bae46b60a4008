// Part of the stand-in for tsproc64.exe: the statistics of a SERIES_COMPARE block (a c_table).
//
// With n pairs of simulated s(i) and observed o(i), mean observed m, and the exponent j of the block:
//   Bias                       sum(s - o) / n
//   Relative bias              sum(s - o) / sum(o)
//   Standard error             sqrt( sum((s - o)^2) / (n - 1) )
//   Relative standard error    standard error / sd(o), sd(o) = sqrt( sum((o - m)^2) / (n - 1) )
//   Nash-Sutcliffe coefficient 1 - sum((s - o)^2) / sum((o - m)^2)
//   Coefficient of efficiency  1 - sum(|s - o|^j) / sum(|o - m|^j)
//   Index of agreement         1 - sum(|s - o|^j) / sum( (|s - m| + |o - m|)^j )
// A statistic that can't be worked out (no terms, a zero divisor) is NaN.
using System;
using System.Collections.Generic;
using System.Linq;

namespace TsprocStandIn
{
    class Comparison
    {
        public string Name, Sim, Obs;
        public DateTime From, To;
        public double Exponent;
        public int Count;
        // Label and value of each statistic the block asked for, in the order above.
        public List<KeyValuePair<string, double>> Stats = new List<KeyValuePair<string, double>>();

        public Comparison(string name, string sim, string obs, DateTime from, DateTime to, double exponent,
                          List<double> s, List<double> o, HashSet<string> wanted)
        {
            Name = name; Sim = sim; Obs = obs; From = from; To = to; Exponent = exponent; Count = s.Count;
            int n = s.Count;
            double m = n > 0 ? o.Average() : double.NaN;
            double sumDiff = 0, sumObs = 0, sse = 0, sso = 0, sej = 0, soj = 0, sagj = 0;
            for (int i = 0; i < n; i++)
            {
                double d = s[i] - o[i];
                sumDiff += d;
                sumObs += o[i];
                sse += d * d;
                sso += (o[i] - m) * (o[i] - m);
                sej += Math.Pow(Math.Abs(d), exponent);
                soj += Math.Pow(Math.Abs(o[i] - m), exponent);
                sagj += Math.Pow(Math.Abs(s[i] - m) + Math.Abs(o[i] - m), exponent);
            }
            double se = n > 1 ? Math.Sqrt(sse / (n - 1)) : double.NaN;
            double sdo = n > 1 ? Math.Sqrt(sso / (n - 1)) : double.NaN;
            Put(wanted, "BIAS", "Bias", Div(sumDiff, n));
            Put(wanted, "RELATIVE_BIAS", "Relative bias", Div(sumDiff, sumObs));
            Put(wanted, "STANDARD_ERROR", "Standard error", se);
            Put(wanted, "RELATIVE_STANDARD_ERROR", "Relative standard error", Div(se, sdo));
            Put(wanted, "NASH_SUTCLIFFE", "Nash-Sutcliffe coefficient", 1 - Div(sse, sso));
            Put(wanted, "COEFFICIENT_OF_EFFICIENCY", "Coefficient of efficiency", 1 - Div(sej, soj));
            Put(wanted, "INDEX_OF_AGREEMENT", "Index of agreement", 1 - Div(sej, sagj));
        }

        void Put(HashSet<string> wanted, string key, string label, double v)
        {
            if (wanted.Contains(key)) Stats.Add(new KeyValuePair<string, double>(label, v));
        }

        static double Div(double a, double b)
        {
            return b == 0 || double.IsNaN(b) ? double.NaN : a / b;
        }
    }
}
