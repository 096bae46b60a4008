/*
 * Reads an LSPC model input file in a single pass and records what it finds, then writes edited
 * copies of that same file. The constructor stores the path and calls ReadLSPCInputFile. That
 * method finds each section by its header text and then reads a fixed number of lines after it.
 * This fills the basin list, weather and subbasin maps, land-use names, per-land-use area tables,
 * the point-source flag and count, and a sorted list of point-source names. The two write methods
 * stream the original file again and copy most lines unchanged. They replace the output folder
 * after the c30 header and reset chosen c660 point-source rows through ModifyLine.
 * WriteNaturalInputFile also swaps in caller-supplied land areas. Both writers depend on
 * NumBasins, NumLanduse and lstOfPS from the read, so construction must succeed first.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace LSPCInput
{
    public class clsLSPCInput
    {
        // define private variables used
        private string LSPCInputFile;
        /// <summary>
        /// Start and end dates come from the mostart and moend columns, with the time of day
        /// removed.
        /// </summary>
        private DateTime LSPCBegDate;
        private DateTime LSPCEndDate;
        private string LSPCOutDir;
        private string LSPCMetDir;
        /// <summary>
        /// Taken from the first column under the nsws header. It sets how many rows the subbasin
        /// block and the c90 block read, so that header must come earlier in the file than those
        /// sections.
        /// </summary>
        private int NumBasins;
        /// <summary>
        /// Taken from the fifth column under the nsws header. It sets the number of rows per basin
        /// in the c90 block and the number of rows in the land-use name block.
        /// </summary>
        private int NumLanduse;
        private string OutputType;
        private int DOBODmodule;
        private int LanduseOutput;
        private int StreamOutput;
        List<string> lstBasins;
        List<Dictionary<int, float>> lstLandAreas;
        /// <summary>
        /// Outer key is the first column of a c90 row group. Inner map goes from the third column
        /// (a land-use code) to the fifth column (an area).
        /// </summary>
        Dictionary<int, SortedDictionary<string, float>> dictLandUseInfo;
        /// <summary>
        /// Scratch reference used while reading c90. Each basin group gets a new instance, so the
        /// stored groups never share one map.
        /// </summary>
        SortedDictionary<string, float> dictLandArea;
        /// <summary>
        /// Weather file id mapped to file name, taken from the first two columns of each row under
        /// the wfileid header.
        /// </summary>
        Dictionary<string, string> dictWeather;
        /// <summary>
        /// Subbasin id mapped to the fourth column of its row under the subbasin header.
        /// </summary>
        Dictionary<string, string> dictBasinAir;
        Dictionary<int, string> dictLanduse;
        /// <summary>
        /// Point-source names from the second column of each c660 row, sorted after reading.
        /// </summary>
        List<string> lstOfPS;
        List<string> SortedlstOfPS;
        List<string> lstOfSelPS;
        /// <summary>
        /// True when the first value on the line read after the skipped c420 header lines is
        /// positive.
        /// </summary>
        private bool isWithPS;
        /// <summary>
        /// Set from the c600 section on read. Each write method overwrites it with lstOfPS.Count.
        /// </summary>
        private int nCountPS;

        public bool WithPS
        {
            get
            {
                return isWithPS;
            }
        }

        // define public properties
        public DateTime LSPCFromDate
        {
            get { return LSPCBegDate; }
        }
        public DateTime LSPCToDate
        {
            get { return LSPCEndDate; }
        }
        public string LSPCOutFolder
        {
            get { return LSPCOutDir; }
        }
        public string LSPCMetFolder
        {
            get { return LSPCMetDir; }
        }

        /// <summary>
        /// Returns the internal list itself, not a copy, so changes made by a caller affect this
        /// instance.
        /// </summary>
        public List<string> LSPCBasins
        {
            get { return lstBasins; }
        }
        public List<string> PointSources
        {
            get { return lstOfPS; }
        }

        public string LSPCOutput
        {
            get { return OutputType; }
        }

        /// <summary>
        /// Holds the c600 count until a write method replaces it with the number of names actually
        /// read.
        /// </summary>
        public int NumPointSources
        {
            get { return nCountPS; }
        }
        public int DOBODOption
        {
            get { return DOBODmodule; }
        }

        public int LanduseOutType
        {
            get { return LanduseOutput; }
        }
        public int StreamOutType
        {
            get { return StreamOutput; }
        }

        public Dictionary<string, string> DictAirFile
        {
            get { return dictWeather; }
        }

        public Dictionary<string, string> DictSubbasinAir
        {
            get { return dictBasinAir; }
        }

        public Dictionary<int, string> LanduseCategories
        {
            get { return dictLanduse; }
        }

        /// <summary>
        /// The setter replaces the whole table, so a later WriteNaturalInputFile call can be given
        /// a table from elsewhere.
        /// </summary>
        public Dictionary<int, SortedDictionary<string, float>> LanduseAreas
        {
            get { return dictLandUseInfo; }
            set { dictLandUseInfo = value; }
        }

        // constructor for clsLSPCInput
        public clsLSPCInput(string _LSPCInputFile, ref bool _isValid)
        {
            // initialize some variables
            DOBODmodule = 0;
            LanduseOutput = 0;
            StreamOutput = 0;
            lstBasins = new List<string>();
            lstLandAreas = new List<Dictionary<int, float>>();
            dictLandUseInfo = new Dictionary<int, SortedDictionary<string, float>>();
            dictWeather = new Dictionary<string, string>();
            dictBasinAir = new Dictionary<string, string>();
            dictLanduse = new Dictionary<int, string>();
            lstOfPS = new List<string>();
            SortedlstOfPS = new List<string>();
            lstOfSelPS = new List<string>();

            // properties
            LSPCInputFile = _LSPCInputFile;
            // The file is read during construction, and the result comes back through the ref
            // flag. On false, the collections hold whatever was parsed before the failure.
            if (ReadLSPCInputFile())
                _isValid = true;
            else
            {
                _isValid = false;
                return;
            }
        }

        // function to read the input file for LSPC
        private bool ReadLSPCInputFile()
        {
            bool _isValid;
            char[] delimiters = new char[] { ' ', '\t' };
            string input = string.Empty;
            // Holds the first column of the latest c90 row. After each basin group it becomes that
            // group's key; it is 0 only if no row was read.
            int kLu = default;
            // The reader is opened before the try block, so an error opening the file reaches the
            // constructor's caller instead of the message box.
            StreamReader strmLSPCInput = new StreamReader(LSPCInputFile);
            try
            {
                // Each pass reads one line. A matched section reads its own block with further
                // ReadLine calls, so the outer loop picks up after that block. An empty file makes
                // ReadLine return null, Split throws, and the catch returns false.
                do
                {
                    input = strmLSPCInput.ReadLine();
                    string[] arrForRead = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                    // First token of the line. Only the c90 test uses this exact-token match;
                    // every other header is found by substring.
                    string strTmp = arrForRead.Length > 0 ? arrForRead[0].ToString().Trim() : string.Empty;
                    // The header must match exactly, spacing included. A header spaced differently
                    // is passed over as an ordinary line.
                    if (input.Contains("c wfileid   wfilename   wparamnum   wparamid"))
                    {
                        dictWeather.Clear();
                        // Reads rows until a dashed line, which is consumed but not stored. A
                        // repeated id makes Add throw, and the read fails.
                        do
                        {
                            input = strmLSPCInput.ReadLine();
                            if (!input.Contains("c------------------------------------------------------"))
                            {
                                string[] strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                                dictWeather.Add(strInput2[0].Trim(), strInput2[1].Trim());
                            }
                        }
                        while (!input.Contains("c------------------------------------------------------"));
                    }
                    else if (input.Contains("c30 output file path"))
                    {
                        // The next line holds two tokens: output folder, then met folder. A path
                        // containing a space would be split into two tokens.
                        input = strmLSPCInput.ReadLine();
                        string[] strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                        LSPCOutDir = strInput2[0];
                        LSPCMetDir = strInput2[1];
                    }
                    else if (input.Contains("c nsws   nrch    nrgroup    nlgroup    nlandp"))
                    {
                        input = strmLSPCInput.ReadLine();
                        string[] strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                        NumBasins = Convert.ToInt32(strInput2[0]);
                        NumLanduse = Convert.ToInt32(strInput2[4]);
                    }
                    else if (input.Contains("c mstart   mend    deltm mostart    moend   optlevel"))
                    {
                        input = strmLSPCInput.ReadLine();
                        string[] strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                        // Columns four and five are parsed with the current culture. Converting to
                        // a short date string and back removes the time, leaving midnight.
                        LSPCBegDate = Convert.ToDateTime(Convert.ToDateTime(strInput2[3]).ToShortDateString());
                        LSPCEndDate = Convert.ToDateTime(Convert.ToDateTime(strInput2[4]).ToShortDateString());
                    }
                    else if (input.Contains("c subbasin   defid   nwst  wst1   wt1   wst2   wt2"))
                    {
                        lstBasins.Clear();
                        dictBasinAir.Clear();
                        // Reads exactly NumBasins rows. If the nsws header has not been met yet,
                        // NumBasins is 0 and no rows are read.
                        for (int i = 1; i <= NumBasins; ++i)
                        {
                            input = strmLSPCInput.ReadLine();
                            string[] strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                            lstBasins.Add(strInput2[0]);
                            dictBasinAir.Add(strInput2[0].Trim(), strInput2[3].Trim());
                        }
                    }
                    else if (input.Contains("c deluid  deluname  premult  petmult"))
                    {
                        dictLanduse.Clear();
                        for (int i = 1; i <= NumLanduse; ++i)
                        {
                            input = strmLSPCInput.ReadLine();
                            string[] strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                            dictLanduse.Add(Convert.ToInt32(strInput2[0]), strInput2[1].Trim());
                            Debug.WriteLine(strInput2[0] + ", " + strInput2[1]);
                        }
                    }
                    else if (strTmp.Equals("c90"))
                    {
                        // This do-while reads 11 lines (j runs 1 through 11 before the test fails)
                        // and skips the c90 header text.
                        int j = 1;
                        do
                        {
                            input = strmLSPCInput.ReadLine();
                            j += 1;
                        }
                        while (j <= 11);

                        // read Land Area data
                        string input2;
                        // Reads NumBasins × NumLanduse rows, one group of NumLanduse rows per
                        // basin. For example, 2 basins and 3 land uses give 6 rows.
                        for (int i = 1; i <= NumBasins; ++i)
                        {
                            dictLandArea = new SortedDictionary<string, float>();
                            for (int k = 1; k <= NumLanduse; ++k)
                            {
                                input2 = strmLSPCInput.ReadLine();
                                string[] strInput2 = input2.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                                // A row "1 5 FOR 1 10.5" adds FOR → 10.5 to the current group. A
                                // repeated code inside one group throws.
                                dictLandArea.Add(strInput2[2].Trim(), Convert.ToSingle(strInput2[4].Trim()));
                                kLu = Convert.ToInt32(strInput2[0]);
                            }
                            // The group is stored under the first column of its last row. A key
                            // already present makes Add throw, which fails the read.
                            dictLandUseInfo.Add(kLu, dictLandArea);
                        }
                    }
                    else if (input.Contains("c420 general point source"))
                    {
                        // Skips 5 lines; the next line holds the point-source switch.
                        int j = 1;
                        do
                        {
                            input = strmLSPCInput.ReadLine();
                            j += 1;
                        }
                        while (j <= 5);

                        // read general point source
                        input = strmLSPCInput.ReadLine();
                        string[] strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                        if (Convert.ToInt32(strInput2[0]) > 0) isWithPS = true;
                        else isWithPS = false;
                        Debug.WriteLine("WithPS in readinput file " + strInput2[0] + ", " + isWithPS.ToString());
                    }

                    // read TMDL data
                    else if (input.Contains("c600 TMDL"))
                    {
                        // Skips 11 lines, then reads the line whose first value is the
                        // point-source count.
                        int j = 1;
                        do
                        {
                            input = strmLSPCInput.ReadLine();
                            j += 1;
                        }
                        while (j <= 11);
                        input = strmLSPCInput.ReadLine();
                        string[] strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                        nCountPS = Convert.ToInt32(strInput2[0]);
                    }
                    else if (input.Contains("c660 TMDL"))
                    {
                        // Skips 7 lines, then reads nCountPS rows, one per point source.
                        int j = 1;
                        do
                        {
                            input = strmLSPCInput.ReadLine();
                            j += 1;
                        }
                        while (j <= 7);

                        // get the point source id and source name
                        for (int i = 1; i <= nCountPS; ++i)
                        {
                            input = strmLSPCInput.ReadLine();
                            string[] strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                            lstOfPS.Add(strInput2[1]);
                        }
                        // Sorting changes the file order. The write methods test names only with
                        // Contains, so they do not depend on this order.
                        lstOfPS.Sort();
                    }
                }
                while (!strmLSPCInput.EndOfStream);
                strmLSPCInput.Close();
                strmLSPCInput.Dispose();
                _isValid = true;
            }
            catch (Exception ex)
            {
                Exception exSG = ex;
                // Shows the message and stack trace, then reports failure to the constructor
                // through the return value.
                MessageBox.Show("Error reading LSPC inputfile...\r\n\r\n" + exSG.Message + "\r\n" + exSG.StackTrace);
                _isValid = false;
            }
            // return
            return _isValid;
        }

        // function to write LSPC input files for subset of point sources
        public bool WriteNOPSInputFile(List<string> lstSelPS, string OutFile, string OutDir)
        {
            bool _isValid;
            string strTmp = string.Empty;
            string input = string.Empty;
            const float nVal = 0.00f;
            char[] delimiters = new char[] { ' ', '\t' };

            StreamReader strmLSPCInput = new StreamReader(LSPCInputFile);
            // Creates OutFile, or overwrites it if it exists. AutoFlush pushes every line out as
            // it is written.
            StreamWriter strmLSPCOutput = new StreamWriter(OutFile);
            StringBuilder strOutput = new StringBuilder();

            strmLSPCOutput.AutoFlush = true;

            // Sets the c660 row count to the number of names read, so the rewrite consumes the
            // same rows the read did.
            nCountPS = lstOfPS.Count;
            try
            {
                do
                {
                    input = strmLSPCInput.ReadLine();
                    string[] strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                    // A blank line splits into an empty array. One empty token is put in so index
                    // 0 is valid and the line is copied unchanged.
                    if (strInput2.Length == 0) strInput2 = new string[] { string.Empty };
                    if (strInput2[0].Trim().Equals("c30"))
                    {
                        strmLSPCOutput.WriteLine(input);
                        input = strmLSPCInput.ReadLine();
                        strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                        // Only the first two tokens are kept, and the first becomes OutDir. For
                        // example, "  C:\a  C:\met" is written as tab, OutDir, tab, "C:\met".
                        strInput2[0] = OutDir;
                        strOutput.Clear();
                        strOutput.Append("\t" + strInput2[0] + "\t" + strInput2[1]);
                        strmLSPCOutput.WriteLine(strOutput.ToString());
                    }
                    else if (strInput2[0].Trim().Equals("c660"))
                    {
                        // The c660 header and the 7 lines after it are copied unchanged before the
                        // point-source rows.
                        strmLSPCOutput.WriteLine(input);
                        int j = 1;
                        do
                        {
                            input = strmLSPCInput.ReadLine();
                            strmLSPCOutput.WriteLine(input);
                            j += 1;
                        }
                        while (j <= 7);

                        string strPSid;
                        for (int i = 1; i <= nCountPS; ++i)
                        {
                            // get the point source id and source name
                            input = strmLSPCInput.ReadLine();
                            strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                            strPSid = strInput2[1];
                            // Selected sources are rewritten with their values set to 1.000000.
                            // Unselected rows keep their original text.
                            if (lstSelPS.Contains(strPSid))
                            {
                                input = ModifyLine(strInput2);
                                strmLSPCOutput.WriteLine(input);
                            }
                            else
                            {
                                strmLSPCOutput.WriteLine(input);
                            }
                        }
                    }
                    else
                    {
                        strmLSPCOutput.WriteLine(input);
                    }
                }
                while (!strmLSPCInput.EndOfStream);
                strmLSPCInput.Close();
                strmLSPCInput.Dispose();
                strmLSPCOutput.Flush();
                strmLSPCOutput.Close();
                strmLSPCOutput.Dispose();
                _isValid = true;
            }
            catch (Exception ex)
            {
                // Failure is reported only through the false return. OutFile may be left with only
                // part of its content.
                Exception exSG = ex;
                _isValid = false;
            }
            return _isValid;
        }

        // function to write natural files for LSPC
        public bool WriteNaturalInputFile(List<string> lstSelPS, Dictionary<int, SortedDictionary<string, float>> dictLULC, string OutFile, string OutDir)
        {
            bool _isValid;
            string strTmp = string.Empty;
            string input = string.Empty;
            const float nVal = 0.00f;
            char[] delimiters = new char[] { ' ', '\t' };

            StreamReader strmLSPCInput = new StreamReader(LSPCInputFile);
            StreamWriter strmLSPCOutput = new StreamWriter(OutFile);
            StringBuilder strOutput = new StringBuilder();
            int kluCode, kBas;
            string cKodeLu;
            int kArea;
            float fArea, fMeanLand, fMEAN_LAND_ACRES;
            // This local hides the field of the same name and receives each group looked up from
            // dictLULC.
            SortedDictionary<string, float> dictLandArea = new SortedDictionary<string, float>();
            string[] strInput2;
            string strPSid;

            strmLSPCOutput.AutoFlush = true;

            nCountPS = lstOfPS.Count;
            try
            {
                do
                {
                    input = strmLSPCInput.ReadLine();
                    strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                    if (strInput2.Length == 0) strInput2 = new string[] { string.Empty };
                    if (strInput2[0].Trim().Equals("c30"))
                    {
                        strmLSPCOutput.WriteLine(input);
                        input = strmLSPCInput.ReadLine();
                        strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                        strInput2[0] = OutDir;
                        strOutput.Clear();
                        strOutput.Append("\t" + strInput2[0] + "\t" + strInput2[1]);
                        strmLSPCOutput.WriteLine(strOutput.ToString());
                    }
                    else if (strInput2[0].Trim().Equals("c90"))
                    {
                        // The c90 header and its 11 following lines are copied unchanged, matching
                        // the count skipped during the read.
                        strmLSPCOutput.WriteLine(input);
                        int j = 1;
                        do
                        {
                            input = strmLSPCInput.ReadLine();
                            strmLSPCOutput.WriteLine(input);
                            j += 1;
                        }
                        while (j <= 11);

                        // read Land Area data
                        for (int i = 1; i <= NumBasins; ++i)
                        {
                            for (int k = 1; k <= NumLanduse; ++k)
                            {
                                input = strmLSPCInput.ReadLine();
                                strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                                // Column five (the original area) is read from neither row nor
                                // output; every other column is carried over, and the area comes
                                // from dictLULC instead.
                                kluCode = Convert.ToInt32(strInput2[0]);
                                kBas = Convert.ToInt32(strInput2[1]);
                                cKodeLu = strInput2[2].Trim();
                                kArea = Convert.ToInt32(strInput2[3]);
                                fMeanLand = Convert.ToSingle(strInput2[5]);
                                fMEAN_LAND_ACRES = Convert.ToSingle(strInput2[6]);

                                // The group is found by the row's first column, the same key the
                                // read used. A missing group leaves null, and the next line
                                // throws, so the method returns false.
                                dictLULC.TryGetValue(kluCode, out dictLandArea);
                                // If the land-use code is not in the group, a KeyNotFoundException
                                // ends the write with false.
                                fArea = dictLandArea[cKodeLu];
                                // Written tab-separated with a leading tab; the floats use six
                                // decimals, so 12.5 becomes "12.500000".
                                strmLSPCOutput.WriteLine("\t" + kluCode.ToString() + "\t" + kBas.ToString() + "\t" + cKodeLu +
                                    "\t" + kArea.ToString() + "\t" + fArea.ToString("F6") + "\t" + fMeanLand.ToString("F6") + "\t" + fMEAN_LAND_ACRES.ToString("F6"));
                            }
                        }
                    }
                    else if (strInput2[0].Trim().Equals("c660"))
                    {
                        strmLSPCOutput.WriteLine(input);
                        int j = 1;
                        do
                        {
                            input = strmLSPCInput.ReadLine();
                            strmLSPCOutput.WriteLine(input);
                            j += 1;
                        }
                        while (j <= 7);

                        for (int i = 1; i <= nCountPS; ++i)
                        {
                            // get the point source id and source name
                            input = strmLSPCInput.ReadLine();
                            strInput2 = input.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                            strPSid = strInput2[1];
                            // Here selected sources keep their original rows and all others are
                            // reset, the reverse of WriteNOPSInputFile.
                            if (lstSelPS.Contains(strPSid))
                                strmLSPCOutput.WriteLine(input);
                            else
                            {
                                input = ModifyLine(strInput2);
                                strmLSPCOutput.WriteLine(input);
                            }
                        }
                    }
                    else
                    {
                        strmLSPCOutput.WriteLine(input);
                    }
                }
                while (!strmLSPCInput.EndOfStream);
                strmLSPCInput.Close();
                strmLSPCInput.Dispose();
                strmLSPCOutput.Flush();
                strmLSPCOutput.Close();
                strmLSPCOutput.Dispose();
                _isValid = true;
            }
            catch (Exception ex)
            {
                Exception exSG = ex;
                _isValid = false;
            }
            return _isValid;
        }

        // create a new string line
        private string ModifyLine(string[] arr)
        {
            // Keeps the first three tokens and puts 1.000000 in place of every later token. For
            // example, ["7","PS_A","3","0.25","4.1"] becomes "\t7\tPS_A\t3\t1.000000\t1.000000".
            // An array shorter than three throws, and the calling method's catch turns that into
            // false.
            int j;
            StringBuilder strInput = new StringBuilder();
            int len = arr.Length;
            strInput.Append("\t" + arr[0] + "\t" + arr[1] + "\t" + arr[2]);
            for (j = 3; j <= len - 1; j++)
                strInput.Append("\t1.000000");
            return strInput.ToString();
        }
    }

}
