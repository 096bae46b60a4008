/*
 * Downloads a flow time series for one stream segment and caches it as a text file. The
 * constructor reads key=value settings from the input file named in the command arguments and
 * builds the cache file path from them. When the form is activated and that file is missing,
 * DownloadSeries posts one JSON request per calendar year through QueryNWM and merges the results
 * into FlowData in cubic feet per second. WriteTimeSeries then writes FlowData to the file. For
 * hourly data, AggregateToDaily also averages the hours into daily values and writes a second
 * file.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Windows.Forms;

namespace LSPCnwmClient
{
    public partial class NWMClient : Form
    {
        private string inFile = string.Empty;
        /// <summary>
        /// Read once from the application settings. QueryNWM appends a trailing slash to it for
        /// every request.
        /// </summary>
        private static readonly string requestURL = Properties.Settings.Default.requestURL;
        private System.DateTime BegDate, EndDate;
        private string comid, timeres;
        private string cacheFolder, nwmFolder, nwmFile;
        /// <summary>
        /// Holds the merged series, keyed by timestamp, with values as text in cfs or "-9999".
        /// Being sorted keeps the output files and the day grouping in time order.
        /// </summary>
        private SortedDictionary<DateTime, string> FlowData = new SortedDictionary<DateTime, string>();
        /// <summary>
        /// Holds the daily means built by AggregateToDaily. It is filled only for hourly runs.
        /// </summary>
        private SortedDictionary<DateTime, string> Qdly = new SortedDictionary<DateTime, string>();
        /// <summary>
        /// Hours added to every hourly timestamp returned by the service. It stays 0 when the input
        /// file has no tzone line.
        /// </summary>
        private int tzone = 0;

        public NWMClient(string[] cmdArgs)
        {
            InitializeComponent();

            // The input path is read from index 1, so at least two entries are needed.
            // Environment.Exit then ends the process from inside the constructor, before the form
            // is ever shown.
            if (cmdArgs.Length < 2)
            {
                Application.DoEvents();
                MessageBox.Show("NWM Client requires an input file!");
                this.Close();
                Environment.Exit(0);
            }
            else
                inFile = cmdArgs[1];
            // The cache folders must exist and the settings must be read before the file name
            // below can be built.
            SetFolderPaths();
            ReadInputFile();

            // The dates are encoded as OLE Automation day numbers. For example, comid 123 from 1
            // Jan 2000 to 31 Dec 2000 daily gives "RCH123.36526.36891dly.txt" under cache\nwm. An
            // existing file with this name is what lets NWMClient_Activated skip the download.
            nwmFile = "RCH" + comid + "." + BegDate.ToOADate().ToString() + "." + EndDate.ToOADate().ToString();
            if (timeres.Contains("daily"))
                nwmFile = Path.Combine(nwmFolder, nwmFile + "dly.txt");
            else
                nwmFile = Path.Combine(nwmFolder, nwmFile + "hly.txt");
        }

        private void DownloadSeries()
        {
            DateTime subBegDate = BegDate;
            DateTime subEndDate = EndDate;

            int startYr = BegDate.Year;
            int endYr = EndDate.Year;
            int nYears = (endYr - startYr) + 1;

            int crYear = startYr;
            // One request per calendar year. The first year starts at BegDate and every later year
            // at 1 Jan; every year except the last ends on 31 Dec, and the last ends at EndDate.
            // A single-year range uses BegDate and EndDate as given.
            for (int i = 1; i <= nYears; i++)
            {
                // For example, 15 Mar 2001 to 10 Jun 2003 gives nYears 3 and three requests: 15
                // Mar 2001 to 31 Dec 2001, 1 Jan 2002 to 31 Dec 2002, and 1 Jan 2003 to 10 Jun
                // 2003.
                if (nYears == 1)
                {
                    subBegDate = this.BegDate;
                    subEndDate = this.EndDate;
                }
                else if (i < nYears)
                {
                    subBegDate = (i == 1) ? this.BegDate : new System.DateTime(crYear, 1, 1, 0, 0, 0);
                    if (timeres.Contains("hourly"))
                        subEndDate = new System.DateTime(crYear, 12, 31, 23, 0, 0);
                    else
                        subEndDate = new System.DateTime(crYear, 12, 31, 0, 0, 0);
                }
                else if (i == nYears)
                {
                    subBegDate = new System.DateTime(crYear, 1, 1, 0, 0, 0);
                    subEndDate = this.EndDate;
                }

                UpdateStatus("Processing NWM flow year " + crYear.ToString() + " for " + comid.ToString());
                SortedDictionary<DateTime, string> tseries = new SortedDictionary<DateTime, string>();
                tseries = QueryNWM(subBegDate, subEndDate, comid, "nwm", timeres);
                if (tseries == null) Environment.Exit(1); // the failed call was reported; no cache file is written
                Console.WriteLine("NumSeries=" + tseries.Count.ToString());
                // A timestamp returned by more than one request keeps the value that was merged
                // first.
                AddNWMFlowToDataset(tseries);
                tseries = null;
                crYear += 1;
            }
            // This writes the dly file in addition to the hly file that WriteTimeSeries writes
            // afterwards.
            if (timeres.Contains("hourly"))
                AggregateToDaily();

            UpdateStatus("Ready ...");
        }

        private void AddNWMFlowToDataset(SortedDictionary<DateTime, string> tseries)
        {
            foreach (var item in tseries)
            {
                // A key that is already present is left as it is.
                if (!FlowData.ContainsKey(item.Key))
                {
                    // Convert from cms to cfs and round to 3 decimals
                    string tmpvalue = (35.287552 * Convert.ToDouble(item.Value)).ToString("0.000");
                    // Values at or below -9999 are stored as "-9999" and are not converted. This
                    // keeps the missing-value marker intact for AggregateToDaily.
                    if (Convert.ToDouble(item.Value) > -9999)
                        FlowData.Add(item.Key, tmpvalue);
                    else
                        FlowData.Add(item.Key, "-9999");
                    tmpvalue = null;
                }
            }
        }

        private void WriteTimeSeries()
        {
            // FileMode.Create overwrites any existing file. Each line is the timestamp in the
            // current culture's format, a comma, then the value.
            FileStream fsOut = new FileStream(nwmFile, FileMode.Create);
            using (StreamWriter swOut = new StreamWriter(fsOut))
            {
                swOut.AutoFlush = true;
                foreach (var item in FlowData)
                {
                    swOut.WriteLine(item.Key.ToString() + "," + item.Value.ToString());
                }
                swOut.Flush();
            }
            fsOut = null;
        }
        private void UpdateStatus(string msg)
        {
            lblNWM.Text = msg;
            // Refresh repaints the label at once, because the download runs on the UI thread and
            // no messages are processed while it works.
            lblNWM.Refresh();
        }

        /// <summary>
        /// Activated fires every time the form gains focus. The File.Exists check makes later
        /// activations do nothing once the series has been written. If the file is already cached,
        /// no download happens and the form closes.
        /// </summary>
        private void NWMClient_Activated(object sender, EventArgs e)
        {
            if (!File.Exists(nwmFile))
            {
                DownloadSeries();
                WriteTimeSeries();

                this.Close();
                // This runs after Close, so the form's resources are released even though the
                // handler ran during an activation.
                base.Dispose();
            }
            else this.Close();
        }

        /// <summary>
        /// The folders sit under the application's startup folder. CreateDirectory is called only
        /// when a folder is missing.
        /// </summary>
        private void SetFolderPaths()
        {
            // Setup folder paths
            cacheFolder = Path.Combine(Application.StartupPath, "cache");
            if (!Directory.Exists(cacheFolder))
                Directory.CreateDirectory(cacheFolder);

            nwmFolder = Path.Combine(cacheFolder, "nwm");
            if (!Directory.Exists(nwmFolder))
                Directory.CreateDirectory(nwmFolder);
        }

        /// <summary>
        /// Each line is split on '=' and its key is trimmed and lower-cased, so "BegDate =
        /// 2001-03-15" matches "begdate". Unknown keys are ignored, and a repeated key keeps its
        /// last value. The dates are parsed with DateTime.Parse in the current culture.
        /// </summary>
        private void ReadInputFile()
        {
            FileStream fsIn = new FileStream(inFile, FileMode.Open);
            using (StreamReader srIn = new StreamReader(fsIn))
            {
                do
                {
                    string aLine = srIn.ReadLine();
                    string[] tokens = aLine.Split('=');

                    switch (tokens[0].Trim().ToLower())
                    {
                        case "begdate":
                            BegDate = DateTime.Parse(tokens[1].ToString());
                            break;
                        case "enddate":
                            EndDate = DateTime.Parse(tokens[1].ToString());
                            break;
                        case "comid":
                            comid = tokens[1].Trim();
                            break;
                        case "timeres":
                            timeres = tokens[1].Trim();
                            break;
                        case "tzone":
                            tzone = Convert.ToInt32(tokens[1].Trim());
                            break;
                    }

                } while (!srIn.EndOfStream);
            }
            fsIn.Close();
        }

        private void AggregateToDaily()
        {
            UpdateStatus("Aggregating hourly to daily flow ... ");
            int day, crntday;
            int n = 0;
            int year, crntYr;
            double sum = 0.0;
            DateTime dtcrnt;
            // Hours are grouped by comparing day numbers of consecutive sorted keys. Values of
            // -9999 are left out of both sum and count n. For example, hours of 1.0, 2.0 and -9999
            // on one day give 3.0 / 2 = "1.500".
            DateTime dt = FlowData.Keys.First();
            day = dt.Day;
            year = dt.Year;
            double first = Convert.ToDouble(FlowData.Values.First());
            if (first > -9999)
            {
                sum += first;
                n++;
            }

            for (int ndx = 1; ndx < FlowData.Count; ndx++)
            {
                dtcrnt = FlowData.Keys.ElementAt(ndx);
                crntday = dtcrnt.Day;
                crntYr = dtcrnt.Year;
                
                // Same day: the hour's value is added to the running sum.
                if (crntday.Equals(day))
                {
                    double v = Convert.ToDouble(FlowData.Values.ElementAt(ndx));
                    if (v > -9999)
                    {
                        sum = sum + v;
                        n += 1;
                    }
                }
                else
                {
                    // The day changed, so the previous day (dt) is closed as its mean, or as
                    // "-9999" if none of its hours counted. The sum and count then restart with
                    // the current hour.
                    DateTime dkey = new DateTime(dt.Year, dt.Month, dt.Day, 0, 0, 0);
                    if (!Qdly.ContainsKey(dkey))
                        Qdly.Add(dkey, n > 0 ? (sum / n).ToString("0.000") : "-9999");
                    
                    double v = Convert.ToDouble(FlowData.Values.ElementAt(ndx));
                    sum = v > -9999 ? v : 0.0;
                    n = v > -9999 ? 1 : 0;
                }
                // The status label changes only when the year changes, not once per hour.
                if (!crntYr.Equals(year))
                    UpdateStatus("Aggregating hourly to daily flow for " + crntYr.ToString() + " ...");
                dt = dtcrnt;
                day = crntday;
                year = crntYr;
            }
            // The day still being summed when the loop ends is always written, as -9999 when
            // none of its hours held a valid value.
            DateTime lastKey = new DateTime(dt.Year, dt.Month, dt.Day, 0, 0, 0);
            if (!Qdly.ContainsKey(lastKey))
                Qdly.Add(lastKey, n > 0 ? (sum / n).ToString("0.000") : "-9999");

            // This name matches the daily cache name the constructor would build for the same
            // range. Any existing file is deleted before it is written.
            string fout = "RCH" + comid + "." + BegDate.ToOADate().ToString() + "." + EndDate.ToOADate().ToString();
            fout = Path.Combine(nwmFolder, fout + "dly.txt");
            if (File.Exists(fout))
                File.Delete(fout);
            FileStream fsOut = new FileStream(fout, FileMode.Create);
            using (StreamWriter swOut = new StreamWriter(fsOut))
            {
                swOut.AutoFlush = true;

                foreach (var item in Qdly)
                {
                    swOut.WriteLine(item.Key.ToString() + "," + item.Value.ToString());
                }
                swOut.Flush();
            }
            fsOut = null;
        }

        /// <summary>
        /// The request carries start and end dates as short date strings, comID as an integer, the
        /// resolution, and timeLocalized set to "true". The body is JSON sent as ASCII in a POST
        /// request. The response's "data" object is expected to map each timestamp string to an
        /// array whose first element is the flow. Any exception shows a message box and returns
        /// null, which DownloadSeries turns into exit code 1.
        /// </summary>
        private SortedDictionary<DateTime, string> QueryNWM(System.DateTime dtStart, System.DateTime dtEnd, string idseg, string source, string temporalRes)
        {
            SortedDictionary<DateTime, string> qseries = new SortedDictionary<DateTime, string>();
            try
            {
                Request nwmRequest = new Request();
                nwmRequest.source = "nwm";
                nwmRequest.dateTimeSpan = new DateTimeSpan();
                nwmRequest.dateTimeSpan.startDate = dtStart.ToShortDateString().Trim();
                nwmRequest.dateTimeSpan.endDate = dtEnd.ToShortDateString().Trim();
                nwmRequest.geometry = new Geometry();
                nwmRequest.geometry.geometryMetadata = new GeometryMetadata();
                nwmRequest.geometry.comID = Convert.ToInt32(idseg.Trim());
                nwmRequest.temporalResolution = temporalRes;
                nwmRequest.timeLocalized = "true";
                
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(requestURL + "/");

                var requestBody = Encoding.ASCII.GetBytes(JsonConvert.SerializeObject(nwmRequest));

                request.Method = "POST";
                request.ContentType = "application/json";
                request.ContentLength = requestBody.Length;
                
                using (var stream = request.GetRequestStream())
                {
                    stream.Write(requestBody, 0, requestBody.Length);
                }

                var response = (HttpWebResponse)request.GetResponse();
                var streamReader = new StreamReader(response.GetResponseStream());
                var result = streamReader.ReadToEnd();
                Console.WriteLine("results=" + result);

                JObject rss = JObject.Parse(result);

                JObject crst = JObject.Parse(rss["data"].ToString());
                string strDataTypes = crst.ToString();

                foreach (JProperty jp in crst.Properties())
                {
                    JArray fValue = JArray.Parse(jp.Value.ToString());
                    DateTime crntDt = StringToDateTime(jp.Name); 
                    // Only hourly timestamps are shifted by tzone. Daily keys are used as parsed.
                    if(timeres.Contains("hourly"))
                        crntDt = crntDt.AddHours(tzone);
                    if (!qseries.ContainsKey(crntDt))
                        qseries.Add(crntDt, fValue[0].ToString());
                }

                return qseries;
            }
            catch (Exception ex)
            {
                string errorMessage = "Error in service call: " + ex.Message + ex.StackTrace;
                MessageBox.Show(errorMessage, "Error!", MessageBoxButtons.OKCancel, MessageBoxIcon.Error);
                return null;
            }
        }

        /// <summary>
        /// Expects "year-month-day hour" with integer parts. For example, "2010-03-05 14" gives 5
        /// Mar 2010 at 14:00. Minutes and seconds are always zero.
        /// </summary>
        private DateTime StringToDateTime(string aString)
        {
            DateTime rndDtTm;
            int year, month, day, hour;
            string[] dtTokens = aString.Split('-');
            year = Convert.ToInt32(dtTokens[0]);
            month = Convert.ToInt32(dtTokens[1]);
            string[] dayhr = dtTokens[2].Split(' ');
            day = Convert.ToInt32(dayhr[0]);
            hour = Convert.ToInt32(dayhr[1]);
            rndDtTm = new DateTime(year, month, day, hour, 0, 0);
            return rndDtTm;
        }
    }
}
