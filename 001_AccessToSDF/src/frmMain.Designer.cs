namespace AccessToSDF
{
    partial class frmMain
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMain));
            this.txtCommandLine = new System.Windows.Forms.TextBox();
            this.btnExport = new System.Windows.Forms.Button();
            this.txtAccessFile = new System.Windows.Forms.TextBox();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.btnSelectAccessFile = new System.Windows.Forms.Button();
            this.lblAccessFile = new System.Windows.Forms.Label();
            this.lblSDFFile = new System.Windows.Forms.Label();
            this.txtSDFFile = new System.Windows.Forms.TextBox();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.btnSelectSDFFile = new System.Windows.Forms.Button();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.purchaseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.registerToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.menuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtCommandLine
            // 
            this.txtCommandLine.Location = new System.Drawing.Point(12, 198);
            this.txtCommandLine.Multiline = true;
            this.txtCommandLine.Name = "txtCommandLine";
            this.txtCommandLine.Size = new System.Drawing.Size(576, 26);
            this.txtCommandLine.TabIndex = 0;
            this.txtCommandLine.Text = "DataPortCmd.exe /v /le=a2007 /ld=D:\\Archives\\Primary\\Data\\Database\\jdoe.accdb /s" +
    "F=D:\\JdoeDB.sdf /ae";
            // 
            // btnExport
            // 
            this.btnExport.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnExport.Location = new System.Drawing.Point(394, 148);
            this.btnExport.Name = "btnExport";
            this.btnExport.Size = new System.Drawing.Size(74, 33);
            this.btnExport.TabIndex = 1;
            this.btnExport.Text = "Export";
            this.btnExport.UseVisualStyleBackColor = true;
            this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
            // 
            // txtAccessFile
            // 
            this.txtAccessFile.Location = new System.Drawing.Point(14, 55);
            this.txtAccessFile.Name = "txtAccessFile";
            this.txtAccessFile.Size = new System.Drawing.Size(454, 20);
            this.txtAccessFile.TabIndex = 2;
            this.txtAccessFile.Text = "D:\\Archives\\Primary\\Data\\Database\\jdoe.accdb";
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // btnSelectAccessFile
            // 
            this.btnSelectAccessFile.Location = new System.Drawing.Point(484, 47);
            this.btnSelectAccessFile.Name = "btnSelectAccessFile";
            this.btnSelectAccessFile.Size = new System.Drawing.Size(104, 35);
            this.btnSelectAccessFile.TabIndex = 3;
            this.btnSelectAccessFile.Text = "Select Access File";
            this.btnSelectAccessFile.UseVisualStyleBackColor = true;
            this.btnSelectAccessFile.Click += new System.EventHandler(this.btnSelectAccessFile_Click);
            // 
            // lblAccessFile
            // 
            this.lblAccessFile.Location = new System.Drawing.Point(14, 36);
            this.lblAccessFile.Name = "lblAccessFile";
            this.lblAccessFile.Size = new System.Drawing.Size(72, 16);
            this.lblAccessFile.TabIndex = 5;
            this.lblAccessFile.Text = "Access File";
            // 
            // lblSDFFile
            // 
            this.lblSDFFile.Location = new System.Drawing.Point(14, 85);
            this.lblSDFFile.Name = "lblSDFFile";
            this.lblSDFFile.Size = new System.Drawing.Size(72, 16);
            this.lblSDFFile.TabIndex = 6;
            this.lblSDFFile.Text = "SDF File";
            // 
            // txtSDFFile
            // 
            this.txtSDFFile.Location = new System.Drawing.Point(14, 104);
            this.txtSDFFile.Name = "txtSDFFile";
            this.txtSDFFile.Size = new System.Drawing.Size(451, 20);
            this.txtSDFFile.TabIndex = 7;
            this.txtSDFFile.Text = "D:\\Jdoe.SDF";
            // 
            // btnSelectSDFFile
            // 
            this.btnSelectSDFFile.Location = new System.Drawing.Point(484, 96);
            this.btnSelectSDFFile.Name = "btnSelectSDFFile";
            this.btnSelectSDFFile.Size = new System.Drawing.Size(104, 35);
            this.btnSelectSDFFile.TabIndex = 8;
            this.btnSelectSDFFile.Text = "Select SDF File";
            this.btnSelectSDFFile.UseVisualStyleBackColor = true;
            this.btnSelectSDFFile.Click += new System.EventHandler(this.btnSelectSDFFile_Click);
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.helpToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(603, 24);
            this.menuStrip1.TabIndex = 9;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.exitToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.fileToolStripMenuItem.Text = "&File";
            // 
            // exitToolStripMenuItem
            // 
            this.exitToolStripMenuItem.Image = global::AccessToSDF.Properties.Resources.EXIT;
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Size = new System.Drawing.Size(92, 22);
            this.exitToolStripMenuItem.Text = "E&xit";
            this.exitToolStripMenuItem.Click += new System.EventHandler(this.exitToolStripMenuItem_Click);
            // 
            // helpToolStripMenuItem
            // 
            this.helpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.purchaseToolStripMenuItem,
            this.registerToolStripMenuItem});
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Size = new System.Drawing.Size(44, 20);
            this.helpToolStripMenuItem.Text = "&Help";
            // 
            // purchaseToolStripMenuItem
            // 
            this.purchaseToolStripMenuItem.Image = global::AccessToSDF.Properties.Resources.Money;
            this.purchaseToolStripMenuItem.Name = "purchaseToolStripMenuItem";
            this.purchaseToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
            this.purchaseToolStripMenuItem.Text = "&Purchase";
            this.purchaseToolStripMenuItem.Click += new System.EventHandler(this.purchaseToolStripMenuItem_Click);
            // 
            // registerToolStripMenuItem
            // 
            this.registerToolStripMenuItem.Image = global::AccessToSDF.Properties.Resources.Key;
            this.registerToolStripMenuItem.Name = "registerToolStripMenuItem";
            this.registerToolStripMenuItem.Size = new System.Drawing.Size(122, 22);
            this.registerToolStripMenuItem.Text = "Register";
            this.registerToolStripMenuItem.Click += new System.EventHandler(this.registerToolStripMenuItem_Click);
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(603, 247);
            this.Controls.Add(this.btnSelectSDFFile);
            this.Controls.Add(this.txtSDFFile);
            this.Controls.Add(this.lblSDFFile);
            this.Controls.Add(this.lblAccessFile);
            this.Controls.Add(this.btnSelectAccessFile);
            this.Controls.Add(this.txtAccessFile);
            this.Controls.Add(this.btnExport);
            this.Controls.Add(this.txtCommandLine);
            this.Controls.Add(this.menuStrip1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.menuStrip1;
            this.MaximizeBox = false;
            this.Name = "frmMain";
            this.Text = "AccessToSDF";
            this.Load += new System.EventHandler(this.frmMain_Load);
            this.Activated += new System.EventHandler(this.frmMain_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmMain_FormClosing);
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.TextBox txtCommandLine;
        private System.Windows.Forms.Button btnExport;
        private System.Windows.Forms.TextBox txtAccessFile;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.Button btnSelectAccessFile;
        private System.Windows.Forms.Label lblAccessFile;
        private System.Windows.Forms.Label lblSDFFile;
        private System.Windows.Forms.TextBox txtSDFFile;
        private System.Windows.Forms.SaveFileDialog saveFileDialog1;
        private System.Windows.Forms.Button btnSelectSDFFile;
        private System.Windows.Forms.MenuStrip menuStrip1;
        private System.Windows.Forms.ToolStripMenuItem fileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem exitToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem helpToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem registerToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem purchaseToolStripMenuItem;
    }
}
