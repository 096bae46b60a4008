namespace LSPCnwmClient
{
    partial class NWMClient
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label lblNWM;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblNWM = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblNWM
            // 
            this.lblNWM.AutoSize = true;
            this.lblNWM.Location = new System.Drawing.Point(23, 27);
            this.lblNWM.Name = "lblNWM";
            this.lblNWM.Size = new System.Drawing.Size(46, 17);
            this.lblNWM.TabIndex = 0;
            this.lblNWM.Text = "label1";
            // 
            // NWMClient
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(490, 85);
            this.Controls.Add(this.lblNWM);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "NWMClient";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Downloading NWM Timeseries ...";
            this.Activated += new System.EventHandler(this.NWMClient_Activated);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
