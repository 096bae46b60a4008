/*
 * Integration tests run the built LSPCnwmClient.exe against a local NWMService.exe process
 * listening on loopback. ServiceFixture is shared by all tests in the class: it writes hourly flow
 * CSVs for reaches 123 and 124, starts Xvfb and evilwm so the client's form can be activated,
 * starts the service, and counts the "request" lines the service prints. Each test installs a
 * private copy of the client with its config pointed at the service port, writes nwm.ini, and runs
 * the client. It then checks the cache files left in cache/nwm and the change in the request
 * count. Every process started through Start is killed on disposal, in reverse start order.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Xunit;

namespace LSPCnwmClient.Tests
{
    /// <summary>
    /// Starts, for all tests: a display of its own (Xvfb) with a window manager (evilwm: the client
    /// works in Form.Activated, which Mono raises only when a window manager activates the window),
    /// and the service stand-in on a free loopback port, serving two years of hourly flows for reaches 123 and 124.
    /// </summary>
    public class ServiceFixture : IDisposable
    {
        /// <summary>
        /// Root holds the flow files and each test's install folder; a GUID keeps separate runs
        /// apart.
        /// </summary>
        public readonly string Root = Path.Combine(Path.GetTempPath(), "nwmtest" + Guid.NewGuid().ToString("N"));
        public readonly string OutDir;
        public string Display;
        public int Port;
        /// <summary>
        /// Incremented from the output-event thread with Interlocked and read through VolatileRead
        /// in Requests.
        /// </summary>
        int requests;
        readonly List<Process> started = new List<Process>();

        public ServiceFixture()
        {
            string dir = AppDomain.CurrentDomain.BaseDirectory;
            // Climbs parent folders from the test binary directory until one contains the built
            // client under out/Plugins/LSPC; OutDir is that folder's out subfolder.
            while (!File.Exists(Path.Combine(dir, "out", "Plugins", "LSPC", "LSPCnwmClient.exe")))
                dir = Path.GetDirectoryName(dir.TrimEnd('/'));
            OutDir = Path.Combine(dir, "out");

            string flows = Path.Combine(Root, "flows");
            Directory.CreateDirectory(flows);
            foreach (string reach in new[] { "123", "124" })
                using (StreamWriter w = new StreamWriter(Path.Combine(flows, reach + ".csv")))
                {
                    w.WriteLine("time,flow_cms");
                    // Hourly rows run from 2000-01-01 00:00 through 2001-12-31 23:00, giving (366
                    // + 365) × 24 = 17544 rows per reach. For reach 124, hours where Missing is
                    // true are written as -9999.
                    for (DateTime t = new DateTime(2000, 1, 1); t.Year < 2002; t = t.AddHours(1))
                        w.WriteLine(t.ToString("yyyy-MM-dd HH:mm", CultureInfo.InvariantCulture) + "," + (reach == "124" && Missing(t)
                            ? "-9999" : Flow(t).ToString(CultureInfo.InvariantCulture)));
                }

            // With -displayfd 1, Xvfb prints the display number it picked on standard output, and
            // the next line reads it, so no fixed display number is needed.
            Process xvfb = Start("Xvfb", "-displayfd 1 -screen 0 1024x768x24 -nolisten tcp");
            Display = ":" + xvfb.StandardOutput.ReadLine().Trim();
            // Started after Display is set, so the window manager gets DISPLAY through Start; the
            // sleep gives it time to connect before any client window appears.
            Start("evilwm", "");
            Thread.Sleep(1000);

            // Binding port 0 lets the system pick a free port; the listener is stopped again so
            // the service can bind that port.
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            Port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            Process svc = Start("mono", "\"" + Path.Combine(OutDir, "NWMService.exe") + "\" " + Port + " \"" + flows + "\"");
            ManualResetEvent listening = new ManualResetEvent(false);
            // The handler sets the event on the "listening" line and counts each "request " line;
            // the constructor then waits up to 30 s for the event.
            svc.OutputDataReceived += (s, e) =>
            {
                if (e.Data == null) return;
                if (e.Data.StartsWith("listening")) listening.Set();
                if (e.Data.StartsWith("request ")) Interlocked.Increment(ref requests);
            };
            svc.BeginOutputReadLine();
            Assert.True(listening.WaitOne(30000), "service stand-in did not start");
        }

        /// <summary>The hourly flow (m3/s) the stand-in serves for reach 123.</summary>
        public static double Flow(DateTime t)
        {
            // Example: 2000-07-01 05:00 has Hour 5 and DayOfYear 183, giving 1 + 0.5 + 1.83 =
            // 3.33.
            return Math.Round(1 + t.Hour * 0.1 + t.DayOfYear * 0.01, 3);
        }

        /// <summary>The hours that reach 124 serves as -9999: the morning of 1 Dec 2000 and all of 2 Dec.</summary>
        public static bool Missing(DateTime t)
        {
            // Covers hours 0–11 of 2000-12-01 and all 24 hours of 2000-12-02.
            return t.Date == new DateTime(2000, 12, 2) || (t.Date == new DateTime(2000, 12, 1) && t.Hour < 12);
        }

        public int Requests { get { return Thread.VolatileRead(ref requests); } }

        public Process Start(string file, string args)
        {
            ProcessStartInfo si = new ProcessStartInfo(file, args);
            si.UseShellExecute = false;
            si.RedirectStandardOutput = true;
            // Display is still null while Xvfb itself starts, so only later processes get DISPLAY.
            // MONO_IOMAP=all lets Mono resolve Windows-style paths.
            if (Display != null) si.EnvironmentVariables["DISPLAY"] = Display;
            si.EnvironmentVariables["MONO_IOMAP"] = "all";
            Process p = Process.Start(si);
            // Locked because Start is called both by the fixture and by the tests.
            lock (started) started.Add(p);
            return p;
        }

        public void Dispose()
        {
            // Reverse order stops the service and window manager before Xvfb; errors are swallowed
            // so one failing process does not stop the rest of the cleanup.
            foreach (Process p in started.AsEnumerable().Reverse())
                try { if (!p.HasExited) p.Kill(); p.WaitForExit(5000); } catch (Exception) { }
            try { Directory.Delete(Root, true); } catch (Exception) { }
        }
    }

    public class NWMClientTests : IClassFixture<ServiceFixture>
    {
        /// <summary>
        /// Factor the tests use to turn served m3/s values into the cfs values expected in the
        /// cache.
        /// </summary>
        const double CmsToCfs = 35.287552;
        readonly ServiceFixture fx;

        public NWMClientTests(ServiceFixture fx) { this.fx = fx; }

        /// <summary>
        /// Lays out Plugins/LSPC with the client and its .config pointed at the stand-in, writes
        /// cache/nwm/nwm.ini as the plug-in's clsNWM does, and returns the ini path.
        /// </summary>
        string Install(string name, string comid, DateTime beg, DateTime end, string timeres, string tzone)
        {
            // Each test installs under its own name below Root, so one test's cache files cannot
            // satisfy another; test names must stay unique.
            string plugin = Path.Combine(fx.Root, name, "Plugins", "LSPC");
            string nwm = Path.Combine(plugin, "cache", "nwm");
            Directory.CreateDirectory(nwm);
            string src = Path.Combine(fx.OutDir, "Plugins", "LSPC");
            foreach (string f in new[] { "LSPCnwmClient.exe", "Newtonsoft.Json.dll" })
                File.Copy(Path.Combine(src, f), Path.Combine(plugin, f));
            string config = File.ReadAllText(Path.Combine(src, "LSPCnwmClient.exe.config"));
            // Fails the test if the built config lacks the default service address, since the
            // Replace below would then leave the client pointed elsewhere.
            Assert.Contains("https://hydro-service.example/hms", config);
            File.WriteAllText(Path.Combine(plugin, "LSPCnwmClient.exe.config"),
                config.Replace("https://hydro-service.example/hms", "http://127.0.0.1:" + fx.Port + "/hms"));
            string ini = Path.Combine(nwm, "nwm.ini");
            // Dates are written with ToShortDateString, so their format follows the current
            // culture.
            File.WriteAllLines(ini, new[] { "comid=" + comid, "begdate=" + beg.ToShortDateString(),
                "enddate=" + end.ToShortDateString(), "timeres=" + timeres, "tzone=" + tzone });
            return ini;
        }

        /// <summary>Runs the client as clsNWM.DownloadNWM does: the exe with the ini path, waiting for its end.</summary>
        int RunClient(string ini, Action whileRunning = null)
        {
            // The ini sits in Plugins/LSPC/cache/nwm; climbing three parent folders reaches
            // Plugins/LSPC, where Install copied the exe.
            string exe = Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(Path.GetDirectoryName(ini))), "LSPCnwmClient.exe");
            Process p = fx.Start(exe, "\"" + ini + "\"");
            // Draining stdout asynchronously keeps the client from blocking on a full pipe.
            // whileRunning runs on the test thread while the client is alive.
            p.StandardOutput.ReadToEndAsync();
            if (whileRunning != null) whileRunning();
            if (!p.WaitForExit(120000)) { p.Kill(); Assert.True(false, "client did not finish"); }
            return p.ExitCode;
        }

        /// <summary>
        /// Cache lines are "date,value"; Add throws on a repeated timestamp, so a duplicated hour
        /// fails the test.
        /// </summary>
        static SortedDictionary<DateTime, double> ReadCache(string file)
        {
            SortedDictionary<DateTime, double> d = new SortedDictionary<DateTime, double>();
            foreach (string line in File.ReadAllLines(file))
            {
                string[] f = line.Split(',');
                d.Add(DateTime.Parse(f[0]), double.Parse(f[1]));
            }
            return d;
        }

        static string CacheName(DateTime beg, DateTime end, string kind, string comid = "123")
        {
            // The name uses the reach and the OLE Automation dates of begin and end, formatted in
            // the current culture. For example, 2000-01-01 to 2001-12-31 with "hly" gives
            // RCH123.36526.37256hly.txt.
            return "RCH" + comid + "." + beg.ToOADate().ToString() + "." + end.ToOADate().ToString() + kind + ".txt";
        }

        [Fact]
        public void HourlyRequestOverTwoYears_WritesHourlyAndDailyCacheInCfs()
        {
            DateTime beg = new DateTime(2000, 1, 1), end = new DateTime(2001, 12, 31);
            string ini = Install("hourly", "123", beg, end, "hourly", "-5");
            int before = fx.Requests;

            Assert.Equal(0, RunClient(ini));

            Assert.Equal(2, fx.Requests - before); // one POST per calendar year
            string nwm = Path.GetDirectoryName(ini);
            var hly = ReadCache(Path.Combine(nwm, CacheName(beg, end, "hly")));
            var dly = ReadCache(Path.Combine(nwm, CacheName(beg, end, "dly")));

            // every hour of 2000 and 2001, shifted by tzone -5, converted to cfs
            Assert.Equal((366 + 365) * 24, hly.Count);
            // With tzone -5, the served 2000-01-01 00:00 becomes 1999-12-31 19:00 local. Each
            // value must equal Flow at the key plus 5 h, times the factor, rounded to 3 places.
            Assert.Equal(new DateTime(1999, 12, 31, 19, 0, 0), hly.Keys.First());
            foreach (var h in hly)
                Assert.Equal(Math.Round(ServiceFixture.Flow(h.Key.AddHours(5)) * CmsToCfs, 3), h.Value, 3);

            // daily means of the (local) hourly values, keyed at midnight
            var days = hly.GroupBy(h => h.Key.Date).ToList();
            Assert.Equal(days.Select(g => g.Key), dly.Keys);
            foreach (var g in days)
                Assert.True(Math.Abs(g.Average(h => h.Value) - dly[g.Key]) < 0.0006, g.Key.ToString());
            // one day against the served flows: local 1 July is 05:00 on 1 July to 04:00 on 2 July in the flow file
            double july1 = Enumerable.Range(5, 24).Average(i => ServiceFixture.Flow(new DateTime(2000, 7, 1).AddHours(i))) * CmsToCfs;
            Assert.True(Math.Abs(july1 - dly[new DateTime(2000, 7, 1)]) < 0.001);
        }

        [Fact]
        public void HourlyRequestFromMidYear_StartsAtBegDateAndLeavesMissingHoursOutOfDailyMeans()
        {
            // tzone 0 keeps local times equal to the served times, so the first cached key must be
            // beg itself.
            DateTime beg = new DateTime(2000, 11, 1), end = new DateTime(2001, 1, 31);
            string ini = Install("gaps", "124", beg, end, "hourly", "0");

            Assert.Equal(0, RunClient(ini));

            string nwm = Path.GetDirectoryName(ini);
            var hly = ReadCache(Path.Combine(nwm, CacheName(beg, end, "hly", "124")));
            var dly = ReadCache(Path.Combine(nwm, CacheName(beg, end, "dly", "124")));
            Assert.Equal(beg, hly.Keys.First());
            Assert.Equal(beg, dly.Keys.First());
            // On 1 Dec, hours 0–11 are -9999, so the expected mean uses hours 12–23 only. 2 Dec
            // has no valid hour, so its daily value must be -9999.
            double afternoon = Enumerable.Range(12, 12).Average(i => ServiceFixture.Flow(new DateTime(2000, 12, 1).AddHours(i))) * CmsToCfs;
            Assert.True(Math.Abs(afternoon - dly[new DateTime(2000, 12, 1)]) < 0.001);
            Assert.Equal(-9999, dly[new DateTime(2000, 12, 2)]);
        }

        [Fact]
        public void DailyRequest_WritesDailyCacheOfDailyMeans()
        {
            // Ten days in one calendar year must cost exactly one request. Daily keys are not
            // shifted by tzone -5, and no hourly cache is written.
            DateTime beg = new DateTime(2001, 3, 1), end = new DateTime(2001, 3, 10);
            string ini = Install("daily", "123", beg, end, "daily", "-5");
            int before = fx.Requests;

            Assert.Equal(0, RunClient(ini));

            Assert.Equal(1, fx.Requests - before);
            string nwm = Path.GetDirectoryName(ini);
            Assert.False(File.Exists(Path.Combine(nwm, CacheName(beg, end, "hly"))));
            var dly = ReadCache(Path.Combine(nwm, CacheName(beg, end, "dly")));
            Assert.Equal(Enumerable.Range(0, 10).Select(i => beg.AddDays(i)), dly.Keys); // no time-zone shift for daily values
            foreach (var d in dly)
            {
                double mean = Enumerable.Range(0, 24).Average(i => ServiceFixture.Flow(d.Key.AddHours(i)));
                Assert.True(Math.Abs(mean * CmsToCfs - d.Value) < 0.0006, d.Key.ToString());
            }
        }

        [Fact]
        public void SecondRun_FindsTheCacheAndDoesNotCallTheService()
        {
            DateTime beg = new DateTime(2000, 6, 1), end = new DateTime(2000, 6, 3);
            string ini = Install("again", "123", beg, end, "hourly", "0");
            Assert.Equal(0, RunClient(ini));
            string hly = Path.Combine(Path.GetDirectoryName(ini), CacheName(beg, end, "hly"));
            // The write time and request count are taken after the first run; the second run must
            // make no request and leave the hourly file untouched.
            DateTime written = File.GetLastWriteTimeUtc(hly);
            int before = fx.Requests;

            Assert.Equal(0, RunClient(ini));

            Assert.Equal(before, fx.Requests);
            Assert.Equal(written, File.GetLastWriteTimeUtc(hly));
        }

        [Fact]
        public void UnknownReach_ReportsTheErrorAndWritesNoCache()
        {
            DateTime beg = new DateTime(2000, 1, 1), end = new DateTime(2000, 1, 31);
            // The service has no flow file for reach 999, so the client must show its error box,
            // exit with 1, and leave only nwm.ini behind.
            string ini = Install("unknown", "999", beg, end, "daily", "0");

            // the client's error MessageBox is answered with Enter
            int code = RunClient(ini, () =>
                Assert.Equal(0, RunTool("xdotool", "search --sync --name \"^Error!$\" key --window %1 Return")));

            Assert.Equal(1, code);
            Assert.Equal(new[] { "nwm.ini" }, Directory.GetFiles(Path.GetDirectoryName(ini)).Select(Path.GetFileName));
        }

        /// <summary>
        /// Reads the tool's stdout to the end before waiting, and returns -1 if it has not exited
        /// within 60 s.
        /// </summary>
        int RunTool(string file, string args)
        {
            Process p = fx.Start(file, args);
            p.StandardOutput.ReadToEnd();
            if (!p.WaitForExit(60000)) { p.Kill(); return -1; }
            return p.ExitCode;
        }
    }
}
