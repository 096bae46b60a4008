using System.Windows.Forms;

namespace LSPCGIS
{
    partial class frmGIS
    {
        internal TextBox txtBasin, txtLanduse, txtImpervious, txtElev, txtSoil, txtSink;
        internal ComboBox cboUnits, cboLanduse;
        internal Button btnRun;
        public StatusStrip statusStrip;
        public ToolStripStatusLabel lblStatus;

        private void InitializeComponent()
        {
            const string shp = "Shapefiles (*.shp)|*.shp", tif = "GeoTIFF (*.tif)|*.tif";
            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 3, Padding = new Padding(8) };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 190));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 36));

            txtBasin = AddFileRow(table, "Subbasins (shapefile)", shp);
            txtLanduse = AddFileRow(table, "Land use (GeoTIFF)", tif);
            txtImpervious = AddFileRow(table, "Impervious % (GeoTIFF)", tif);
            txtElev = AddFileRow(table, "Elevation (GeoTIFF)", tif);
            txtSoil = AddFileRow(table, "Soils (shapefile or grid)", shp + "|" + tif + "|All files (*.*)|*.*");
            txtSink = AddFileRow(table, "Sinkholes (shapefile, optional)", shp);

            cboUnits = AddChoiceRow(table, "Elevation units", new object[] { "Centimeters", "Feet", "Meters" }, 2);
            cboLanduse = AddChoiceRow(table, "Land use type", new object[] { "NLCD", "FLUCCS", "GLUT", "USER" }, 0);

            btnRun = new Button { Text = "Run", Width = 90 };
            btnRun.Click += btnRun_Click;
            table.Controls.Add(btnRun, 1, table.RowCount++);

            lblStatus = new ToolStripStatusLabel("Ready");
            statusStrip = new StatusStrip();
            statusStrip.Items.Add(lblStatus);

            Controls.Add(table);
            Controls.Add(statusStrip);
            ClientSize = new System.Drawing.Size(640, 330);
            Text = "LSPC GIS tabulation";
        }

        private TextBox AddFileRow(TableLayoutPanel table, string caption, string filter)
        {
            TextBox box = new TextBox { Dock = DockStyle.Fill };
            Button browse = new Button { Text = "...", Width = 30 };
            browse.Click += (s, e) => Browse(box, filter);
            table.Controls.Add(new Label { Text = caption, AutoSize = true, Anchor = AnchorStyles.Left }, 0, table.RowCount);
            table.Controls.Add(box, 1, table.RowCount);
            table.Controls.Add(browse, 2, table.RowCount++);
            return box;
        }

        private ComboBox AddChoiceRow(TableLayoutPanel table, string caption, object[] items, int selected)
        {
            ComboBox combo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 150 };
            combo.Items.AddRange(items);
            combo.SelectedIndex = selected;
            table.Controls.Add(new Label { Text = caption, AutoSize = true, Anchor = AnchorStyles.Left }, 0, table.RowCount);
            table.Controls.Add(combo, 1, table.RowCount++);
            return combo;
        }
    }
}
