/*
 * Runs the main form of a two-pane file browser. The constructor builds a file-type lookup and a
 * drive detector, gives both grids drag-and-drop handlers, and sets up one file system watcher per
 * pane, each with its own set of change handlers. When a drive is added or removed, both folder
 * trees are emptied, rebuilt through the shared FileExplorer and then expanded again. A timer
 * brings the window to the front once and then disposes of itself. Config paths, node arrays and
 * display preferences are kept as fields that the whole form shares.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Security.Principal;
using System.Management;
using Microsoft.VisualBasic;
using System.IO;


namespace TurboBrowser
{
	/// <summary>
    /// Главная форма Визуального Браузера
	/// </summary>
	public partial class frmMain : System.Windows.Forms.Form
	{
        private SHFILEINFO shinfo = new SHFILEINFO();

        private string sProgramName = "Turbo Browser";
        private string sVersion = "1.05";

        private System.IO.FileSystemWatcher fwatcher = new System.IO.FileSystemWatcher();
        /// <summary>
        /// fwatcher1 and fwatcher2 are set up in the constructor and wired to handlers ending in 1
        /// and 2, matching dataGridView1 and dataGridView2, so each pane is tied to one watcher.
        /// </summary>
        private System.IO.FileSystemWatcher fwatcher1 = new System.IO.FileSystemWatcher();
        private System.IO.FileSystemWatcher fwatcher2 = new System.IO.FileSystemWatcher();

        private FileExplorer fe = new FileExplorer();

        ArrayList Files1 = new ArrayList();
        ArrayList Files2 = new ArrayList();

        // CFG Declarations

        private Hashtable hshCFGItems = new Hashtable();
        /// <summary>
        /// Every file path here is built from Application.StartupPath with a backslash between
        /// folder and name, so these files are expected beside the executable and not in a per-user
        /// folder.
        /// </summary>
        private string sCFGFileName = Application.StartupPath + @"\TurboBrowser.cfg";
        private string sNodes1FileName = Application.StartupPath + @"\Nodes1.txt";
        private string sNodes2FileName = Application.StartupPath + @"\Nodes2.txt";

        // End of CFG Declarations

        /// <summary>
        /// Enables / disables the listeners for the check for subfolders
        /// </summary>
        private bool bLoading = true;
        /// <summary>
        /// Клетка поддающаяся коррекции
        /// </summary>
        private int rowInEdit = -1;

        /// <summary>
        /// Значение обратного вызова - ассоциированный тип файла
        /// </summary>
        private Hashtable hshFileType = new Hashtable();

        /// <summary>
        /// Значение обратного вызова - ассоциированная иконка
        /// </summary>
        private Hashtable hshAssociatedIcons = new Hashtable();

        /// <summary>
        /// Разрешение на создание в первый раз
        /// </summary>
        bool bCreateG1COnce = true;

        /// <summary>
        /// Разрешение на создание во второй раз
        /// </summary>
        bool bCreateG2COnce = true;

        // Documents and Settings vars

        int[] arNodes1 = new int[20] {-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1};
        /// <summary>
        /// Both arrays have twenty slots, and every slot starts at -1 rather than 0.
        /// </summary>
        int[] arNodes2 = new int[20] {-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1,-1};

        System.Collections.ArrayList arlFolders1 = new System.Collections.ArrayList();
        System.Collections.ArrayList arlFolders2 = new System.Collections.ArrayList();

        bool bUserRecycleBin = true;   //If true we are looking for files and folders inside the recycle bin   

        ArrayList arlDragCells = new ArrayList();
        short nActivePane = 1;  //Which of the two panes has focus

        // End CFG Declarations  

        private string sRegFile = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System).ToString() + @"\501bt.reg";

        // Global prefferences Declarations

        private string sUPBackColor  = "-2171430";
        /// <summary>
        /// Colours are held as signed integers written as strings, and font styles as strings too,
        /// so each must be parsed before it is applied to a control. The UP and LP prefixes pair
        /// each setting, and both sides share the same defaults.
        /// </summary>
        private string sLPBackColor  = "-2171430";
        private string sUPFontName   = "Arial";
        private string sLPFontName   = "Arial";
        private float  fUPFontSize   = 10;
        private float fLPFontSize    = 10;
        private string sUPFontstyle  = "Regular";
        private string sLPFontstyle  = "Regular";
        private string sUPFontColor  = "-16777088";
        private string sLPFontColor  = "-16777088";
        private string sUPGridLineColor = "-4144960";
        private string sLPGridLineColor = "-4144960";

        /// <summary>
        /// This second set of font and colour fields repeats the UP/LP pairing with CH in the name
        /// and uses the same default values as the set above.
        /// </summary>
        private string sUPCHFontName = "Arial";
        private string sLPCHFontName = "Arial";
        private float fUPCHFontSize = 10;
        private float fLPCHFontSize = 10;
        private string sUPCHFontstyle = "Regular";
        private string sLPCHFontstyle = "Regular";
        private string sUPCHFontColor = "-16777088";
        private string sLPCHFontColor = "-16777088";
        private string sUPCHBackColor  = "-2171430";
        private string sLPCHBackColor  = "-2171430";
        private bool   bRecycleBinDelConfirm = true;
        // End Global prefferences Declarations 

        // Colections of folders to Bokmark
        ArrayList arlBokmarks = new ArrayList();

        // File size Comparer
        private IComparer sizeComparer = new SizeComparer();

        /// <summary>
        /// Конструктор
        /// </summary>
		public frmMain()
		{
			// InitializeComponent must run first because it creates dataGridView1, dataGridView2
			// and the timers and trees that the lines below subscribe to; doing it later would
			// cause null reference errors.
			InitializeComponent();
            fileType = new RegisteredFileType();
            driveDetector = new Dolinay.DriveDetector();
            // Drive arrival and removal both go to handlers that rebuild the two trees, so the
            // trees follow drives as they are plugged in or taken out.
            driveDetector.DeviceArrived += new Dolinay.DriveDetectorEventHandler(OnDriveArrived);
            driveDetector.DeviceRemoved += new Dolinay.DriveDetectorEventHandler(OnDriveRemoved);
            driveDetector.QueryRemove += new Dolinay.DriveDetectorEventHandler(OnQueryRemove);
                             
            // Without AllowDrop set to true, WinForms does not raise DragEnter or DragDrop on the
            // grids, and the drop handlers wired below would never run.
            dataGridView1.AllowDrop = true;
            dataGridView2.AllowDrop = true;
            dataGridView1.GiveFeedback += new GiveFeedbackEventHandler(dataGridView1_GiveFeedback);
            dataGridView2.GiveFeedback += new GiveFeedbackEventHandler(dataGridView2_GiveFeedback);
            dataGridView1.DragEnter += new DragEventHandler(dataGridView1_DragEnter);
            dataGridView2.DragEnter += new DragEventHandler(dataGridView2_DragEnter);
            dataGridView1.MouseDown += new MouseEventHandler(dataGridView1_MouseDown);
            dataGridView2.MouseDown += new MouseEventHandler(dataGridView2_MouseDown);
            dataGridView1.DragDrop += new DragEventHandler(dataGridView1_DragDrop);
            dataGridView2.DragDrop += new DragEventHandler(dataGridView2_DragDrop);

            // With this filter, file and folder names, writes and creation time raise events,
            // while changes to attributes or last access time raise none.
            fwatcher1.NotifyFilter = NotifyFilters.FileName | NotifyFilters.DirectoryName
                                    | NotifyFilters.LastWrite | NotifyFilters.CreationTime;	  //Почему убрал | NotifyFilters.Attributes | NotifyFilters.LastAccess - возникает ошибка в OnChanged !!!
            // A FileSystemWatcher raises nothing until its Path is set and EnableRaisingEvents is
            // turned on, so the constructor only prepares the filter and handlers. Unless
            // SynchronizingObject is set, these events arrive on a thread-pool thread and not on
            // the UI thread.
            fwatcher1.Changed +=new System.IO.FileSystemEventHandler(OnChanged1);
            fwatcher1.Created +=new System.IO.FileSystemEventHandler(OnCreated1);
            fwatcher1.Deleted +=new System.IO.FileSystemEventHandler(OnDeleted1);
            fwatcher1.Renamed +=new System.IO.RenamedEventHandler(OnRenamed1);
                        
            // The second watcher uses the same filter, so both panes react to the same kinds of
            // change.
            fwatcher2.NotifyFilter = NotifyFilters.FileName | NotifyFilters.DirectoryName
                                    | NotifyFilters.LastWrite | NotifyFilters.CreationTime;
            fwatcher2.Changed +=new System.IO.FileSystemEventHandler(OnChanged2);
            fwatcher2.Created +=new System.IO.FileSystemEventHandler(OnCreated2);
            fwatcher2.Deleted +=new System.IO.FileSystemEventHandler(OnDeleted2);
            fwatcher2.Renamed +=new System.IO.RenamedEventHandler(OnRenamed2);
        }

        #region Handling Device changes

        /// <summary>
        /// Обработка прибытия дивайсов
        /// </summary>
        /// <param name="sender">Отправитель</param>
        /// <param name="e">Параметры</param>
        void OnDriveArrived(object sender, Dolinay.DriveDetectorEventArgs e)
        {
            // The tree is cleared before CreateTree so that the rebuilt drive list replaces the
            // old nodes instead of being added after them. Any drive change rebuilds both panes,
            // even if only one of them was showing that drive.
            treeView1.Nodes.Clear();
            fe.CreateTree(treeView1);
            ExpandNode1();
            treeView2.Nodes.Clear();
            fe.CreateTree(treeView2);
            ExpandNode2();
        }

        /// <summary>
        /// Обработка удаления дивайсов
        /// </summary>
        /// <param name="sender">Отправитель</param>
        /// <param name="e">Параметры</param>
        void OnDriveRemoved(object sender, Dolinay.DriveDetectorEventArgs e)
        {
            // Removal runs the same full rebuild, so the removed drive disappears from both trees,
            // and any nodes under it go with it.
            treeView1.Nodes.Clear();
            fe.CreateTree(treeView1);
            ExpandNode1();
            treeView2.Nodes.Clear();
            fe.CreateTree(treeView2);
            ExpandNode2();
        }

        /// <summary>
        /// Обработка выполнения запроса на удаление дивайсов
        /// </summary>
        /// <param name="sender">Отправитель</param>
        /// <param name="e">Параметры</param>
        void OnQueryRemove(object sender, Dolinay.DriveDetectorEventArgs e)
        {
 
        }

        /// <summary>
        /// Вывод окна на передний план
        /// </summary>
        /// <param name="sender">Отправитель</param>
        /// <param name="e">Параметры</param>
        private void timerBringToFront_Tick(object sender, EventArgs e)
        {
            // The timer is disabled before anything else so it cannot tick again while the window
            // is being activated. It is then disposed, so this runs only once. TopMost is left set
            // to true afterwards, which keeps the form above other windows.
            timerBringToFront.Enabled = false;
            this.Activate();
            this.TopMost = true;
            this.BringToFront();
            timerBringToFront.Dispose();
        }

        #endregion Handling Device changes
	}
}
