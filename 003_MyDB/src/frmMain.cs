/*
 * Builds the main movie library window. The left side holds a filter builder and saved filter
 * names, a tab control with an image preview and a table/field editor, and folder boxes for cover
 * art and trailers. The right side holds a paged grid under a menu bar and a toolbar of 68x68
 * image buttons. Each field holds one control; InitializeComponent creates them, sets their
 * properties, hooks their events to frmMain handlers and adds them to the form or their
 * containers.
 */
using System;
using System.IO;
using System.Data.OleDb;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime;
using JRO;
using Microsoft.Win32;

namespace MyDB
{
    public partial class frmMain : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Button btnDeleteFilter;
        /// <summary>
        /// Starts hidden beside cboCondOp. As a drop-down list it accepts only "True" or "False".
        /// </summary>
        private ComboBox cboTrueFalse;
        private ComboBox cboFilterName;
        private SaveFileDialog saveFileDialog1;
        private TextBox txtFilter;
        private OpenFileDialog openFileDialog1;
        private Button btnAddCriteria;
		private FontDialog fontDialog1;
        private Button btnClearCriteria;
        /// <summary>
        /// Sits almost exactly over txtCriteria at the same width and starts hidden, so at start-up
        /// the text box is the visible criteria input.
        /// </summary>
        private ComboBox cboCriteria;
        private Button btnSelectPath;
        private DataGridView userDataGridView;
        private TextBox txtCriteria;
        private ComboBox cboAND_OR;
        private Label lblCoverArtsFolder;
        /// <summary>
        /// Handlers see the choice as SelectedIndex, so the nine items' order is the contract: 0 is
        /// "Any Part of Field", 8 is "Not Part of Field".
        /// </summary>
        private ComboBox cboCondOp;
        /// <summary>
        /// Shares the strip at y 96–97 with prgProgress and lblNumMoviesPerPage, and starts hidden
        /// like that label.
        /// </summary>
        private Label lblRecordsDisplayed;
        private Label lblFilter;
        private ColorDialog colorDialog1;
        /// <summary>
        /// Items are the strings "1" to "50" in order, so SelectedIndex is the page size minus one;
        /// index 9 holds "10".
        /// </summary>
        private ComboBox cmbNoOfRecords;
        private ToolTip toolTip1;
        private Button btnLoadOriginalFields;
        private Button btnRemImgField;
        private Button btnModifyField;
        private Button btnSetImgField;
        private Button btnClearAllLinks;
        private Button btnClearLinkField;
        /// <summary>
        /// Wires both Click and DoubleClick, and a double-click raises Click first, so both
        /// handlers run.
        /// </summary>
        private ListBox lstFields;
        private Button btnDeleteField;
        private TextBox txtFieldLength;
        /// <summary>
        /// Not a drop-down list, so the user can type a type name outside the nine listed ones.
        /// </summary>
        private ComboBox cboDataType;
        private Button btnAddField;
        private TextBox txtAddField;
        private ComboBox cmbTables;
        private Button btnLoad;
        private CheckBox chkAutoPrompt;
        /// <summary>
        /// Right-aligned so the end of a long folder path stays visible; typed keys go through
        /// txtImageFolder_KeyPress.
        /// </summary>
        private TextBox txtImageFolder;
        /// <summary>
        /// Has no event handler, so its state is read only when some other action looks at Checked.
        /// </summary>
        private CheckBox chkAsPrimaryKey;
        private Button btnFindMovie;
        private Button btnTrailer;
        /// <summary>
        /// Zoom keeps the image's aspect ratio while the box, anchored on all sides inside panel1,
        /// resizes.
        /// </summary>
        private PictureBox picLogo;
        private ComboBox cboImgFields;
        private TextBox txtTrailerFolder;
        private Label lblRecsPerPage;
        private ToolStripSeparator toolStripSeparator11;
        private ToolStripSeparator toolStripSeparator9;
        private MenuStrip menuStrip1;
        private ToolStripMenuItem fileToolStripMenuItem;
        private ToolStripMenuItem resetTableValuesToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator4;
        private ToolStripMenuItem exitToolStripMenuItem;
        private ToolStripMenuItem toolStripMenuItem1;
        private ToolStripMenuItem optionsToolStripMenuItem;
        /// <summary>
        /// CheckOnClick toggles Checked and no Click handler is attached, so this option, like the
        /// next item, exists only as its Checked state.
        /// </summary>
        private ToolStripMenuItem GoToLastRecordAutomatically;
        private ToolStripMenuItem runLastFilterAutomaticallyToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripMenuItem compactDatabaseToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator3;
        private ToolStripMenuItem importDataFromExcelToolStripMenuItem;
        private ToolStripMenuItem exportDataToFlatFileToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator10;
        private ToolStripMenuItem Access2SDFConfiguration;
        private ToolStripMenuItem toolStripMenuItem2;
        private ToolStripMenuItem setColumnFontToolStripMenuItem;
        private ToolStripMenuItem setColumnHeadingsColorToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator12;
        private ToolStripMenuItem setRowsFontToolStripMenuItem;
        private ToolStripMenuItem setRowsColorToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripMenuItem setColumnsFontColorToolStripMenuItem;
        private ToolStripMenuItem setColumnsBackgroundColorToolStripMenuItem;
        private ToolStripMenuItem toolStripExportToPDA;
        private ToolStripMenuItem helpToolStripMenuItem;
        private ToolStripMenuItem toolStripRegister;
        private ToolStripMenuItem toolStripEnterRegCode;
        private ToolStripMenuItem toolStripMenuContents;
        private ToolStripMenuItem aboutDesktopPhotoDBToolStripMenuItem;
        private ToolStripSeparator toolStripSeparator5;
        private ToolStripMenuItem defaultDateForNULLDateTimeFieldToolStripMenuItem;
        private FolderBrowserDialog folderBrowserDialog1;
        private TabControl tabControl1;
        private TabPage tabPage1;
        private Panel panel1;
        private TabPage tabPage2;
        private Label lblImageFields;
        /// <summary>
        /// Child locations are relative to this group box, which sits on the Advanced tab.
        /// </summary>
        private GroupBox grpSqlServers;
        private Button btnDown;
        private Button btnUp;
        private Label label2;
        private Label lblDataType;
        private Label lblFieldName;
        private ToolStrip toolStrip1;
        private ToolStripButton toolStripButton_Exit;
        /// <summary>
        /// Right-aligned items are laid out from the right edge in collection order, so Exit is
        /// rightmost and First page ends up leftmost of the five.
        /// </summary>
        private ToolStripButton toolStripButton_LastPage;
        private ToolStripButton toolStripButton_NextPage;
        private ToolStripButton toolStripButton_PreviousPage;
        private ToolStripButton toolStripButton_FirstPage;
        private ToolStripButton toolStripButton_AddMovie;
        private ToolStripButton toolStripButton_CaptureImage;
        private ToolStripButton toolStripButton_Copy;
        private ToolStripButton toolStripButton_Refresh;
        private ToolStripButton toolStripButton_Delete;
        private ToolStripButton toolStripButton_AutoPopulate;
        private ToolStripButton toolStripButton1;
        private ProgressBar prgProgress;
        private Label lblNumMoviesPerPage;
        private Button btnSelectTrailerFolder;
        private Label lblTrailerFolder;
        /// <summary>
        /// No DataSource is set here, so the grid is not bound to it by this method.
        /// </summary>
        private BindingSource bindingSource1;
        /// <summary>
        /// Before any property is set, layout is suspended and the grid, picture box and binding
        /// source enter BeginInit. They are released in reverse order at the end, so a setting
        /// moved outside that window applies mid-layout. KeyPreview is set so frmMain_KeyDown
        /// sees keys before the focused control does.
        /// </summary>
        void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMain));
            this.btnDeleteFilter = new System.Windows.Forms.Button();
            this.cboTrueFalse = new System.Windows.Forms.ComboBox();
            this.cboFilterName = new System.Windows.Forms.ComboBox();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.txtFilter = new System.Windows.Forms.TextBox();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.btnAddCriteria = new System.Windows.Forms.Button();
            this.fontDialog1 = new System.Windows.Forms.FontDialog();
            this.btnClearCriteria = new System.Windows.Forms.Button();
            this.cboCriteria = new System.Windows.Forms.ComboBox();
            this.btnSelectPath = new System.Windows.Forms.Button();
            this.userDataGridView = new System.Windows.Forms.DataGridView();
            this.txtCriteria = new System.Windows.Forms.TextBox();
            this.cboAND_OR = new System.Windows.Forms.ComboBox();
            this.lblCoverArtsFolder = new System.Windows.Forms.Label();
            this.cboCondOp = new System.Windows.Forms.ComboBox();
            this.lblRecordsDisplayed = new System.Windows.Forms.Label();
            this.lblFilter = new System.Windows.Forms.Label();
            this.colorDialog1 = new System.Windows.Forms.ColorDialog();
            this.cmbNoOfRecords = new System.Windows.Forms.ComboBox();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.btnLoadOriginalFields = new System.Windows.Forms.Button();
            this.btnRemImgField = new System.Windows.Forms.Button();
            this.btnModifyField = new System.Windows.Forms.Button();
            this.btnSetImgField = new System.Windows.Forms.Button();
            this.btnClearAllLinks = new System.Windows.Forms.Button();
            this.btnClearLinkField = new System.Windows.Forms.Button();
            this.lstFields = new System.Windows.Forms.ListBox();
            this.btnDeleteField = new System.Windows.Forms.Button();
            this.txtFieldLength = new System.Windows.Forms.TextBox();
            this.cboDataType = new System.Windows.Forms.ComboBox();
            this.btnAddField = new System.Windows.Forms.Button();
            this.txtAddField = new System.Windows.Forms.TextBox();
            this.cmbTables = new System.Windows.Forms.ComboBox();
            this.btnLoad = new System.Windows.Forms.Button();
            this.chkAutoPrompt = new System.Windows.Forms.CheckBox();
            this.txtImageFolder = new System.Windows.Forms.TextBox();
            this.chkAsPrimaryKey = new System.Windows.Forms.CheckBox();
            this.btnFindMovie = new System.Windows.Forms.Button();
            this.btnTrailer = new System.Windows.Forms.Button();
            this.picLogo = new System.Windows.Forms.PictureBox();
            this.cboImgFields = new System.Windows.Forms.ComboBox();
            this.txtTrailerFolder = new System.Windows.Forms.TextBox();
            this.lblRecsPerPage = new System.Windows.Forms.Label();
            this.toolStripSeparator11 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
            this.menuStrip1 = new System.Windows.Forms.MenuStrip();
            this.fileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.resetTableValuesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.exitToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.optionsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.GoToLastRecordAutomatically = new System.Windows.Forms.ToolStripMenuItem();
            this.runLastFilterAutomaticallyToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.defaultDateForNULLDateTimeFieldToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.compactDatabaseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.importDataFromExcelToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exportDataToFlatFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator10 = new System.Windows.Forms.ToolStripSeparator();
            this.Access2SDFConfiguration = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItem2 = new System.Windows.Forms.ToolStripMenuItem();
            this.setColumnFontToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.setColumnHeadingsColorToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator12 = new System.Windows.Forms.ToolStripSeparator();
            this.setRowsFontToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.setRowsColorToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.setColumnsFontColorToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.setColumnsBackgroundColorToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripExportToPDA = new System.Windows.Forms.ToolStripMenuItem();
            this.helpToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripRegister = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripEnterRegCode = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuContents = new System.Windows.Forms.ToolStripMenuItem();
            this.aboutDesktopPhotoDBToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.folderBrowserDialog1 = new System.Windows.Forms.FolderBrowserDialog();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.panel1 = new System.Windows.Forms.Panel();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.lblImageFields = new System.Windows.Forms.Label();
            this.grpSqlServers = new System.Windows.Forms.GroupBox();
            this.btnDown = new System.Windows.Forms.Button();
            this.btnUp = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.lblDataType = new System.Windows.Forms.Label();
            this.lblFieldName = new System.Windows.Forms.Label();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolStripButton_Exit = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton_LastPage = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton_NextPage = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton_PreviousPage = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton_FirstPage = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton_AddMovie = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton_CaptureImage = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton_Copy = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton_Refresh = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton_Delete = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton_AutoPopulate = new System.Windows.Forms.ToolStripButton();
            this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
            this.prgProgress = new System.Windows.Forms.ProgressBar();
            this.lblNumMoviesPerPage = new System.Windows.Forms.Label();
            this.bindingSource1 = new System.Windows.Forms.BindingSource(this.components);
            this.btnSelectTrailerFolder = new System.Windows.Forms.Button();
            this.lblTrailerFolder = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.userDataGridView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
            this.menuStrip1.SuspendLayout();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.grpSqlServers.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).BeginInit();
            this.SuspendLayout();
            // 
            // btnDeleteFilter
            // 
            this.btnDeleteFilter.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDeleteFilter.ForeColor = System.Drawing.Color.Black;
            this.btnDeleteFilter.Location = new System.Drawing.Point(218, 515);
            this.btnDeleteFilter.Name = "btnDeleteFilter";
            this.btnDeleteFilter.Size = new System.Drawing.Size(49, 23);
            this.btnDeleteFilter.TabIndex = 89;
            this.btnDeleteFilter.Text = "Delete";
            this.toolTip1.SetToolTip(this.btnDeleteFilter, "Delete selected movie filter");
            this.btnDeleteFilter.UseVisualStyleBackColor = true;
            this.btnDeleteFilter.Click += new System.EventHandler(this.btnDeleteFilter_Click);
            // 
            // cboTrueFalse
            // 
            this.cboTrueFalse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboTrueFalse.FormattingEnabled = true;
            this.cboTrueFalse.Items.AddRange(new object[] {
            "True",
            "False"});
            this.cboTrueFalse.Location = new System.Drawing.Point(263, 458);
            this.cboTrueFalse.Name = "cboTrueFalse";
            this.cboTrueFalse.Size = new System.Drawing.Size(79, 21);
            this.cboTrueFalse.TabIndex = 87;
            this.toolTip1.SetToolTip(this.cboTrueFalse, "True or false");
            this.cboTrueFalse.Visible = false;
            // 
            // cboFilterName
            // 
            this.cboFilterName.FormattingEnabled = true;
            this.cboFilterName.Location = new System.Drawing.Point(9, 517);
            this.cboFilterName.Name = "cboFilterName";
            this.cboFilterName.Size = new System.Drawing.Size(159, 21);
            this.cboFilterName.TabIndex = 86;
            this.toolTip1.SetToolTip(this.cboFilterName, "Filter name");
            this.cboFilterName.SelectedIndexChanged += new System.EventHandler(this.cboFilterName_SelectedIndexChanged);
            this.cboFilterName.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.cboFilterName_KeyPress);
            // 
            // txtFilter
            // 
            this.txtFilter.Location = new System.Drawing.Point(9, 544);
            this.txtFilter.Multiline = true;
            this.txtFilter.Name = "txtFilter";
            this.txtFilter.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtFilter.Size = new System.Drawing.Size(254, 44);
            this.txtFilter.TabIndex = 75;
            this.toolTip1.SetToolTip(this.txtFilter, "Filter");
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // btnAddCriteria
            // 
            this.btnAddCriteria.Location = new System.Drawing.Point(188, 481);
            this.btnAddCriteria.Name = "btnAddCriteria";
            this.btnAddCriteria.Size = new System.Drawing.Size(77, 28);
            this.btnAddCriteria.TabIndex = 80;
            this.btnAddCriteria.Text = "Add Criteria";
            this.toolTip1.SetToolTip(this.btnAddCriteria, "Add criteria");
            this.btnAddCriteria.UseVisualStyleBackColor = true;
            this.btnAddCriteria.Click += new System.EventHandler(this.btnAddCriteria_Click);
            // 
            // btnClearCriteria
            // 
            this.btnClearCriteria.Location = new System.Drawing.Point(174, 515);
            this.btnClearCriteria.Name = "btnClearCriteria";
            this.btnClearCriteria.Size = new System.Drawing.Size(41, 23);
            this.btnClearCriteria.TabIndex = 82;
            this.btnClearCriteria.Text = "Clear";
            this.toolTip1.SetToolTip(this.btnClearCriteria, "Clear currently selected movie filter");
            this.btnClearCriteria.UseCompatibleTextRendering = true;
            this.btnClearCriteria.UseVisualStyleBackColor = true;
            this.btnClearCriteria.Click += new System.EventHandler(this.btnClearCriteria_Click);
            // 
            // cboCriteria
            // 
            this.cboCriteria.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCriteria.FormattingEnabled = true;
            this.cboCriteria.Location = new System.Drawing.Point(9, 485);
            this.cboCriteria.Name = "cboCriteria";
            this.cboCriteria.Size = new System.Drawing.Size(172, 21);
            this.cboCriteria.TabIndex = 83;
            this.toolTip1.SetToolTip(this.cboCriteria, "Tables in database");
            this.cboCriteria.Visible = false;
            // 
            // btnSelectPath
            // 
            this.btnSelectPath.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnSelectPath.Location = new System.Drawing.Point(315, 594);
            this.btnSelectPath.Name = "btnSelectPath";
            this.btnSelectPath.Size = new System.Drawing.Size(27, 23);
            this.btnSelectPath.TabIndex = 65;
            this.btnSelectPath.Text = "...";
            this.btnSelectPath.UseVisualStyleBackColor = true;
            this.btnSelectPath.Click += new System.EventHandler(this.btnSelectPath_Click);
            // 
            // userDataGridView
            // 
            this.userDataGridView.AllowUserToOrderColumns = true;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.ForeColor = System.Drawing.Color.Black;
            this.userDataGridView.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
            this.userDataGridView.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.userDataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.userDataGridView.EnableHeadersVisualStyles = false;
            this.userDataGridView.Location = new System.Drawing.Point(348, 120);
            this.userDataGridView.Name = "userDataGridView";
            this.userDataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.userDataGridView.Size = new System.Drawing.Size(646, 520);
            this.userDataGridView.TabIndex = 73;
            this.toolTip1.SetToolTip(this.userDataGridView, "Movie page");
            this.userDataGridView.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.userDataGridView_CellLeave);
            this.userDataGridView.DoubleClick += new System.EventHandler(this.userDataGridView_DoubleClick);
            this.userDataGridView.RowLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.userDataGridView_RowLeave);
            this.userDataGridView.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.userDataGridView_CellEndEdit);
            this.userDataGridView.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.userDataGridView_CellClick);
            this.userDataGridView.RowHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.userDataGridView_RowHeaderMouseClick);
            this.userDataGridView.ColumnWidthChanged += new System.Windows.Forms.DataGridViewColumnEventHandler(this.userDataGridView_ColumnWidthChanged);
            // 
            // txtCriteria
            // 
            this.txtCriteria.Location = new System.Drawing.Point(9, 486);
            this.txtCriteria.Name = "txtCriteria";
            this.txtCriteria.Size = new System.Drawing.Size(172, 20);
            this.txtCriteria.TabIndex = 76;
            this.toolTip1.SetToolTip(this.txtCriteria, "Criteria");
            // 
            // cboAND_OR
            // 
            this.cboAND_OR.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAND_OR.FormatString = "N2";
            this.cboAND_OR.FormattingEnabled = true;
            this.cboAND_OR.Items.AddRange(new object[] {
            "OR",
            "AND"});
            this.cboAND_OR.Location = new System.Drawing.Point(45, 458);
            this.cboAND_OR.Name = "cboAND_OR";
            this.cboAND_OR.Size = new System.Drawing.Size(57, 21);
            this.cboAND_OR.TabIndex = 81;
            this.toolTip1.SetToolTip(this.cboAND_OR, "Logical operator");
            // 
            // lblCoverArtsFolder
            // 
            this.lblCoverArtsFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblCoverArtsFolder.Location = new System.Drawing.Point(9, 596);
            this.lblCoverArtsFolder.Name = "lblCoverArtsFolder";
            this.lblCoverArtsFolder.Size = new System.Drawing.Size(93, 18);
            this.lblCoverArtsFolder.TabIndex = 62;
            this.lblCoverArtsFolder.Text = "Cover Arts Folder:";
            // 
            // cboCondOp
            // 
            this.cboCondOp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCondOp.FormattingEnabled = true;
            this.cboCondOp.Items.AddRange(new object[] {
            "Any Part of Field",
            "Whole Field",
            "Start of Field",
            "Greater Than",
            "Greater Than or Equal To",
            "Less Than",
            "Less Than or Equal To",
            "Not Equal To",
            "Not Part of Field"});
            this.cboCondOp.Location = new System.Drawing.Point(110, 458);
            this.cboCondOp.Name = "cboCondOp";
            this.cboCondOp.Size = new System.Drawing.Size(144, 21);
            this.cboCondOp.TabIndex = 74;
            this.toolTip1.SetToolTip(this.cboCondOp, "Match on");
            // 
            // lblRecordsDisplayed
            // 
            this.lblRecordsDisplayed.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblRecordsDisplayed.ForeColor = System.Drawing.Color.Maroon;
            this.lblRecordsDisplayed.Location = new System.Drawing.Point(348, 97);
            this.lblRecordsDisplayed.Name = "lblRecordsDisplayed";
            this.lblRecordsDisplayed.Size = new System.Drawing.Size(307, 18);
            this.lblRecordsDisplayed.TabIndex = 72;
            this.lblRecordsDisplayed.Text = "Number of movies";
            this.lblRecordsDisplayed.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lblRecordsDisplayed.Visible = false;
            // 
            // lblFilter
            // 
            this.lblFilter.AutoSize = true;
            this.lblFilter.Location = new System.Drawing.Point(9, 460);
            this.lblFilter.Name = "lblFilter";
            this.lblFilter.Size = new System.Drawing.Size(32, 13);
            this.lblFilter.TabIndex = 79;
            this.lblFilter.Text = "Filter:";
            this.lblFilter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cmbNoOfRecords
            // 
            this.cmbNoOfRecords.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmbNoOfRecords.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbNoOfRecords.FormatString = "N2";
            this.cmbNoOfRecords.FormattingEnabled = true;
            this.cmbNoOfRecords.Items.AddRange(new object[] {
            "1",
            "2",
            "3",
            "4",
            "5",
            "6",
            "7",
            "8",
            "9",
            "10",
            "11",
            "12",
            "13",
            "14",
            "15",
            "16",
            "17",
            "18",
            "19",
            "20",
            "21",
            "22",
            "23",
            "24",
            "25",
            "26",
            "27",
            "28",
            "29",
            "30",
            "31",
            "32",
            "33",
            "34",
            "35",
            "36",
            "37",
            "38",
            "39",
            "40",
            "41",
            "42",
            "43",
            "44",
            "45",
            "46",
            "47",
            "48",
            "49",
            "50"});
            this.cmbNoOfRecords.Location = new System.Drawing.Point(937, 96);
            this.cmbNoOfRecords.Name = "cmbNoOfRecords";
            this.cmbNoOfRecords.Size = new System.Drawing.Size(57, 21);
            this.cmbNoOfRecords.TabIndex = 63;
            this.toolTip1.SetToolTip(this.cmbNoOfRecords, "Number of movies per page");
            this.cmbNoOfRecords.SelectedIndexChanged += new System.EventHandler(this.cmbNoOfRecords_SelectedIndexChanged);
            // 
            // btnLoadOriginalFields
            // 
            this.btnLoadOriginalFields.Location = new System.Drawing.Point(209, 12);
            this.btnLoadOriginalFields.Name = "btnLoadOriginalFields";
            this.btnLoadOriginalFields.Size = new System.Drawing.Size(86, 23);
            this.btnLoadOriginalFields.TabIndex = 47;
            this.btnLoadOriginalFields.Text = "&Re-Load Fields";
            this.toolTip1.SetToolTip(this.btnLoadOriginalFields, "Re-Load Original Fields");
            this.btnLoadOriginalFields.UseVisualStyleBackColor = true;
            this.btnLoadOriginalFields.Click += new System.EventHandler(this.btnLoadOriginalFields_Click);
            // 
            // btnRemImgField
            // 
            this.btnRemImgField.Location = new System.Drawing.Point(151, 181);
            this.btnRemImgField.Name = "btnRemImgField";
            this.btnRemImgField.Size = new System.Drawing.Size(147, 24);
            this.btnRemImgField.TabIndex = 45;
            this.btnRemImgField.Text = "Remove As Image Field";
            this.toolTip1.SetToolTip(this.btnRemImgField, "Remove selected field as image field");
            this.btnRemImgField.UseVisualStyleBackColor = true;
            this.btnRemImgField.Click += new System.EventHandler(this.btnRemImgField_Click);
            // 
            // btnModifyField
            // 
            this.btnModifyField.Location = new System.Drawing.Point(5, 251);
            this.btnModifyField.Name = "btnModifyField";
            this.btnModifyField.Size = new System.Drawing.Size(81, 23);
            this.btnModifyField.TabIndex = 43;
            this.btnModifyField.Text = "Modify Field";
            this.toolTip1.SetToolTip(this.btnModifyField, "Add new field");
            this.btnModifyField.UseVisualStyleBackColor = true;
            this.btnModifyField.Click += new System.EventHandler(this.btnModifyField_Click);
            // 
            // btnSetImgField
            // 
            this.btnSetImgField.Location = new System.Drawing.Point(7, 181);
            this.btnSetImgField.Name = "btnSetImgField";
            this.btnSetImgField.Size = new System.Drawing.Size(122, 24);
            this.btnSetImgField.TabIndex = 44;
            this.btnSetImgField.Text = "Set As Image Field";
            this.toolTip1.SetToolTip(this.btnSetImgField, "Set selected field as image field");
            this.btnSetImgField.UseVisualStyleBackColor = true;
            this.btnSetImgField.Click += new System.EventHandler(this.btnSetImgField_Click);
            // 
            // btnClearAllLinks
            // 
            this.btnClearAllLinks.Location = new System.Drawing.Point(125, 155);
            this.btnClearAllLinks.Name = "btnClearAllLinks";
            this.btnClearAllLinks.Size = new System.Drawing.Size(82, 20);
            this.btnClearAllLinks.TabIndex = 37;
            this.btnClearAllLinks.Text = "Clear All Links";
            this.toolTip1.SetToolTip(this.btnClearAllLinks, "Clear all linked fields");
            this.btnClearAllLinks.UseVisualStyleBackColor = true;
            this.btnClearAllLinks.Click += new System.EventHandler(this.btnClearAllLinks_Click);
            // 
            // btnClearLinkField
            // 
            this.btnClearLinkField.Location = new System.Drawing.Point(8, 154);
            this.btnClearLinkField.Name = "btnClearLinkField";
            this.btnClearLinkField.Size = new System.Drawing.Size(102, 23);
            this.btnClearLinkField.TabIndex = 36;
            this.btnClearLinkField.Text = "Clear Linked Field";
            this.toolTip1.SetToolTip(this.btnClearLinkField, "Clear selected linked field");
            this.btnClearLinkField.UseVisualStyleBackColor = true;
            this.btnClearLinkField.Click += new System.EventHandler(this.btnClearLinkField_Click);
            // 
            // lstFields
            // 
            this.lstFields.FormattingEnabled = true;
            this.lstFields.Location = new System.Drawing.Point(6, 40);
            this.lstFields.Name = "lstFields";
            this.lstFields.Size = new System.Drawing.Size(248, 108);
            this.lstFields.TabIndex = 35;
            this.toolTip1.SetToolTip(this.lstFields, "Fields in selected table");
            this.lstFields.DoubleClick += new System.EventHandler(this.lstFields_DoubleClick);
            this.lstFields.Click += new System.EventHandler(this.lstFields_Click);
            // 
            // btnDeleteField
            // 
            this.btnDeleteField.Location = new System.Drawing.Point(222, 154);
            this.btnDeleteField.Name = "btnDeleteField";
            this.btnDeleteField.Size = new System.Drawing.Size(75, 23);
            this.btnDeleteField.TabIndex = 32;
            this.btnDeleteField.Text = "Delete Field";
            this.toolTip1.SetToolTip(this.btnDeleteField, "Delete selected field");
            this.btnDeleteField.UseVisualStyleBackColor = true;
            this.btnDeleteField.Click += new System.EventHandler(this.btnDeleteField_Click);
            // 
            // txtFieldLength
            // 
            this.txtFieldLength.Location = new System.Drawing.Point(250, 225);
            this.txtFieldLength.Name = "txtFieldLength";
            this.txtFieldLength.Size = new System.Drawing.Size(45, 20);
            this.txtFieldLength.TabIndex = 31;
            this.toolTip1.SetToolTip(this.txtFieldLength, "Field length");
            // 
            // cboDataType
            // 
            this.cboDataType.FormatString = "N2";
            this.cboDataType.FormattingEnabled = true;
            this.cboDataType.Items.AddRange(new object[] {
            "INTEGER",
            "TEXT",
            "MEMO",
            "DATE",
            "CURRENCY",
            "BIT",
            "DECIMAL",
            "DOUBLE",
            "BYTE"});
            this.cboDataType.Location = new System.Drawing.Point(148, 224);
            this.cboDataType.Name = "cboDataType";
            this.cboDataType.Size = new System.Drawing.Size(93, 21);
            this.cboDataType.TabIndex = 30;
            this.toolTip1.SetToolTip(this.cboDataType, "Data type");
            this.cboDataType.SelectedIndexChanged += new System.EventHandler(this.cboDataType_SelectedIndexChanged);
            // 
            // btnAddField
            // 
            this.btnAddField.Location = new System.Drawing.Point(102, 251);
            this.btnAddField.Name = "btnAddField";
            this.btnAddField.Size = new System.Drawing.Size(69, 23);
            this.btnAddField.TabIndex = 29;
            this.btnAddField.Text = "Add Field";
            this.toolTip1.SetToolTip(this.btnAddField, "Add new field");
            this.btnAddField.UseVisualStyleBackColor = true;
            this.btnAddField.Click += new System.EventHandler(this.btnAddField_Click);
            // 
            // txtAddField
            // 
            this.txtAddField.Location = new System.Drawing.Point(5, 225);
            this.txtAddField.Name = "txtAddField";
            this.txtAddField.Size = new System.Drawing.Size(137, 20);
            this.txtAddField.TabIndex = 28;
            this.toolTip1.SetToolTip(this.txtAddField, "Field name");
            // 
            // cmbTables
            // 
            this.cmbTables.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbTables.FormattingEnabled = true;
            this.cmbTables.Location = new System.Drawing.Point(6, 13);
            this.cmbTables.Name = "cmbTables";
            this.cmbTables.Size = new System.Drawing.Size(130, 21);
            this.cmbTables.TabIndex = 7;
            this.toolTip1.SetToolTip(this.cmbTables, "Tables in database");
            this.cmbTables.SelectedIndexChanged += new System.EventHandler(this.cmbTables_SelectedIndexChanged);
            // 
            // btnLoad
            // 
            this.btnLoad.Location = new System.Drawing.Point(139, 12);
            this.btnLoad.Name = "btnLoad";
            this.btnLoad.Size = new System.Drawing.Size(70, 23);
            this.btnLoad.TabIndex = 22;
            this.btnLoad.Text = "&Load Table";
            this.toolTip1.SetToolTip(this.btnLoad, "Load selected table");
            this.btnLoad.UseVisualStyleBackColor = true;
            this.btnLoad.Click += new System.EventHandler(this.btnLoad_Click);
            // 
            // chkAutoPrompt
            // 
            this.chkAutoPrompt.AutoSize = true;
            this.chkAutoPrompt.Location = new System.Drawing.Point(266, 87);
            this.chkAutoPrompt.Name = "chkAutoPrompt";
            this.chkAutoPrompt.Size = new System.Drawing.Size(40, 17);
            this.chkAutoPrompt.TabIndex = 48;
            this.chkAutoPrompt.Text = "AP";
            this.toolTip1.SetToolTip(this.chkAutoPrompt, "Set this field to auto  prompt");
            this.chkAutoPrompt.UseVisualStyleBackColor = true;
            this.chkAutoPrompt.CheckedChanged += new System.EventHandler(this.chkAutoPrompt_CheckedChanged);
            // 
            // txtImageFolder
            // 
            this.txtImageFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.txtImageFolder.Location = new System.Drawing.Point(100, 595);
            this.txtImageFolder.Name = "txtImageFolder";
            this.txtImageFolder.Size = new System.Drawing.Size(213, 20);
            this.txtImageFolder.TabIndex = 91;
            this.txtImageFolder.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.toolTip1.SetToolTip(this.txtImageFolder, "Image folder for selected image field");
            this.txtImageFolder.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtImageFolder_KeyPress);
            // 
            // chkAsPrimaryKey
            // 
            this.chkAsPrimaryKey.AutoSize = true;
            this.chkAsPrimaryKey.Location = new System.Drawing.Point(202, 254);
            this.chkAsPrimaryKey.Name = "chkAsPrimaryKey";
            this.chkAsPrimaryKey.Size = new System.Drawing.Size(96, 17);
            this.chkAsPrimaryKey.TabIndex = 34;
            this.chkAsPrimaryKey.Text = "As Primary Key";
            this.toolTip1.SetToolTip(this.chkAsPrimaryKey, "Set selected field as primary key");
            this.chkAsPrimaryKey.UseVisualStyleBackColor = true;
            // 
            // btnFindMovie
            // 
            this.btnFindMovie.AutoSize = true;
            this.btnFindMovie.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.btnFindMovie.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.Find));
            this.btnFindMovie.Location = new System.Drawing.Point(269, 522);
            this.btnFindMovie.Name = "btnFindMovie";
            this.btnFindMovie.Size = new System.Drawing.Size(70, 70);
            this.btnFindMovie.TabIndex = 99;
            this.btnFindMovie.Text = "...";
            this.toolTip1.SetToolTip(this.btnFindMovie, "Find Movie");
            this.btnFindMovie.UseVisualStyleBackColor = true;
            this.btnFindMovie.Click += new System.EventHandler(this.btnFindMovie_Click);
            // 
            // btnTrailer
            // 
            this.btnTrailer.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.MovieProjector3));
            this.btnTrailer.Location = new System.Drawing.Point(294, 481);
            this.btnTrailer.Name = "btnTrailer";
            this.btnTrailer.Size = new System.Drawing.Size(48, 40);
            this.btnTrailer.TabIndex = 93;
            this.btnTrailer.Text = "...";
            this.toolTip1.SetToolTip(this.btnTrailer, "Play trailer");
            this.btnTrailer.UseVisualStyleBackColor = true;
            this.btnTrailer.Visible = false;
            this.btnTrailer.Click += new System.EventHandler(this.btnTrailer_Click);
            // 
            // picLogo
            // 
            this.picLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.picLogo.BackColor = System.Drawing.Color.White;
            this.picLogo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.picLogo.Cursor = System.Windows.Forms.Cursors.Hand;
            this.picLogo.Location = new System.Drawing.Point(2, 3);
            this.picLogo.Name = "picLogo";
            this.picLogo.Size = new System.Drawing.Size(232, 305);
            this.picLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.picLogo.TabIndex = 94;
            this.picLogo.TabStop = false;
            this.toolTip1.SetToolTip(this.picLogo, "Image field");
            this.picLogo.Click += new System.EventHandler(this.picLogo_Click);
            // 
            // cboImgFields
            // 
            this.cboImgFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboImgFields.FormattingEnabled = true;
            this.cboImgFields.Location = new System.Drawing.Point(90, 299);
            this.cboImgFields.Name = "cboImgFields";
            this.cboImgFields.Size = new System.Drawing.Size(226, 21);
            this.cboImgFields.TabIndex = 97;
            this.toolTip1.SetToolTip(this.cboImgFields, "Image Fields");
            // 
            // txtTrailerFolder
            // 
            this.txtTrailerFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.txtTrailerFolder.Location = new System.Drawing.Point(89, 620);
            this.txtTrailerFolder.Name = "txtTrailerFolder";
            this.txtTrailerFolder.Size = new System.Drawing.Size(224, 20);
            this.txtTrailerFolder.TabIndex = 102;
            this.txtTrailerFolder.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.toolTip1.SetToolTip(this.txtTrailerFolder, "Image folder for selected image field");
            // 
            // lblRecsPerPage
            // 
            this.lblRecsPerPage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.lblRecsPerPage.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblRecsPerPage.Location = new System.Drawing.Point(845, 667);
            this.lblRecsPerPage.Name = "lblRecsPerPage";
            this.lblRecsPerPage.Size = new System.Drawing.Size(90, 18);
            this.lblRecsPerPage.TabIndex = 61;
            this.lblRecsPerPage.Text = "Movies per page: ";
            // 
            // toolStripSeparator11
            // 
            this.toolStripSeparator11.Name = "toolStripSeparator11";
            this.toolStripSeparator11.Size = new System.Drawing.Size(195, 6);
            // 
            // toolStripSeparator9
            // 
            this.toolStripSeparator9.Name = "toolStripSeparator9";
            this.toolStripSeparator9.Size = new System.Drawing.Size(195, 6);
            // 
            // menuStrip1
            // 
            this.menuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fileToolStripMenuItem,
            this.toolStripMenuItem1,
            this.toolStripMenuItem2,
            this.toolStripExportToPDA,
            this.helpToolStripMenuItem});
            this.menuStrip1.Location = new System.Drawing.Point(0, 0);
            this.menuStrip1.Name = "menuStrip1";
            this.menuStrip1.Size = new System.Drawing.Size(1006, 24);
            this.menuStrip1.TabIndex = 60;
            this.menuStrip1.Text = "menuStrip1";
            // 
            // fileToolStripMenuItem
            // 
            this.fileToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.resetTableValuesToolStripMenuItem,
            this.toolStripSeparator4,
            this.exitToolStripMenuItem});
            this.fileToolStripMenuItem.Name = "fileToolStripMenuItem";
            this.fileToolStripMenuItem.Size = new System.Drawing.Size(37, 20);
            this.fileToolStripMenuItem.Text = "File";
            // 
            // resetTableValuesToolStripMenuItem
            // 
            this.resetTableValuesToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.ResetTableFormat));
            this.resetTableValuesToolStripMenuItem.Name = "resetTableValuesToolStripMenuItem";
            this.resetTableValuesToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.resetTableValuesToolStripMenuItem.Text = "Reset Table Format";
            this.resetTableValuesToolStripMenuItem.Click += new System.EventHandler(this.resetTableValuesToolStripMenuItem_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            this.toolStripSeparator4.Size = new System.Drawing.Size(172, 6);
            // 
            // exitToolStripMenuItem
            // 
            this.exitToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("exitToolStripMenuItem.Image")));
            this.exitToolStripMenuItem.Name = "exitToolStripMenuItem";
            this.exitToolStripMenuItem.Size = new System.Drawing.Size(175, 22);
            this.exitToolStripMenuItem.Text = "Exit";
            this.exitToolStripMenuItem.Click += new System.EventHandler(this.exitToolStripMenuItem_Click);
            // 
            // toolStripMenuItem1
            // 
            this.toolStripMenuItem1.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.optionsToolStripMenuItem,
            this.toolStripSeparator2,
            this.compactDatabaseToolStripMenuItem,
            this.toolStripSeparator3,
            this.importDataFromExcelToolStripMenuItem,
            this.exportDataToFlatFileToolStripMenuItem,
            this.toolStripSeparator10,
            this.Access2SDFConfiguration});
            this.toolStripMenuItem1.Name = "toolStripMenuItem1";
            this.toolStripMenuItem1.Size = new System.Drawing.Size(48, 20);
            this.toolStripMenuItem1.Text = "Tools";
            // 
            // optionsToolStripMenuItem
            // 
            this.optionsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.GoToLastRecordAutomatically,
            this.runLastFilterAutomaticallyToolStripMenuItem,
            this.toolStripSeparator5,
            this.defaultDateForNULLDateTimeFieldToolStripMenuItem});
            this.optionsToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.Recheck));
            this.optionsToolStripMenuItem.Name = "optionsToolStripMenuItem";
            this.optionsToolStripMenuItem.Size = new System.Drawing.Size(228, 22);
            this.optionsToolStripMenuItem.Text = "Options";
            // 
            // GoToLastRecordAutomatically
            // 
            this.GoToLastRecordAutomatically.CheckOnClick = true;
            this.GoToLastRecordAutomatically.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.GoToLastRecordAutomatically.Name = "GoToLastRecordAutomatically";
            this.GoToLastRecordAutomatically.Size = new System.Drawing.Size(281, 22);
            this.GoToLastRecordAutomatically.Text = "Go To Last Record Automatically";
            // 
            // runLastFilterAutomaticallyToolStripMenuItem
            // 
            this.runLastFilterAutomaticallyToolStripMenuItem.CheckOnClick = true;
            this.runLastFilterAutomaticallyToolStripMenuItem.Name = "runLastFilterAutomaticallyToolStripMenuItem";
            this.runLastFilterAutomaticallyToolStripMenuItem.Size = new System.Drawing.Size(281, 22);
            this.runLastFilterAutomaticallyToolStripMenuItem.Text = "Run Last Filter Automatically";
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            this.toolStripSeparator5.Size = new System.Drawing.Size(278, 6);
            // 
            // defaultDateForNULLDateTimeFieldToolStripMenuItem
            // 
            this.defaultDateForNULLDateTimeFieldToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.Calendar));
            this.defaultDateForNULLDateTimeFieldToolStripMenuItem.Name = "defaultDateForNULLDateTimeFieldToolStripMenuItem";
            this.defaultDateForNULLDateTimeFieldToolStripMenuItem.Size = new System.Drawing.Size(281, 22);
            this.defaultDateForNULLDateTimeFieldToolStripMenuItem.Text = "Default Date for NULL Date/Time Fields";
            this.defaultDateForNULLDateTimeFieldToolStripMenuItem.Click += new System.EventHandler(this.defaultDateForNULLDateTimeFieldToolStripMenuItem_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(225, 6);
            // 
            // compactDatabaseToolStripMenuItem
            // 
            this.compactDatabaseToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.Compact));
            this.compactDatabaseToolStripMenuItem.Name = "compactDatabaseToolStripMenuItem";
            this.compactDatabaseToolStripMenuItem.Size = new System.Drawing.Size(228, 22);
            this.compactDatabaseToolStripMenuItem.Text = "Compact Current Database";
            this.compactDatabaseToolStripMenuItem.Click += new System.EventHandler(this.compactDatabaseToolStripMenuItem_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(225, 6);
            // 
            // importDataFromExcelToolStripMenuItem
            // 
            this.importDataFromExcelToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.ImportTextFile));
            this.importDataFromExcelToolStripMenuItem.Name = "importDataFromExcelToolStripMenuItem";
            this.importDataFromExcelToolStripMenuItem.Size = new System.Drawing.Size(228, 22);
            this.importDataFromExcelToolStripMenuItem.Text = "Import Movies From Text File";
            this.importDataFromExcelToolStripMenuItem.Click += new System.EventHandler(this.importDataFromExcelToolStripMenuItem_Click);
            // 
            // exportDataToFlatFileToolStripMenuItem
            // 
            this.exportDataToFlatFileToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.ExportTextFile));
            this.exportDataToFlatFileToolStripMenuItem.Name = "exportDataToFlatFileToolStripMenuItem";
            this.exportDataToFlatFileToolStripMenuItem.Size = new System.Drawing.Size(228, 22);
            this.exportDataToFlatFileToolStripMenuItem.Text = "Export Movies To Text File";
            this.exportDataToFlatFileToolStripMenuItem.Click += new System.EventHandler(this.exportDataToFlatFileToolStripMenuItem_Click);
            // 
            // toolStripSeparator10
            // 
            this.toolStripSeparator10.Name = "toolStripSeparator10";
            this.toolStripSeparator10.Size = new System.Drawing.Size(225, 6);
            // 
            // Access2SDFConfiguration
            // 
            this.Access2SDFConfiguration.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.A2SDF1));
            this.Access2SDFConfiguration.Name = "Access2SDFConfiguration";
            this.Access2SDFConfiguration.Size = new System.Drawing.Size(228, 22);
            this.Access2SDFConfiguration.Text = "PDA Export Configuration";
            this.Access2SDFConfiguration.Click += new System.EventHandler(this.Access2SDFConfiguration_Click);
            // 
            // toolStripMenuItem2
            // 
            this.toolStripMenuItem2.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.setColumnFontToolStripMenuItem,
            this.setColumnHeadingsColorToolStripMenuItem,
            this.toolStripSeparator12,
            this.setRowsFontToolStripMenuItem,
            this.setRowsColorToolStripMenuItem,
            this.toolStripSeparator1,
            this.setColumnsFontColorToolStripMenuItem,
            this.setColumnsBackgroundColorToolStripMenuItem});
            this.toolStripMenuItem2.Name = "toolStripMenuItem2";
            this.toolStripMenuItem2.Size = new System.Drawing.Size(41, 20);
            this.toolStripMenuItem2.Text = "Grid";
            // 
            // setColumnFontToolStripMenuItem
            // 
            this.setColumnFontToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.ColumnHeadings));
            this.setColumnFontToolStripMenuItem.Name = "setColumnFontToolStripMenuItem";
            this.setColumnFontToolStripMenuItem.Size = new System.Drawing.Size(291, 22);
            this.setColumnFontToolStripMenuItem.Text = "Set Column Headings Font && Color";
            this.setColumnFontToolStripMenuItem.Click += new System.EventHandler(this.setColumnFontToolStripMenuItem_Click);
            // 
            // setColumnHeadingsColorToolStripMenuItem
            // 
            this.setColumnHeadingsColorToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.ColumnHeadingBackColor));
            this.setColumnHeadingsColorToolStripMenuItem.Name = "setColumnHeadingsColorToolStripMenuItem";
            this.setColumnHeadingsColorToolStripMenuItem.Size = new System.Drawing.Size(291, 22);
            this.setColumnHeadingsColorToolStripMenuItem.Text = "Set Column Headings Background  Color";
            this.setColumnHeadingsColorToolStripMenuItem.Click += new System.EventHandler(this.setColumnHeadingsColorToolStripMenuItem_Click);
            // 
            // toolStripSeparator12
            // 
            this.toolStripSeparator12.Name = "toolStripSeparator12";
            this.toolStripSeparator12.Size = new System.Drawing.Size(288, 6);
            // 
            // setRowsFontToolStripMenuItem
            // 
            this.setRowsFontToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.Grid));
            this.setRowsFontToolStripMenuItem.Name = "setRowsFontToolStripMenuItem";
            this.setRowsFontToolStripMenuItem.Size = new System.Drawing.Size(291, 22);
            this.setRowsFontToolStripMenuItem.Text = "Set Rows Font && Color";
            this.setRowsFontToolStripMenuItem.Click += new System.EventHandler(this.setRowsFontToolStripMenuItem_Click);
            // 
            // setRowsColorToolStripMenuItem
            // 
            this.setRowsColorToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.RowBackColor));
            this.setRowsColorToolStripMenuItem.Name = "setRowsColorToolStripMenuItem";
            this.setRowsColorToolStripMenuItem.Size = new System.Drawing.Size(291, 22);
            this.setRowsColorToolStripMenuItem.Text = "Set Rows Background Color";
            this.setRowsColorToolStripMenuItem.Click += new System.EventHandler(this.setRowsColorToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(288, 6);
            // 
            // setColumnsFontColorToolStripMenuItem
            // 
            this.setColumnsFontColorToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.ColumnFonts));
            this.setColumnsFontColorToolStripMenuItem.Name = "setColumnsFontColorToolStripMenuItem";
            this.setColumnsFontColorToolStripMenuItem.Size = new System.Drawing.Size(291, 22);
            this.setColumnsFontColorToolStripMenuItem.Text = "Set Columns Font && Color";
            this.setColumnsFontColorToolStripMenuItem.Click += new System.EventHandler(this.setColumnsFontColorToolStripMenuItem_Click);
            // 
            // setColumnsBackgroundColorToolStripMenuItem
            // 
            this.setColumnsBackgroundColorToolStripMenuItem.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.ColumnBackgroundColors));
            this.setColumnsBackgroundColorToolStripMenuItem.Name = "setColumnsBackgroundColorToolStripMenuItem";
            this.setColumnsBackgroundColorToolStripMenuItem.Size = new System.Drawing.Size(291, 22);
            this.setColumnsBackgroundColorToolStripMenuItem.Text = "Set Columns Background Color";
            this.setColumnsBackgroundColorToolStripMenuItem.Click += new System.EventHandler(this.setColumnsBackgroundColorToolStripMenuItem_Click);
            // 
            // toolStripExportToPDA
            // 
            this.toolStripExportToPDA.Name = "toolStripExportToPDA";
            this.toolStripExportToPDA.Size = new System.Drawing.Size(92, 20);
            this.toolStripExportToPDA.Text = "Export to PDA";
            this.toolStripExportToPDA.Click += new System.EventHandler(this.toolStripExportToPDA_Click);
            // 
            // helpToolStripMenuItem
            // 
            this.helpToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripRegister,
            this.toolStripEnterRegCode,
            this.toolStripSeparator9,
            this.toolStripMenuContents,
            this.toolStripSeparator11,
            this.aboutDesktopPhotoDBToolStripMenuItem});
            this.helpToolStripMenuItem.Name = "helpToolStripMenuItem";
            this.helpToolStripMenuItem.Size = new System.Drawing.Size(44, 20);
            this.helpToolStripMenuItem.Text = "Help";
            // 
            // toolStripRegister
            // 
            this.toolStripRegister.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.Visa));
            this.toolStripRegister.Name = "toolStripRegister";
            this.toolStripRegister.Size = new System.Drawing.Size(198, 22);
            this.toolStripRegister.Text = "Purchase Movie Library";
            this.toolStripRegister.Click += new System.EventHandler(this.toolStripRegister_Click);
            // 
            // toolStripEnterRegCode
            // 
            this.toolStripEnterRegCode.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.Register1));
            this.toolStripEnterRegCode.Name = "toolStripEnterRegCode";
            this.toolStripEnterRegCode.Size = new System.Drawing.Size(198, 22);
            this.toolStripEnterRegCode.Text = "Enter Registration Code";
            this.toolStripEnterRegCode.Click += new System.EventHandler(this.toolStripMenuItem4_Click);
            // 
            // toolStripMenuContents
            // 
            this.toolStripMenuContents.Image = ((System.Drawing.Image)(MyDB.Properties.Resources.Help2));
            this.toolStripMenuContents.Name = "toolStripMenuContents";
            this.toolStripMenuContents.Size = new System.Drawing.Size(198, 22);
            this.toolStripMenuContents.Text = "Contents";
            this.toolStripMenuContents.Click += new System.EventHandler(this.toolStripMenuContents_Click);
            // 
            // aboutDesktopPhotoDBToolStripMenuItem
            // 
            this.aboutDesktopPhotoDBToolStripMenuItem.Image = ((System.Drawing.Image)(resources.GetObject("aboutDesktopPhotoDBToolStripMenuItem.Image")));
            this.aboutDesktopPhotoDBToolStripMenuItem.Name = "aboutDesktopPhotoDBToolStripMenuItem";
            this.aboutDesktopPhotoDBToolStripMenuItem.Size = new System.Drawing.Size(198, 22);
            this.aboutDesktopPhotoDBToolStripMenuItem.Text = "About Movie Library";
            this.aboutDesktopPhotoDBToolStripMenuItem.Click += new System.EventHandler(this.aboutDesktopPhotoDBToolStripMenuItem_Click);
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Location = new System.Drawing.Point(9, 97);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(330, 355);
            this.tabControl1.TabIndex = 92;
            // 
            // tabPage1
            // 
            this.tabPage1.BackColor = System.Drawing.SystemColors.Info;
            this.tabPage1.Controls.Add(this.panel1);
            this.tabPage1.Location = new System.Drawing.Point(4, 22);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Size = new System.Drawing.Size(322, 329);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "Basic";
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.SystemColors.GradientActiveCaption;
            this.panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panel1.Controls.Add(this.picLogo);
            this.panel1.Location = new System.Drawing.Point(43, 7);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(239, 314);
            this.panel1.TabIndex = 91;
            // 
            // tabPage2
            // 
            this.tabPage2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.tabPage2.Controls.Add(this.lblImageFields);
            this.tabPage2.Controls.Add(this.grpSqlServers);
            this.tabPage2.Controls.Add(this.cboImgFields);
            this.tabPage2.Location = new System.Drawing.Point(4, 22);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage2.Size = new System.Drawing.Size(322, 329);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Advanced";
            // 
            // lblImageFields
            // 
            this.lblImageFields.Location = new System.Drawing.Point(10, 300);
            this.lblImageFields.Name = "lblImageFields";
            this.lblImageFields.Size = new System.Drawing.Size(71, 18);
            this.lblImageFields.TabIndex = 98;
            this.lblImageFields.Text = "Image Fields:";
            this.lblImageFields.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // grpSqlServers
            // 
            this.grpSqlServers.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(192)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this.grpSqlServers.Controls.Add(this.chkAutoPrompt);
            this.grpSqlServers.Controls.Add(this.btnLoadOriginalFields);
            this.grpSqlServers.Controls.Add(this.btnRemImgField);
            this.grpSqlServers.Controls.Add(this.btnModifyField);
            this.grpSqlServers.Controls.Add(this.btnSetImgField);
            this.grpSqlServers.Controls.Add(this.btnDown);
            this.grpSqlServers.Controls.Add(this.btnUp);
            this.grpSqlServers.Controls.Add(this.label2);
            this.grpSqlServers.Controls.Add(this.lblDataType);
            this.grpSqlServers.Controls.Add(this.lblFieldName);
            this.grpSqlServers.Controls.Add(this.btnClearAllLinks);
            this.grpSqlServers.Controls.Add(this.btnClearLinkField);
            this.grpSqlServers.Controls.Add(this.lstFields);
            this.grpSqlServers.Controls.Add(this.chkAsPrimaryKey);
            this.grpSqlServers.Controls.Add(this.btnDeleteField);
            this.grpSqlServers.Controls.Add(this.txtFieldLength);
            this.grpSqlServers.Controls.Add(this.cboDataType);
            this.grpSqlServers.Controls.Add(this.btnAddField);
            this.grpSqlServers.Controls.Add(this.txtAddField);
            this.grpSqlServers.Controls.Add(this.cmbTables);
            this.grpSqlServers.Controls.Add(this.btnLoad);
            this.grpSqlServers.Location = new System.Drawing.Point(10, 6);
            this.grpSqlServers.Name = "grpSqlServers";
            this.grpSqlServers.Size = new System.Drawing.Size(303, 284);
            this.grpSqlServers.TabIndex = 94;
            this.grpSqlServers.TabStop = false;
            // 
            // btnDown
            // 
            this.btnDown.Image = ((System.Drawing.Image)(resources.GetObject("btnDown.Image")));
            this.btnDown.Location = new System.Drawing.Point(263, 116);
            this.btnDown.Name = "btnDown";
            this.btnDown.Size = new System.Drawing.Size(32, 32);
            this.btnDown.TabIndex = 42;
            this.btnDown.Click += new System.EventHandler(this.btnDown_Click);
            // 
            // btnUp
            // 
            this.btnUp.Image = ((System.Drawing.Image)(resources.GetObject("btnUp.Image")));
            this.btnUp.Location = new System.Drawing.Point(264, 40);
            this.btnUp.Name = "btnUp";
            this.btnUp.Size = new System.Drawing.Size(32, 32);
            this.btnUp.TabIndex = 41;
            this.btnUp.Click += new System.EventHandler(this.btnUp_Click);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(255, 208);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(40, 13);
            this.label2.TabIndex = 40;
            this.label2.Text = "Length";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblDataType
            // 
            this.lblDataType.Location = new System.Drawing.Point(148, 208);
            this.lblDataType.Name = "lblDataType";
            this.lblDataType.Size = new System.Drawing.Size(93, 13);
            this.lblDataType.TabIndex = 39;
            this.lblDataType.Text = "Data Type";
            // 
            // lblFieldName
            // 
            this.lblFieldName.AutoSize = true;
            this.lblFieldName.Location = new System.Drawing.Point(5, 208);
            this.lblFieldName.Name = "lblFieldName";
            this.lblFieldName.Size = new System.Drawing.Size(60, 13);
            this.lblFieldName.TabIndex = 38;
            this.lblFieldName.Text = "Field Name";
            // 
            // toolStrip1
            // 
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButton_Exit,
            this.toolStripButton_LastPage,
            this.toolStripButton_NextPage,
            this.toolStripButton_PreviousPage,
            this.toolStripButton_FirstPage,
            this.toolStripButton_AddMovie,
            this.toolStripButton_CaptureImage,
            this.toolStripButton_Copy,
            this.toolStripButton_Refresh,
            this.toolStripButton_Delete,
            this.toolStripButton_AutoPopulate});
            this.toolStrip1.Location = new System.Drawing.Point(0, 24);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(1006, 71);
            this.toolStrip1.TabIndex = 96;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // toolStripButton_Exit
            // 
            this.toolStripButton_Exit.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.toolStripButton_Exit.AutoSize = false;
            this.toolStripButton_Exit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_Exit.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_Exit.Image")));
            this.toolStripButton_Exit.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_Exit.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_Exit.Name = "toolStripButton_Exit";
            this.toolStripButton_Exit.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_Exit.Text = "toolStripButton1";
            this.toolStripButton_Exit.ToolTipText = "Quit";
            this.toolStripButton_Exit.Click += new System.EventHandler(this.toolStripButton_Exit_Click);
            // 
            // toolStripButton_LastPage
            // 
            this.toolStripButton_LastPage.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.toolStripButton_LastPage.AutoSize = false;
            this.toolStripButton_LastPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_LastPage.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_LastPage.Image")));
            this.toolStripButton_LastPage.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_LastPage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_LastPage.Name = "toolStripButton_LastPage";
            this.toolStripButton_LastPage.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_LastPage.Text = "toolStripButton4";
            this.toolStripButton_LastPage.ToolTipText = "Go to last page";
            this.toolStripButton_LastPage.Click += new System.EventHandler(this.toolStripButton_LastPage_Click);
            // 
            // toolStripButton_NextPage
            // 
            this.toolStripButton_NextPage.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.toolStripButton_NextPage.AutoSize = false;
            this.toolStripButton_NextPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_NextPage.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_NextPage.Image")));
            this.toolStripButton_NextPage.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_NextPage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_NextPage.Name = "toolStripButton_NextPage";
            this.toolStripButton_NextPage.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_NextPage.Text = "toolStripButton3";
            this.toolStripButton_NextPage.ToolTipText = "Go to next page";
            this.toolStripButton_NextPage.Click += new System.EventHandler(this.toolStripButton_NextPage_Click);
            // 
            // toolStripButton_PreviousPage
            // 
            this.toolStripButton_PreviousPage.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.toolStripButton_PreviousPage.AutoSize = false;
            this.toolStripButton_PreviousPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_PreviousPage.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_PreviousPage.Image")));
            this.toolStripButton_PreviousPage.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_PreviousPage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_PreviousPage.Name = "toolStripButton_PreviousPage";
            this.toolStripButton_PreviousPage.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_PreviousPage.Text = "toolStripButton2";
            this.toolStripButton_PreviousPage.ToolTipText = "Go to previous page";
            this.toolStripButton_PreviousPage.Click += new System.EventHandler(this.toolStripButton_PreviousPage_Click);
            // 
            // toolStripButton_FirstPage
            // 
            this.toolStripButton_FirstPage.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.toolStripButton_FirstPage.AutoSize = false;
            this.toolStripButton_FirstPage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_FirstPage.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_FirstPage.Image")));
            this.toolStripButton_FirstPage.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_FirstPage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_FirstPage.Name = "toolStripButton_FirstPage";
            this.toolStripButton_FirstPage.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_FirstPage.Text = "toolStripButton1";
            this.toolStripButton_FirstPage.ToolTipText = "Go to first page";
            this.toolStripButton_FirstPage.Click += new System.EventHandler(this.toolStripButton_FirstPage_Click);
            // 
            // toolStripButton_AddMovie
            // 
            this.toolStripButton_AddMovie.AutoSize = false;
            this.toolStripButton_AddMovie.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_AddMovie.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_AddMovie.Image")));
            this.toolStripButton_AddMovie.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_AddMovie.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_AddMovie.Name = "toolStripButton_AddMovie";
            this.toolStripButton_AddMovie.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_AddMovie.Text = "toolStripButton1";
            this.toolStripButton_AddMovie.ToolTipText = "Add new movie";
            this.toolStripButton_AddMovie.Click += new System.EventHandler(this.toolStripButton_AddMovie_Click);
            // 
            // toolStripButton_CaptureImage
            // 
            this.toolStripButton_CaptureImage.AutoSize = false;
            this.toolStripButton_CaptureImage.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_CaptureImage.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_CaptureImage.Image")));
            this.toolStripButton_CaptureImage.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_CaptureImage.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_CaptureImage.Name = "toolStripButton_CaptureImage";
            this.toolStripButton_CaptureImage.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_CaptureImage.Text = "toolStripButton1";
            this.toolStripButton_CaptureImage.ToolTipText = "Capture image for covert art";
            this.toolStripButton_CaptureImage.Click += new System.EventHandler(this.toolStripButton_CaptureImage_Click);
            // 
            // toolStripButton_Copy
            // 
            this.toolStripButton_Copy.AutoSize = false;
            this.toolStripButton_Copy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_Copy.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_Copy.Image")));
            this.toolStripButton_Copy.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_Copy.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_Copy.Name = "toolStripButton_Copy";
            this.toolStripButton_Copy.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_Copy.Text = "toolStripButton1";
            this.toolStripButton_Copy.ToolTipText = "Copy selected movie";
            this.toolStripButton_Copy.Click += new System.EventHandler(this.toolStripButton_Copy_Click);
            // 
            // toolStripButton_Refresh
            // 
            this.toolStripButton_Refresh.AutoSize = false;
            this.toolStripButton_Refresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_Refresh.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_Refresh.Image")));
            this.toolStripButton_Refresh.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_Refresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_Refresh.Name = "toolStripButton_Refresh";
            this.toolStripButton_Refresh.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_Refresh.Text = "toolStripButton1";
            this.toolStripButton_Refresh.ToolTipText = "Refresh current page";
            this.toolStripButton_Refresh.Click += new System.EventHandler(this.toolStripButton_Refresh_Click);
            // 
            // toolStripButton_Delete
            // 
            this.toolStripButton_Delete.AutoSize = false;
            this.toolStripButton_Delete.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_Delete.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_Delete.Image")));
            this.toolStripButton_Delete.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_Delete.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_Delete.Name = "toolStripButton_Delete";
            this.toolStripButton_Delete.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_Delete.Text = "toolStripButton1";
            this.toolStripButton_Delete.ToolTipText = "Delete selected movie";
            this.toolStripButton_Delete.Click += new System.EventHandler(this.toolStripButton_Delete_Click);
            // 
            // toolStripButton_AutoPopulate
            // 
            this.toolStripButton_AutoPopulate.AutoSize = false;
            this.toolStripButton_AutoPopulate.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton_AutoPopulate.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton_AutoPopulate.Image")));
            this.toolStripButton_AutoPopulate.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton_AutoPopulate.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton_AutoPopulate.Name = "toolStripButton_AutoPopulate";
            this.toolStripButton_AutoPopulate.Size = new System.Drawing.Size(68, 68);
            this.toolStripButton_AutoPopulate.Text = "toolStripButton2";
            this.toolStripButton_AutoPopulate.ToolTipText = "Automatic data entry prompt";
            this.toolStripButton_AutoPopulate.Click += new System.EventHandler(this.toolStripButton_AutoPopulate_Click);
            // 
            // toolStripButton1
            // 
            this.toolStripButton1.Name = "toolStripButton1";
            this.toolStripButton1.Size = new System.Drawing.Size(23, 23);
            // 
            // prgProgress
            // 
            this.prgProgress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.prgProgress.Location = new System.Drawing.Point(348, 96);
            this.prgProgress.Name = "prgProgress";
            this.prgProgress.Size = new System.Drawing.Size(646, 21);
            this.prgProgress.TabIndex = 97;
            // 
            // lblNumMoviesPerPage
            // 
            this.lblNumMoviesPerPage.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblNumMoviesPerPage.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblNumMoviesPerPage.ForeColor = System.Drawing.Color.Black;
            this.lblNumMoviesPerPage.Location = new System.Drawing.Point(739, 97);
            this.lblNumMoviesPerPage.Name = "lblNumMoviesPerPage";
            this.lblNumMoviesPerPage.Size = new System.Drawing.Size(192, 18);
            this.lblNumMoviesPerPage.TabIndex = 98;
            this.lblNumMoviesPerPage.Text = "Number of movies per page =";
            this.lblNumMoviesPerPage.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.lblNumMoviesPerPage.Visible = false;
            // 
            // btnSelectTrailerFolder
            // 
            this.btnSelectTrailerFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnSelectTrailerFolder.Location = new System.Drawing.Point(315, 619);
            this.btnSelectTrailerFolder.Name = "btnSelectTrailerFolder";
            this.btnSelectTrailerFolder.Size = new System.Drawing.Size(27, 23);
            this.btnSelectTrailerFolder.TabIndex = 101;
            this.btnSelectTrailerFolder.Text = "...";
            this.btnSelectTrailerFolder.UseVisualStyleBackColor = true;
            this.btnSelectTrailerFolder.Click += new System.EventHandler(this.btnSelectTrailerFolder_Click);
            // 
            // lblTrailerFolder
            // 
            this.lblTrailerFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblTrailerFolder.Location = new System.Drawing.Point(9, 621);
            this.lblTrailerFolder.Name = "lblTrailerFolder";
            this.lblTrailerFolder.Size = new System.Drawing.Size(93, 18);
            this.lblTrailerFolder.TabIndex = 100;
            this.lblTrailerFolder.Text = "Trailer Folder:";
            // 
            // frmMain
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1006, 656);
            this.Controls.Add(this.txtTrailerFolder);
            this.Controls.Add(this.btnSelectTrailerFolder);
            this.Controls.Add(this.lblTrailerFolder);
            this.Controls.Add(this.btnFindMovie);
            this.Controls.Add(this.lblNumMoviesPerPage);
            this.Controls.Add(this.prgProgress);
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.btnTrailer);
            this.Controls.Add(this.tabControl1);
            this.Controls.Add(this.txtImageFolder);
            this.Controls.Add(this.btnDeleteFilter);
            this.Controls.Add(this.cboFilterName);
            this.Controls.Add(this.txtFilter);
            this.Controls.Add(this.cboTrueFalse);
            this.Controls.Add(this.btnAddCriteria);
            this.Controls.Add(this.btnClearCriteria);
            this.Controls.Add(this.btnSelectPath);
            this.Controls.Add(this.cboAND_OR);
            this.Controls.Add(this.txtCriteria);
            this.Controls.Add(this.lblCoverArtsFolder);
            this.Controls.Add(this.userDataGridView);
            this.Controls.Add(this.lblRecordsDisplayed);
            this.Controls.Add(this.cboCondOp);
            this.Controls.Add(this.lblFilter);
            this.Controls.Add(this.cmbNoOfRecords);
            this.Controls.Add(this.lblRecsPerPage);
            this.Controls.Add(this.menuStrip1);
            this.Controls.Add(this.cboCriteria);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.Name = "frmMain";
            this.Text = "Movie Library";
            this.Load += new System.EventHandler(this.frmMain_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmMain_FormClosing);
            this.Resize += new System.EventHandler(this.frmMain_Resize);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.frmMain_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.userDataGridView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
            this.menuStrip1.ResumeLayout(false);
            this.menuStrip1.PerformLayout();
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            this.grpSqlServers.ResumeLayout(false);
            this.grpSqlServers.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bindingSource1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
