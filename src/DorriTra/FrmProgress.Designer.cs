namespace DorriTra
{
    public partial class FrmProgress : System.Windows.Forms.Form
    {

        //Form overrides dispose to clean up the component list.
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                    components.Dispose();
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        //Required by the Windows Form Designer
        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            ProgressBar1 = new System.Windows.Forms.ProgressBar();
            lblStatus = new System.Windows.Forms.Label();
            SuspendLayout();
            // 
            // ProgressBar1
            // 
            ProgressBar1.Dock = System.Windows.Forms.DockStyle.Bottom;
            ProgressBar1.ForeColor = System.Drawing.Color.SpringGreen;
            ProgressBar1.Location = new System.Drawing.Point(0, 60);
            ProgressBar1.Name = "ProgressBar1";
            ProgressBar1.Size = new System.Drawing.Size(614, 20);
            ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            ProgressBar1.TabIndex = 0;
            // 
            // lblStatus
            // 
            lblStatus.Dock = System.Windows.Forms.DockStyle.Top;
            lblStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.8f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            lblStatus.ForeColor = System.Drawing.Color.White;
            lblStatus.Location = new System.Drawing.Point(0, 0);
            lblStatus.Name = "lblStatus";
            lblStatus.Size = new System.Drawing.Size(614, 57);
            lblStatus.TabIndex = 1;
            lblStatus.Text = "Sending mail to:";
            lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // FrmProgress
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(8f, 16f);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            BackColor = System.Drawing.Color.Teal;
            ClientSize = new System.Drawing.Size(614, 80);
            Controls.Add(lblStatus);
            Controls.Add(ProgressBar1);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            Name = "FrmProgress";
            StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            Text = "Progress Status";
            ResumeLayout(false);
        }

        internal System.Windows.Forms.ProgressBar ProgressBar1;
        internal System.Windows.Forms.Label lblStatus;
    }
}
