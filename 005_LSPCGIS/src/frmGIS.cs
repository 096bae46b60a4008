using System;
using System.Data;
using System.IO;
using System.Windows.Forms;

namespace LSPCGIS
{
    /// <summary>
    /// Main window: the user picks the subbasin shapefile, the land-use, impervious and elevation
    /// GeoTIFFs, the soil layer (shapefile or grid), an optional sinkhole shapefile, the elevation
    /// units and the land-use type; Run tabulates them into &lt;subbasins&gt;_GIS.csv (clsProcLanduse).
    /// </summary>
    public partial class frmGIS : Form
    {
        // Read by clsProcLanduse.
        public int Soils;                 // 1 = soil grid, 0 = soil shapefile
        public bool procSink;             // a sinkhole shapefile was given
        public int LandUseType;           // index into NLCD, FLUCCS, GLUT, USER
        public DataTable dtLand, dtSoils, dtElev, dtSink;
        public bool isProcGISErr;

        public frmGIS()
        {
            InitializeComponent();
        }

        private void Browse(TextBox box, string filter)
        {
            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.Filter = filter;
                if (dlg.ShowDialog(this) == DialogResult.OK) box.Text = dlg.FileName;
            }
        }

        private void btnRun_Click(object sender, EventArgs e)
        {
            // The cell size is not asked for: clsProcLanduse takes each grid's own.
            clsProject project = new clsProject(txtBasin.Text, txtLanduse.Text, txtImpervious.Text, txtElev.Text,
                txtSoil.Text, cboUnits.SelectedIndex, 0);

            Soils = Path.GetExtension(project.SoilLayer).ToLower() == ".shp" ? 0 : 1;
            procSink = txtSink.Text.Trim().Length > 0;
            LandUseType = cboLanduse.SelectedIndex;
            dtLand = new DataTable();
            dtSoils = new DataTable();
            dtElev = new DataTable();
            dtSink = new DataTable();
            dtSink.Columns.Add("Subbasin", typeof(string));
            dtSink.Columns.Add("LUCODE", typeof(string));
            dtSink.Columns.Add("AREA", typeof(double));

            lblStatus.Text = "Processing ...";
            statusStrip.Refresh();
            new clsProcLanduse(this, project.SubbasinLayer, project.LanduseGrid, project.ImperviousGrid,
                project.ElevationGrid, project.SoilLayer, txtSink.Text.Trim(), project.Units);
        }
    }
}
