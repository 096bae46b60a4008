/*
 * Builds a per-subbasin GIS summary CSV from these inputs: a subbasin polygon shapefile, landuse
 * and impervious grids, an elevation grid, a soils grid or soils shapefile, and optional sinkhole
 * polygons. The constructor does all the work. It copies the inputs into a GIS folder beside the
 * executable, clips each raster to each subbasin polygon, and passes the clipped files to the
 * Tabulate methods, which append one result per subbasin to lists held in fields. Sinkhole landuse
 * is then gathered into dtSink. The Write methods emit the landuse, elevation and soils sections,
 * and the GIS folder is deleted. Results are matched to subbasins by list position, so the
 * per-subbasin tabulations must run exactly once per subbasin, in the order that dictBasins is
 * filled.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Forms;
using System.Reflection;
using System.Diagnostics;

using DotSpatial.Data;
using DotSpatial.Analysis;
using DotSpatial.Topology;


namespace LSPCGIS
{
    /// <summary>
    /// Settings and the result tables come from the frmGIS form at construction. Progress is shown
    /// through its lblStatus and statusStrip, and its isProcGISErr flag reports whether the run
    /// failed.
    /// </summary>
    class clsProcLanduse
    {
        /// <summary>
        /// Folder of the subbasin layer; the CSV and the log file are written here.
        /// </summary>
        private string ProjectFolder;
        private IRaster rLand = null;
        private IRaster rImp = null;
        private IRaster rElev = null;
        private IRaster rSoil = null;
        private IFeatureSet fsoil = null;
        private IFeatureSet fsSink = null;
        private IFeatureSet fsBasin = null;

        /// <summary>
        /// Paths of the input layers as passed to the constructor; the folder fields are the
        /// directories those paths sit in.
        /// </summary>
        private string SubbasinLayer, LanduseGrid, ImperviousGrid, ElevationGrid, SoilLayer, SoilFolder, BasinFolder;
        private string SinkLayer, SinkFolder;
        private string LULCFolder, ElevFolder;
        /// <summary>
        /// Paths of the copies made in dataFolder. The sink copy stays empty unless procSink is
        /// set, and the soil copy stays empty unless Soils is 0.
        /// </summary>
        private string TmpSubbasinLayer = string.Empty, TmpSoilLayer = string.Empty, TmpSinkLayer = string.Empty;
        private string TmpLUgrid = string.Empty, TmpIMPgrid = string.Empty, TmpELVgrid = string.Empty;

        /// <summary>
        /// One dictionary per subbasin, appended in loop order, mapping a landuse cell value (as
        /// text) to acres. dictImpl holds the impervious acres for the same codes at the same
        /// index.
        /// </summary>
        private List<SortedDictionary<string, double>> dictLULC = null, dictImpl = null;
        /// <summary>
        /// Mean elevation by subbasin id; only the first value for a repeated id is kept. The CSV
        /// is written from lstElev instead.
        /// </summary>
        private SortedDictionary<string, double> dictElev = null;
        /// <summary>
        /// Per-subbasin map of gridded soil code to acres, filled only when Soils is 1.
        /// </summary>
        private List<SortedDictionary<string, double>> dictSoil = null;
        /// <summary>
        /// Subbasin id, then landuse code, then sinkhole acres. Created only when sinks are
        /// processed.
        /// </summary>
        private SortedDictionary<string, SortedDictionary<string, double>> dictSink = null;
        /// <summary>
        /// Subbasin ids in processing order; position i here is the key into dictLULC, dictImpl,
        /// dictSoil and lstElev.
        /// </summary>
        private List<string> dictBasins = null;
        /// <summary>
        /// Mean elevation per subbasin, at the same positions as dictBasins.
        /// </summary>
        private List<double> lstElev = null;
        /// <summary>
        /// Rows of [subbasin id, soil map unit id, acres as text] from the shapefile soils. A
        /// subbasin can have many rows.
        /// </summary>
        private List<List<string>> shpSoil = new List<List<string>>();

        frmGIS fGIS;

        public string dataFolder;
        public string outFile;
        public string outFolder;
        public int basinCount;
        /// <summary>
        /// Chooses the elevation conversion in WriteElevResults: 0 and 1 divide by a factor, and
        /// any other value leaves the mean as computed.
        /// </summary>
        public int units;
        /// <summary>
        /// 1 means a soils grid clipped per subbasin; 0 means a soils shapefile that is copied and
        /// intersected polygon by polygon.
        /// </summary>
        public int Soils;
        /// <summary>
        /// writer receives the CSV sections and logwriter the per-code landuse areas. Both are
        /// opened with AutoFlush in the constructor and closed there.
        /// </summary>
        public StreamWriter writer = null, logwriter = null;
        /// <summary>
        /// Id of the subbasin being processed, read from basinColumn; it names the clipped files
        /// and keys every result.
        /// </summary>
        string sub;

        private bool procSink;
        /// <summary>
        /// Indexes lstLand for the CSV header and sets the upper cell-value limit used in
        /// TabulateLandUse.
        /// </summary>
        private int LanduseType;
        /// <summary>
        /// Attribute that holds the subbasin id; GetSubbasinAttribColumn may switch it to
        /// "Streamlink".
        /// </summary>
        private string basinColumn = "Subbasin";
        /// <summary>
        /// Header labels chosen by LanduseType; index 0 is the one that gets the lower value limit
        /// of 100.
        /// </summary>
        private List<string> lstLand = new List<string>() { "NLCD", "FLUCCS", "GLUT", "USER" };

        /// <summary>
        /// Tables shared with the form. Only dtSink is filled here, with subbasin, landuse code and
        /// acres in columns 0 to 2. WriteResults filters it by the column names Subbasin and
        /// LUCODE.
        /// </summary>
        private DataTable dtLand = null, dtSoils = null, dtElev = null, dtSink = null;

        /// <summary>
        /// Constructing the object performs the whole run. When it finishes, the CSV and log sit in
        /// the subbasin layer's folder and the form's isProcGISErr shows the outcome.
        /// </summary>
        public clsProcLanduse(frmGIS _fGis, string _basin, string _landuse, string _impervious, 
        string _elev, string _soil, string _sink, int _units)
        {
            try
            {
                fGIS = _fGis;

                dictLULC = new List<SortedDictionary<string, double>>();
                dictImpl = new List<SortedDictionary<string, double>>();
                dictElev = new SortedDictionary<string, double>();
                dictSoil = new List<SortedDictionary<string, double>>();
                dictBasins = new List<string>();
                lstElev = new List<double>();

                SubbasinLayer = _basin;
                LanduseGrid = _landuse;
                ImperviousGrid = _impervious;
                ElevationGrid = _elev;
                SoilLayer = _soil;
                SinkLayer = _sink;
                units = _units;
                Soils = fGIS.Soils;
                procSink = fGIS.procSink;
                LanduseType = fGIS.LandUseType;
                dtLand = fGIS.dtLand;
                dtSoils = fGIS.dtSoils;
                dtElev = fGIS.dtElev;
                dtSink = fGIS.dtSink;

                // The project and basin folders are both the subbasin layer's directory, while
                // outFolder is the landuse grid's directory.
                ProjectFolder = Path.GetDirectoryName(SubbasinLayer);
                BasinFolder = Path.GetDirectoryName(SubbasinLayer);
                outFolder = Path.GetDirectoryName(LanduseGrid); 

                // Every temporary copy and clipped grid is written into this folder under the
                // executable's directory. CleanUp deletes the whole folder at the end.
                dataFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + @"\GIS";
                Directory.CreateDirectory(dataFolder);
                
            }
            catch (Exception e)
            {
                // If setup fails, the constructor returns before any writer is opened, so no
                // output is produced.
                MessageBox.Show("Error creating datafolder!\r\n\r\n" + e.Message+e.StackTrace);
                return;
            }

            
            // A subbasin layer C:\proj\basins.shp gives C:\proj\basins_GIS.csv and
            // C:\proj\basins_GIS.log.
            outFile = Path.GetFileNameWithoutExtension(SubbasinLayer) + "_GIS.csv";
            string logFile = ProjectFolder + @"\" + Path.GetFileNameWithoutExtension(SubbasinLayer) + "_GIS.log";
            outFile = ProjectFolder + @"\" + outFile; 

            // StreamWriter replaces an existing file of the same name. AutoFlush pushes each line
            // to disk as it is written, so sections written before a failure are kept.
            writer = new StreamWriter(outFile);
            writer.AutoFlush = true;
            logwriter = new StreamWriter(logFile);
            logwriter.AutoFlush = true;

            //
            // Create a temporary subbasin shapefile that will be clipped
            //

            TmpSubbasinLayer = CreateTemporaryFile(SubbasinLayer, BasinFolder);

            //
            // Create the sink shapefile if sinkholes are to be processed
            //

            if (procSink)
            {
                // The sinkhole shapefile is copied only when sinks are processed; its path is
                // opened after the subbasin loop.
                SinkFolder = Path.GetDirectoryName(SinkLayer);
                TmpSinkLayer = CreateTemporaryFile(SinkLayer, SinkFolder);
            }

            //
            // Create the soils shapefile if STATSGO is used
            //

            if (Soils == 0)
            {
                // Only shapefile soils are copied; a soils grid is opened straight from its own
                // path further down.
                SoilFolder = Path.GetDirectoryName(SoilLayer);
                TmpSoilLayer = CreateTemporaryFile(SoilLayer, SoilFolder);
            }
            
            // Counts subbasins for the status text, e.g. "(3 of 12)".
            int i = 0;

            try
            {
                Cursor.Current = Cursors.WaitCursor;

                // The copy is opened rather than the original, so any lock DotSpatial holds falls
                // on the file in dataFolder.
                fsBasin = FeatureSet.OpenFile(TmpSubbasinLayer);

                LULCFolder = Path.GetDirectoryName(LanduseGrid);
                ElevFolder = Path.GetDirectoryName(ElevationGrid);

                // Each grid is copied to dataFolder before it is opened. The impervious grid gets
                // its .prj from the landuse grid's folder, so it must sit there.
                TmpLUgrid = CreateTemporaryGridFile(LanduseGrid, LULCFolder);
                rLand = Raster.Open(TmpLUgrid.Trim());

                TmpIMPgrid = CreateTemporaryGridFile(ImperviousGrid, LULCFolder);
                rImp = Raster.Open(TmpIMPgrid.Trim());

                TmpELVgrid = CreateTemporaryGridFile(ElevationGrid, ElevFolder);
                rElev = Raster.Open(TmpELVgrid.Trim());
                
                if (Soils == 1)
                {
                    // The soils grid is opened from its original path, with no temporary copy.
                    rSoil = Raster.Open(SoilLayer.Trim());
                }
                else
                {
                    fsoil = FeatureSet.Open(TmpSoilLayer.Trim());
                }

                string fnameLand = string.Empty, fnameImp = string.Empty, 
                    fnameElev = string.Empty, fnameSoil = string.Empty, fnameSink = string.Empty ;
                
                // Used only for the progress text.
                basinCount = fsBasin.Features.Count;
                
                //
                // Detect whether subbasin attribute is Subbasin or STREAMLINK
                //
                GetSubbasinAttribColumn(fsBasin);
                Debug.WriteLine("soils=" + Soils.ToString());
                //
                // For each subbasin polygon, clip the raster files and tabulate the areas
                // under each landuse classification
                //

                foreach (Feature sFeat in fsBasin.Features)
                {
                    i++;
                    string basinnum = sFeat.RecordNumber.ToString();
                    // The id comes from the attribute column chosen by GetSubbasinAttribColumn. It
                    // is added to dictBasins before the tabulations below, which read it back by
                    // position.
                    sub = sFeat.DataRow[basinColumn].ToString();
                    Debug.WriteLine("subbasin=" + sub.ToString());
                    //
                    // Add subbasin attributes to extracted parameters as stored in 
                    // HSPF cats files
                    //
                    
                    dictBasins.Add(sub);
                    
                    // Clipped file names embed the subbasin id, e.g. GIS\nlcd7.tif for subbasin 7.
                    // They are deleted at the end of this iteration.
                    fnameLand = dataFolder + @"\nlcd" + sub + ".tif";
                    fnameImp = dataFolder + @"\imper" + sub + ".tif";
                    fnameElev = dataFolder + @"\elev" + sub + ".tif";
                    if (Soils == 1) fnameSoil = dataFolder + @"\soil" + sub + ".tif";
                    if (procSink) fnameSink = dataFolder + @"\sink" + sub + ".tif";

                    Debug.WriteLine("Temp NLCD file = " + fnameLand);
                    Debug.WriteLine("Temp Impervious file = " + fnameImp);
                    Debug.WriteLine("Temp Elevation file = " + fnameElev);
                    if (Soils == 1) Debug.WriteLine("Soil file = " + fnameSoil);

                    // Each full grid is clipped to this polygon and written to the named file,
                    // which the Tabulate methods then reopen.
                    ClipRaster.ClipRasterWithPolygon(sFeat, rLand, fnameLand, null);
                    ClipRaster.ClipRasterWithPolygon(sFeat, rImp, fnameImp, null);
                    ClipRaster.ClipRasterWithPolygon(sFeat, rElev, fnameElev, null);
                    if (Soils == 1)                    
                        ClipRaster.ClipRasterWithPolygon(sFeat, rSoil, fnameSoil, null);

                    // Status text is refreshed before tabulation, since the cell scans can take a
                    // while.
                    fGIS.lblStatus.Text = "Tabulating GIS data for SUBBASIN " + sub.ToString()
                        + " (" + i.ToString() + " of " +
                        basinCount.ToString() + ") ...";
                    fGIS.statusStrip.Refresh();

                    //
                    // Perform tabulation of landuse areas by subbasin, refactored to its
                    // own function
                    // 

                    int fnum = TabulateLandUse(sFeat, fnameLand, fnameImp, LanduseType);
                    // Elevation and soils results are appended at the same position as the landuse
                    // result for this subbasin.
                    fnum = TabulateElevation(sFeat, sub, fnameElev);
                    // Soils == 1 tabulates the clipped soils grid; any other value intersects the
                    // soils shapefile with this polygon.
                    if (Soils == 1) fnum = TabulateGridSoils(sFeat, sub, fnameSoil);
                    else fnum = TabulateShapeSoils(sFeat, sub, fsoil);

                    // Forcing a collection and waiting for finalizers gives any raster objects
                    // still holding the clipped files a chance to release them before the deletes
                    // below.
                    GC.Collect();
                    GC.WaitForPendingFinalizers();

                    // Clipped grids are removed per subbasin, so dataFolder holds only the copies
                    // between iterations.
                    File.Delete(fnameLand);
                    File.Delete(fnameImp);
                    File.Delete(fnameElev);
                    if (Soils == 1) File.Delete(fnameSoil);
                }

                //
                // Call the sink processing routine. The results are stored in the
                // pass-by-run datatable that will be written in the output file
                //

                if (procSink == true)
                {
                    // dictSink exists only on this branch; TabulateSinkLandUse and
                    // WriteSinkLanduse depend on it.
                    dictSink = new SortedDictionary<string, SortedDictionary<string, double>>();
                    try
                    {
                        // Opens the sink copy made in dataFolder.
                        fsSink = FeatureSet.OpenFile(TmpSinkLayer);
                    }
                    catch (Exception e)
                    {
                        MessageBox.Show("Error in opening sinkhole file!\r\n\r\n"+e.Message+e.StackTrace);
                    }

                    // Sinks are clipped from the full landuse grid rather than from the
                    // per-subbasin clips. Their subbasin is found by polygon containment.
                    TabulateSinks(rLand, fsSink);
                }

                //
                // Write the tabulated results to a .csv file
                //

                WriteResults();
                // The sections are appended in a fixed order: landuse first, then elevation, then
                // soils.
                WriteElevResults();
                if (Soils == 1) WriteSoilResults();
                else WriteShapeSoilResults();

                //
                // Clean up the objects
                //

                writer.Close();
                // Both writers are closed before CleanUp so the CSV and log are complete. They are
                // outside dataFolder, so the folder delete does not touch them.
                writer = null;
                logwriter.Close();
                logwriter = null;

                // References to the opened grids are dropped; the soils shapefile, when used, is
                // closed explicitly.
                rLand = null;
                rElev = null;
                rImp = null;
                if (Soils == 1) rSoil = null;
                else fsoil.Close();
                if (procSink) fsSink = null;

                Cursor.Current = System.Windows.Forms.Cursors.Default;
                fGIS.lblStatus.Text = "Results in " + outFile + " ...";
                fGIS.statusStrip.Refresh();

                // Deletes dataFolder, including the temporary copies and any sink clips.
                CleanUp();
                // The form reads this flag to know the run finished.
                fGIS.isProcGISErr = false;
            }
            catch (Exception e)
            {
                // On any failure, both writers are closed and the error flag is set. CleanUp is
                // not reached, so dataFolder and its copies remain.
                MessageBox.Show("Error Processing LSPC GIS files!\r\n\r\n"+e.Message+"\r\n\r\n"+e.StackTrace);
                writer.Close();
                logwriter.Close();
                fGIS.isProcGISErr = true;
            }

        }

        /// <summary>
        /// Prefers a "Subbasin" column and falls back to "Streamlink". If neither exists,
        /// basinColumn keeps its current value, which starts as "Subbasin".
        /// </summary>
        private void GetSubbasinAttribColumn(IFeatureSet fsetBasin)
        {
            //
            // Get the basin attribute column to identify sink features intersection with
            // the correct subbasin. Default reads subbasin STREAMLINK attribute
            //

            if (fsetBasin.DataTable.Columns.Contains("Subbasin"))
                basinColumn = "Subbasin";
            else if (fsetBasin.DataTable.Columns.Contains("Streamlink"))
                basinColumn = "Streamlink";

            Debug.WriteLine("Subbasin column name =" + basinColumn);
        }

        /// <summary>
        /// Scans the clipped landuse and impervious grids for one subbasin and appends the results
        /// to dictLULC and dictImpl at the next position. It must therefore be called once per
        /// subbasin, after dictBasins.Add. Returns the polygon's record number.
        /// </summary>
        public int TabulateLandUse(Feature fs, string lulcfile, string impfile, int landtype)
        {
            //
            // Tabulates landuse area in acres using Landuse and Impervious layers
            // (a hack for SE) from a GRID file
            //

            int Limit = landtype > 0 ? 10000 : 100;

            //
            // Use a while wait cursor so people know that the mouse did not die
            //

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            //
            // SortedDictionary variable for looping through the subbasin field coverages between
            // NLCD and Subbasin layers
            //

            SortedDictionary<string, double> dictArea = new SortedDictionary<string, double>();
            // Impervious acres per landuse code, with the impervious grid read as a percentage of
            // each cell.
            SortedDictionary<string, double> dictImpervious = new SortedDictionary<string, double>();

            // The impervious value is read at the same row and column as the landuse value, so
            // both clipped grids must share their extent and cell size.
            IRaster rland = Raster.Open(lulcfile.Trim());
            IRaster rimpl = Raster.Open(impfile.Trim());

            int startRow = rland.StartRow;
            int endRow = rland.EndRow;
            int startColumn = rland.StartColumn;
            int endColumn = rland.EndColumn;

            
            // Used below as dictBasins[RecordNumber - 1]. This expects record numbers to start at
            // 1 and follow the loop order.
            string basinName = fs.RecordNumber.ToString();

            double dx = rland.CellWidth;
            double dy = rland.CellHeight;
            // The divisor is square meters per acre, so cell sizes are taken as meters. A 30 x 30
            // cell gives 900 / 4046.8564224 ≈ 0.2224 acres.
            double fAcresPerCell = dx * dy / 4046.8564224;
            
            Debug.WriteLine("dx =" + dx.ToString() + ", dy =" + dy.ToString());

            // The nodata values are only logged; cells are filtered by the value range in the
            // loop.
            double rlandNodata = rland.NoDataValue;
            Debug.WriteLine("landuse nodata value =" + rlandNodata.ToString());

            double rimplNodata = rimpl.NoDataValue;
            Debug.WriteLine("impervious nodata value =" + rimplNodata.ToString());
                        
            //
            // We now loop through the rows and columns of the raster file based
            // on its fields
            //

            for (int row = startRow; row <= endRow; row++)
            {
                // A landuse value counts only if it is above 0 and below Limit. Limit is 100 for
                // LanduseType 0 and 10,000 otherwise, so a value of 150 is kept for the other
                // schemes but skipped for type 0.
                for (int column = startColumn; column <= endColumn; column++)
                {
                    //
                    // We need to check for sentinel values on the bottom limit,
                    // but especially on the upper limit or we will get out of range
                    // values and corrupt data
                    // Use 100 for NLCD and 10,000 for the other classifications

                    if (rland.Value[row, column] > 0 && rland.Value[row, column] < Limit)
                    {
                        //
                        // First check how many pixels of each key is in the row,
                        // this portion handles the NLCD classification
                        // We then tabulate the number of agricultural and urban
                        // landuse percentages
                        //

                        string key = rland.Value[row, column].ToString();
                        double ival; 
                        // Negative impervious values are treated as 0%. At 40% a 0.2224-acre cell
                        // adds 0.2224 * 40 / 100 ≈ 0.0890 impervious acres to its code.
                        double impl = (double) rimpl.Value[row, column];
                        if (impl < 0)
                            impl = 0;

                        // The first cell of a code creates its entry, and later cells add one
                        // cell's acres to it.
                        if (!dictArea.TryGetValue(key, out ival))
                        {
                            dictArea.Add(key, fAcresPerCell);
                        }
                        else
                        {
                            dictArea[key] = ival + fAcresPerCell;

                        }

                        double ivalimpl;
                        if (!dictImpervious.TryGetValue(key, out ivalimpl))
                        {
                            // Impervious acres build up in the same way, keyed by the landuse code
                            // of the cell, not by the impervious value.
                            dictImpervious.Add(key, fAcresPerCell*impl/100.00);
                        }
                        else
                        {
                            dictImpervious[key] = ivalimpl + fAcresPerCell * impl / 100.00;

                        }    
                    }
                }
            }

            //
            // The area for each key is calculated. Now we store these 
            // areas in a pass-by-run datatable
            //
            foreach (KeyValuePair<string, double> kvp in dictArea)
            {
                // Logs each code's total acres as "Per Area" and its impervious acres as "Imper
                // Area". The dictionaries are not changed here; pervious is split off in
                // WriteResults.
                double implArea = 0, basinArea = 0, perviousArea = 0;
                string basin = dictBasins[Convert.ToInt16(basinName) - 1].ToString();

                dictArea.TryGetValue(kvp.Key, out basinArea);
                dictImpervious.TryGetValue(kvp.Key, out implArea);
                perviousArea = implArea;

                // Don't record pervious column; adjust later in WriteResults
                string msg = "Subbasin =" + basin.ToString() + ", Landuse = " + kvp.Key.ToString() + ", Per Area=" + basinArea.ToString("0.00000") + ", Imper Area=" + perviousArea.ToString("0.00000");
                Debug.WriteLine(msg);
                logwriter.WriteLine(msg);
            }

            // Appended at the position that matches this subbasin's entry in dictBasins.
            dictLULC.Add(dictArea);
            dictImpl.Add(dictImpervious);
            dictArea = null;
            dictImpervious = null;

            rland.Close();
            rimpl.Close();

            // The constructor does not use the returned record number.
            return fs.RecordNumber;
        }

        /// <summary>
        /// Takes the mean from the DotSpatial raster's Mean statistic rather than scanning cells,
        /// and stores it in dictElev and lstElev just as TabulateElevation does.
        /// </summary>
        public int TabulateElevationOLD(Feature fs, string sub, string elevfile)
        {
            Debug.WriteLine("Entering TabulateElevation ...");

            //
            // Use a while wait cursor so people know that the mouse did not die
            //

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            IRaster rElev = Raster.Open(elevfile.Trim());

            double dMean = rElev.Mean;

            if (!dictElev.ContainsKey(sub))
                dictElev.Add(sub, dMean);


            lstElev.Add(dMean);

            rElev.Close();

            return 0;
        }

        /// <summary>
        /// Computes the arithmetic mean of the clipped elevation cells for one subbasin and appends
        /// it to lstElev at the subbasin's position.
        /// </summary>
        public int TabulateElevation(Feature fs, string sub, string elevfile)
        {
            Debug.WriteLine("Entering TabulateElevation ...");

            //
            // Use a while wait cursor so people know that the mouse did not die
            //

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            IRaster rElev = Raster.Open(elevfile.Trim());

            int startRow = rElev.StartRow;
            int endRow = rElev.EndRow;
            int startColumn = rElev.StartColumn;
            int endColumn = rElev.EndColumn;

            double nodata = rElev.NoDataValue;

            double sum = 0;
            int n = 0;
            for (int row = startRow; row <= endRow; row++)
            {
                for (int column = startColumn; column <= endColumn; column++)
                {
                    double val = rElev.Value[row, column];
                    // Only values greater than the nodata value are summed. Cells 100, 110, 120
                    // and -9999 with nodata -9999 give 330 / 3 = 110.
                    if (val > nodata)
                    {
                        sum = sum + val;
                        n++;
                    }
                }
            }
            sum = sum / n;

            // dictElev keeps only the first mean for a repeated id, while lstElev is always
            // appended, so it stays aligned with dictBasins.
            if (!dictElev.ContainsKey(sub))
                dictElev.Add(sub, sum);

            lstElev.Add(sum);

            rElev.Close();

            return 0;
        }

        /// <summary>
        /// Sums acres per soils grid value for one subbasin and appends the dictionary to dictSoil
        /// at the subbasin's position. Returns the record number.
        /// </summary>
        public int TabulateGridSoils(Feature fs, string sub, string soilfile)
        {
            Debug.WriteLine("Entering TabulateGridSoils ...");

            //
            // Use a while wait cursor so people know that the mouse did not die
            //
       
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

            //
            // SortedDictionary variable for looping through the subbasin field coverages between
            // soils and Subbasin layers
            //
                  
            SortedDictionary<string, double> dictArea = new SortedDictionary<string, double>();

            IRaster rsoil = Raster.Open(soilfile.Trim());

            int startRow = rsoil.StartRow;
            int endRow = rsoil.EndRow;
            int startColumn = rsoil.StartColumn;
            int endColumn = rsoil.EndColumn;

            string basinName = sub;

            double dx = rsoil.CellWidth;
            double dy = rsoil.CellHeight;
            // Acres per cell, computed the same way as in TabulateLandUse.
            double fAcresPerCell = dx * dy / 4046.8564224;

            //
            // We now loop through the rows and columns of the raster file based
            // on its fields
            //

            for (int row = startRow; row <= endRow; row++)
            {
                for (int column = startColumn; column <= endColumn; column++)
                {
                    //
                    // We need to check for sentinel values on the bottom limit,
                    // but especially on the upper limit or we will get out of range
                    // values and corrupt data
                    //

                    if (Math.Abs(rsoil.Value[row, column]) < 9000000)
                    {
                        //
                        // First check how many pixels of each key is in the row,
                        // this portion handles the Soils classification
                        //

                        string key = rsoil.Value[row, column].ToString();
                        double ival;

                        if (!dictArea.TryGetValue(key, out ival))
                        {
                            // The first cell of a soil code creates its entry, and later cells add
                            // to it.
                            dictArea.Add(key, fAcresPerCell);
                        }
                        else
                        {
                            dictArea[key] = ival + fAcresPerCell;

                        }
                    }
                }
            }

            //
            // The area for each key is calculated. Now we store these 
            // areas by subbasin
            //

            dictSoil.Add(dictArea);
            // The dictionary now belongs to dictSoil; only the local reference is cleared.
            dictArea = null;

            rsoil.Close();

            // Returns the record number, which the constructor does not use.
            return fs.RecordNumber;
        }

        /// <summary>
        /// Intersects every polygon of a whole subbasin feature set with the soils shapefile in one
        /// call. It reads the subbasin id from STREAMLINK and the soil id from MUID, and appends
        /// rows to shpSoil in the same form as TabulateShapeSoils.
        /// </summary>
        public int TabulateShpSoils(IFeatureSet fsub, IFeatureSet fsoil)
        {
            
            //
            // This method clips the soils by subbasin
            //

            Debug.WriteLine("Entering TabulateShpSoils ...");

            //
            // Use a while wait cursor so people know that the mouse did not die
            //

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            IFeatureSet fset = new FeatureSet();
            string mysub = string.Empty;
            Debug.WriteLine("Num Feat = " + fsub.Features.Count.ToString());
            for (int bfeat = 0; bfeat < fsub.Features.Count; bfeat++)
            {
                IFeature ba = fsub.Features[bfeat];
                Extent e = EnvelopeExt.ToExtent(ba.Envelope);
                // The extent query acts only as a gate: if any soil feature falls in the
                // subbasin's bounding box, every soil feature is then tested for intersection, not
                // just the selected ones.
                List<IFeature> results = fsoil.Select(e);
                mysub = ba.DataRow["STREAMLINK"].ToString();
                Debug.WriteLine("Basin = " + mysub + ", FID = " + ba.Fid.ToString());
                if (results != null && results.Count > 0)
                {
                    Debug.WriteLine("Results of intersect not null!"); 

                    foreach (Feature sfr in fsoil.Features)
                    {
                        // Soil polygons that do not touch the subbasin add no row.
                        bool intersects = ba.Intersects(sfr);
                        string name = sfr.DataRow["MUID"].ToString();
                        if (intersects == true)
                        {
                            if (intersects == true)
                            {
                                try
                                {
                                    if (sfr.Intersects(ba))
                                        name = sfr.DataRow["MUID"].ToString();
                                    else
                                        Debug.WriteLine("sFeat2 does not intersects sFeat1:" + name.ToString());

                                    List<string> lst = new List<string>();
                                    IFeature fclip = new Feature();
                                    // The clipped geometry's area is divided by 4046.856 square
                                    // meters per acre.
                                    fclip = sfr.Intersection(ba);
                                    double area = fclip.Area() / 4046.856;
                                    Debug.WriteLine("Basin = " + mysub + ", Area = " + area.ToString() + ", name = " + name);
                                    lst.Add(mysub);
                                    lst.Add(name);
                                    lst.Add(area.ToString());
                                    // One row per intersecting soil polygon, so a map unit made of
                                    // several polygons appears several times for the same
                                    // subbasin.
                                    shpSoil.Add(lst);
                                    lst = null;
                                }
                                catch (Exception e1)
                                {
                                    // A failed intersection is written to debug output and that
                                    // soil polygon is skipped.
                                    Debug.WriteLine("Exception =" + e1.Message + e1.StackTrace);
                                }
                            }
                        }
                    }
                }
            }

            return 0;
        }


        /// <summary>
        /// Intersects one subbasin polygon with the soils shapefile and appends one [sub, soil id,
        /// acres] row to shpSoil per intersecting soil polygon.
        /// </summary>
        public int TabulateShapeSoils(Feature fs, string sub, IFeatureSet fsoil)
        {

            //
            // This method clips the soils by subbasin
            //

            Debug.WriteLine("Entering TabulateShapeSoils ...");

            //
            // Use a while wait cursor so people know that the mouse did not die
            //

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            IFeatureSet fset = new FeatureSet();
            DataTable dt = fsoil.DataTable;
            string soilsattr = string.Empty;
            // The soil id column is MUID when present, otherwise MUKEY.
            if (dt.Columns.Contains("MUID"))
                soilsattr = "MUID";
            else if (dt.Columns.Contains("MUKEY"))
                soilsattr = "MUKEY";

            dt = null;

            IFeature ba = fs;
            Extent e = EnvelopeExt.ToExtent(ba.Envelope);
                // As in TabulateShpSoils, the bounding-extent query only decides whether the full
                // loop over all soil features runs.
                List<IFeature> results = fsoil.Select(e);
            Debug.WriteLine("Basin = " + sub + ", FID = " + ba.Fid.ToString());
                if (results != null && results.Count > 0)
                {
                    Debug.WriteLine("Results of intersect not null!");

                    foreach (Feature sfr in fsoil.Features)
                    {
                        // Only soil polygons that intersect the subbasin produce a row.
                        bool intersects = ba.Intersects(sfr);
                        string name = sfr.DataRow[soilsattr].ToString();
                        if (intersects == true)
                        {
                            if (intersects == true)
                            {
                                try
                                {
                                    if (sfr.Intersects(ba))
                                        name = sfr.DataRow[soilsattr].ToString();
                                    else
                                        Debug.WriteLine("sFeat2 does not intersects sFeat1:" + name.ToString());

                                    List<string> lst = new List<string>();
                                    IFeature fclip = new Feature();
                                    fclip = sfr.Intersection(ba);
                                    // An overlap of 8093.7 m² gives about 2.0 acres. The area is
                                    // stored as text and parsed again in WriteShapeSoilResults.
                                    double area = fclip.Area() / 4046.856;
                                    Debug.WriteLine("Basin = " + sub + ", Area = " + area.ToString() + ", name = " + name);
                                    lst.Add(sub);
                                    lst.Add(name);
                                    lst.Add(area.ToString());
                                    // Rows accumulate across subbasins in processing order;
                                    // WriteShapeSoilResults writes them in that order.
                                    shpSoil.Add(lst);
                                    lst = null;
                                }
                                catch (Exception e1)
                                {
                                    // A failing soil polygon is skipped after a debug message, and
                                    // the rest are still processed.
                                    Debug.WriteLine("Exception =" + e1.Message + e1.StackTrace);
                                }
                            }
                        }
                    }
                }

            return 0;
        }


        /// <summary>
        /// For each sinkhole polygon, clips the landuse grid, finds the subbasin that contains the
        /// sinkhole, and adds its landuse acres to dictSink. It then copies every (subbasin, code,
        /// acres) entry into dtSink for WriteResults.
        /// </summary>
        public void TabulateSinks(IRaster lulc, IFeatureSet fsetSink)
        {
            //
            // Use a while wait cursor so people know that the mouse did not die
            //

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
       
            IRaster rsink;

            int snum = 0;
            try
            {
                foreach (Feature sinkhole in fsetSink.Features)
                {
                    //
                    // Each sinkhole gets its own temporary clipped grid
                    //

                    snum++;
                    string basinnum = sinkhole.RecordNumber.ToString();
                    // Clip files are named by the sinkhole's record number, e.g. GIS\sink5.tif.
                    // They are left for CleanUp to remove with the folder.
                    string fnameSink = dataFolder + @"\sink" + basinnum + ".tif";
                    // Returns an empty string when no subbasin polygon contains the sinkhole.
                    string basin = GetBasinAttribute(sinkhole);

                    //
                    // Clip a sinkhole from the landuse grid
                    //

                    rsink = ClipRaster.ClipRasterWithPolygon(sinkhole, lulc, fnameSink, null);

                    fGIS.lblStatus.Text = "Tabulating sinkholes (" + snum.ToString() + " of " +
                        fsetSink.Features.Count.ToString() + ") ...";
                    fGIS.statusStrip.Refresh();

                    // Sinkholes that lie outside every subbasin are clipped but not tabulated.
                    if (!string.IsNullOrEmpty(basin))
                        TabulateSinkLandUse(sinkhole, rsink, basin);

                    // 
                    // Deallocate objects
                    //

                    rsink.Dispose();
                    rsink = null;
                    GC.Collect();
                }

                Debug.WriteLine("Tabulated sinkhole areas ...");

                SortedDictionary<string, double> dictLuse = new SortedDictionary<string, double>();
                // Flattens the nested dictionary into rows, one per subbasin and landuse code. The
                // rows come out sorted by subbasin text and then by code text.
                foreach (KeyValuePair<string, SortedDictionary<string, double>> kvp in dictSink)
                {
                    string ba = kvp.Key;
                    dictLuse = kvp.Value;
                    foreach (KeyValuePair<string, double> kvpBa in dictLuse)
                    {
                        string basinRec;
                        string lu = string.Empty;
                        basinRec = ba;
                        lu = kvpBa.Key;

                        double area = kvpBa.Value;

                        // Columns 0 to 2 hold the subbasin, the landuse code and the acres;
                        // WriteResults reads the acres from column 2.
                        DataRow drow = dtSink.NewRow();
                        drow[0] = basinRec;
                        drow[1] = lu;
                        drow[2] = area;
                        dtSink.Rows.Add(drow);

                        drow = null;
                    }
                }
                dictLuse = null;
            }
            catch (Exception e)
            {
                // On failure the error is shown and processing continues; rows already added to
                // dtSink stay.
                MessageBox.Show("Error in ProcSink! \r\n\r\n"+e.Message+e.StackTrace);
            }

            Cursor.Current = System.Windows.Forms.Cursors.Default;
        }
        /// <summary>
        /// Tests every subbasin polygon. If more than one contains the whole sinkhole, the last one
        /// wins. A sinkhole that crosses a boundary is contained by none and gets an empty string.
        /// </summary>
        private string GetBasinAttribute(Feature sinkhole)
        {
            string basin = string.Empty;
            foreach (Feature basfeat in fsBasin.Features)
            {
                if (basfeat.Contains(sinkhole))
                {
                    basin = basfeat.DataRow[basinColumn].ToString();
                }
            }

            if (string.IsNullOrEmpty(basin))
                Debug.WriteLine("Sinkhole outside watershed area!");

            return basin;
        }
        /// <summary>
        /// Counts every cell above 0, with no upper limit, and adds one cell's acres to
        /// dictSink[basin][code]. The inner dictionary and the code entry are created on first use.
        /// Totals build up across all sinkholes in the same subbasin.
        /// </summary>
        public int TabulateSinkLandUse(Feature fs, IRaster lulc, string basin)
        {
            int startRow = lulc.StartRow;
            int endRow = lulc.EndRow;
            int startColumn = lulc.StartColumn;
            int endColumn = lulc.EndColumn;

            double dx = lulc.CellWidth;
            double dy = lulc.CellHeight;
            double fAcresPerCell = dx * dy / 4046.8564224;

            double nodata = lulc.NoDataValue;

            for (int row = startRow; row <= endRow; row++)
            {
                for (int column = startColumn; column <= endColumn; column++)
                {
                    if (lulc.Value[row, column] > 0)
                    {
                        string key = lulc.Value[row, column].ToString();
                        // Subbasins with no counted sink cell never get an entry, so WriteResults
                        // finds no rows for them.
                        if (!dictSink.ContainsKey(basin))
                        {
                            SortedDictionary<string, double> dictYr
                                = new SortedDictionary<string, double>();
                            dictSink.Add(basin, dictYr);
                        }

                        if (!dictSink[basin].ContainsKey(key))
                        {
                            dictSink[basin].Add(key, 0);
                        }
                        // Two sinkholes in the same subbasin, each with 3 cells of code 41 at
                        // 0.2224 acres, give 1.3344 acres.
                        dictSink[basin][key] += fAcresPerCell;
                    }
                }
            }

            return fs.RecordNumber;
        }

        public void WriteResults()
        {
            //
            // Write the pass-by-run data results to a .csv file in 
            // the project folder
            //

            List<string> lstLUCodes = new List<string>();
            // Builds the union of codes in the order first seen. The codes of the first subbasin
            // come in sorted text order, and codes first found in later subbasins are added after
            // them.
            for (int i = 0; i < dictBasins.Count; i++)
            {
                foreach (KeyValuePair<string, double> kvp in dictLULC[i])
                {
                    string key = kvp.Key;
                    if (!lstLUCodes.Contains(key))
                        lstLUCodes.Add(key);
                }
            }

            string csvLine = string.Empty;
            
            try
            {
                Debug.WriteLine("Entering debug landuse ...");
                Debug.WriteLine("GIS folder = " + dataFolder);
                Debug.WriteLine("Outputfile = " + outFile);
                Debug.WriteLine("Numrows sink = " + dtSink.Rows.Count.ToString());

                // The label comes from lstLand, so LanduseType must be between 0 and 3.
                csvLine = "@LANDUSE," + lstLand[LanduseType];
                writer.WriteLine(csvLine);
                csvLine = "@NLCD_BASIN,LUCODE,PERVIOUS(AC),IMPERVIOUS(AC),SINKHOLE(AC)";
                writer.WriteLine(csvLine);

                // Every subbasin gets a row for every code in the union, with zeros when the code
                // does not occur there.
                for (int ibasin = 0; ibasin < dictBasins.Count; ibasin++)
                {
                    string basin = dictBasins[ibasin];

                    double sinkArea = 0;

                    foreach (string lcode in lstLUCodes)
                    {
                        string msg = string.Empty;
                        string key = string.Empty;
                        double impl = 0, lcodeArea = 0, implArea = 0, perviousArea = 0, sinkhole = 0;
                        //
                        // apportion impervious and sink area to individual landuses
                        //

                        dictLULC[ibasin].TryGetValue(lcode, out lcodeArea);
                        // TryGetValue leaves 0 when the code is missing for this subbasin.
                        dictImpl[ibasin].TryGetValue(lcode, out impl);

                        implArea = impl;

                        // Impervious is capped at the code's total, and pervious is the remainder.
                        // Total 10 with impervious 3 gives pervious 7; impervious 12 becomes 10
                        // with pervious 0.
                        if (lcodeArea >= implArea)
                            perviousArea = lcodeArea - implArea;
                        else
                            implArea = lcodeArea;

                        // Reset for each code; without sink processing the column is 0.
                        sinkArea = 0;
                        if (procSink)
                        {
                            // Single quotes are doubled so that ids containing a quote still form
                            // a valid DataTable filter expression.
                            DataRow[] rowsSink = dtSink.Select("Subbasin='" + basin.Replace("'", "''") + "' and LUCODE = '" + lcode.Replace("'", "''") + "'");

                            if (rowsSink.Count() > 0)
                            {

                                foreach (DataRow drow in rowsSink)
                                {
                                    // Sinkhole acres come out of pervious, capped at what remains.
                                    // Pervious 7 with sink 2 gives 5 and 2; sink 9 gives pervious
                                    // 0 and sink 7. When several rows match, sinkArea reports the
                                    // last one.
                                    sinkArea = Convert.ToDouble(drow[2]);

                                    if (perviousArea >= sinkArea)
                                        perviousArea -= sinkArea;
                                    else
                                    {
                                        sinkArea = perviousArea;
                                        perviousArea = 0;
                                    }
                                }
                            }
                        }

                        msg = "Subbasin =" + basin.ToString() + ", Landuse = " + lcode.ToString() + ", Per Area=" + perviousArea.ToString("0.00000") 
                            + ", Imper Area=" + implArea.ToString("0.00000") + ", Sink =" + sinkArea.ToString("0.00000");
                        Debug.WriteLine(msg);

                        // Each row holds subbasin, code, pervious, impervious and sink acres, each
                        // with five decimals.
                        csvLine = dictBasins[ibasin].ToString() + ","
                                    + lcode.ToString() + "," + perviousArea.ToString("0.00000") + "," 
                                    + implArea.ToString("0.00000")
                                    + "," + sinkArea.ToString("0.00000");
                        writer.WriteLine(csvLine);
                    }
                }
            }
            catch (Exception e)
            {
                // A write failure shows the error and ends the application.
                MessageBox.Show("Error in writing landuse!\r\n\r\n"+e.Message+e.StackTrace);
                Application.Exit();
            }
        }

        public void WriteSinkLanduse()
        {
            Debug.WriteLine("Entering debug sink ...");
            Debug.WriteLine("GIS folder = " + dataFolder);
            Debug.WriteLine("Outputfile = " + outFile);

            string csvLine = "@SINK, SUBBASIN,LUCODE, AREA(AC)";
            writer.WriteLine(csvLine);

            SortedDictionary<string, double> dictLuse = new SortedDictionary<string, double>();
            foreach (KeyValuePair<string, SortedDictionary<string, double>> kvp in dictSink)
            {
                string key = kvp.Key;
                dictLuse = kvp.Value;
                foreach (KeyValuePair<string, double> kvp1 in dictLuse)
                {
                    csvLine = string.Empty;
                    string lcode = kvp1.Key;
                    
                    double area = kvp1.Value;
                    // Rows follow dictSink's order: subbasin text first, then code text.
                    csvLine = key + ","
                                + lcode + "," + area.ToString("0.00000");
                    Debug.WriteLine(csvLine);
                    writer.WriteLine(csvLine);
                }
            }
        }

        public void WriteElevResults()
        {
            Debug.WriteLine("Entering writing results for elevation ...");

            // Any exception ends the section silently; lines already written stay in the file.
            try
            {
                string csvLine = "@ELEV_BASIN, MEANELEV";
                writer.WriteLine(csvLine);

                for (int i = 0; i < lstElev.Count; i++)
                {
                    string msg = string.Empty;
                    string key = string.Empty;

                    double elev = lstElev[i];
                    //
                    // convert elev according to the selected units
                    //
                    switch (units)
                    {
                        // Divides by 2.54 and then by 12, the centimeter-to-inch and inch-to-foot
                        // factors. 30480 becomes 12000 and then 1000.
                        case 0:
                            elev = elev / 2.54 / 12.0;
                            break;
                        case 1:
                            // 328 becomes 100.
                            elev = elev / 3.28;
                            break;
                        default:
                            break;
                    }
                    msg = "Subbasin =" + dictBasins[i].ToString() + ", Mean Elev = " + elev.ToString();

                    // The written line has the subbasin id and the mean elevation with four
                    // decimals; the msg text is not written anywhere.
                    key = dictBasins[i].ToString() + "," + elev.ToString("0.0000");
                    
                    writer.WriteLine(key);
                }
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Writes the gridded soils section, one line per subbasin and soil code, in the sorted
        /// text order of each subbasin's dictionary. Exceptions end the section silently.
        /// </summary>
        public void WriteSoilResults()
        {
            Debug.WriteLine("Entering writing results for soils ...");

            try
            {
                Debug.WriteLine("Entering debug soils ...");
                string csvLine = "@SOILS_BASIN, SOILS, AREA(AC)";
                writer.WriteLine(csvLine);

                for (int i = 0; i < dictBasins.Count; i++)
                {
                    foreach (KeyValuePair<string, double> kvp in dictSoil[i])
                    {
                        string msg = string.Empty;
                        string key = string.Empty;

                        double sArea;
                        dictSoil[i].TryGetValue(kvp.Key, out sArea);

                        msg = "Subbasin =" + dictBasins[i].ToString() + ", Soils = " + kvp.Key.ToString() + ", Area=" + sArea.ToString();

                        // Each line holds the subbasin, the soil code and the acres with five
                        // decimals.
                        key = dictBasins[i].ToString() + "," + kvp.Key.ToString() + "," + sArea.ToString("0.00000");

                        writer.WriteLine(key);
                    }
                }
            }
            catch (Exception)
            { }
        }

        public void WriteShapeSoilResults()
        {
            Debug.WriteLine("Entering writing results for STATSGO soils ...");

            try
            {
                string csvLine = "@SOILS_BASIN, SOILS, AREA(AC)";
                writer.WriteLine(csvLine);

                foreach (List<string> item in shpSoil)
                {
                    string key = string.Empty;
                    string basin = item.ElementAt(0).ToString();
                    string soilname = item.ElementAt(1).ToString();
                    // A row whose area does not parse stops the section, and the exception is
                    // swallowed.
                    double sarea = Convert.ToDouble(item.ElementAt(2));

                    key = basin + "," + soilname + "," + sarea.ToString("0.00000");

                    writer.WriteLine(key);
                }
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Deletes dataFolder and everything in it. A failure, such as a file still locked, is
        /// ignored and the folder is left behind.
        /// </summary>
        public void CleanUp()
        {
            try
            {
                Directory.Delete(dataFolder, true);
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Copies a shapefile's .shp, .dbf, .prj and .shx into dataFolder under the base name plus
        /// "_tmp" and returns the path of the .shp copy. For example, basins.shp becomes
        /// GIS\basins_tmp.shp.
        /// </summary>
        public string CreateTemporaryFile(string aLayerFile, string aFolder)
        {
            //
            // The IFeatureSet object locks the shapefile file even after
            // the file is closed. Hence this method copies the layer file
            // to be operated on to the GIS data folder so that the original is
            // left alone
            // 
            string basefile = Path.GetFileNameWithoutExtension(aLayerFile);
            string tmpbasefile = basefile + "_tmp";
            Debug.WriteLine("TmpBaseFile = " + tmpbasefile);

            // All four copies share one base name, so copying two layers with the same file name
            // replaces the earlier copy.
            string tmpFilename = System.IO.Path.Combine(dataFolder, tmpbasefile + ".shp");
            string tmpFilename_dbf = System.IO.Path.Combine(dataFolder, tmpbasefile + ".dbf");
            string tmpFilename_prj = System.IO.Path.Combine(dataFolder, tmpbasefile + ".prj");
            string tmpFilename_shx = System.IO.Path.Combine(dataFolder, tmpbasefile + ".shx");

            //
            // If the file exists, delete it
            //

            if (File.Exists(tmpFilename))
                File.Delete(tmpFilename);

            //
            // Copy the file
            //

            File.Copy(aLayerFile, tmpFilename);
            Debug.WriteLine("tmp shp = " + tmpFilename);

            //
            // Copy all ancillary files
            //

            string srcFilename = aFolder + "\\" + basefile + ".dbf";
            // An existing copy is deleted first because File.Copy without the overwrite flag
            // throws when the destination exists.
            if (File.Exists(tmpFilename_dbf))
                File.Delete(tmpFilename_dbf);
            // The companion files are looked up in aFolder under the layer's base name. If any of
            // them is missing, File.Copy throws and the run stops.
            File.Copy(srcFilename, tmpFilename_dbf);
            Debug.WriteLine("tmp dbf = " + tmpFilename_dbf);

            srcFilename = aFolder + "\\" + basefile + ".prj";
            if (File.Exists(tmpFilename_prj))
                File.Delete(tmpFilename_prj);
            File.Copy(srcFilename, tmpFilename_prj);
            Debug.WriteLine("tmp prj = " + tmpFilename_prj);

            srcFilename = aFolder + "\\" + basefile + ".shx";
            if (File.Exists(tmpFilename_shx))
                File.Delete(tmpFilename_shx);
            File.Copy(srcFilename, tmpFilename_shx);
            Debug.WriteLine("tmp shx = " + tmpFilename_shx);

            // Callers open this path instead of the original layer.
            return tmpFilename;
        }

        /// <summary>
        /// Copies a grid and its .prj into dataFolder and returns the copy's path. The copy is
        /// always named .tif whatever the source extension, e.g. nlcd.tif becomes GIS\nlcd_tmp.tif.
        /// </summary>
        public string CreateTemporaryGridFile(string aLayerFile, string aFolder)
        {
            //
            // Copies the grid file to be operated on to the GIS data
            // folder so that the original is left alone
            // 
            string basefile = Path.GetFileNameWithoutExtension(aLayerFile);
            string tmpbasefile = basefile + "_tmp";
            Debug.WriteLine("Basefile: {0}, TmpBaseFile: {1}", basefile, tmpbasefile);

            // A projection file next to the copy keeps the copied grid georeferenced like its
            // source.
            string tmpFilename = System.IO.Path.Combine(dataFolder, tmpbasefile + ".tif");
            string tmpFilename_prj = System.IO.Path.Combine(dataFolder, tmpbasefile + ".prj");
            //
            // If the file exists, delete it
            //

            if (File.Exists(tmpFilename))
                File.Delete(tmpFilename);

            //
            // Copy the file
            //

            File.Copy(aLayerFile, tmpFilename);
            Debug.WriteLine("tmp shp = " + tmpFilename);

            //
            // Copy the projection file
            //

            string srcFilename = aFolder + "\\" + basefile + ".prj";
            // Deleted first for the same reason as in CreateTemporaryFile: File.Copy does not
            // overwrite.
            if (File.Exists(tmpFilename_prj))
                File.Delete(tmpFilename_prj);
            // The .prj must exist in aFolder under the grid's base name, or the copy throws.
            File.Copy(srcFilename, tmpFilename_prj);
            Debug.WriteLine("tmp prj = " + tmpFilename_prj);

            return tmpFilename;
        }
    }
}
