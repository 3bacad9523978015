using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Windows.Forms;

namespace MyDB
{
    public partial class frmMain
    {
        // The registration code is not among the sources: no code is accepted.
        private const string REGCODE = null;
        private const string sProgramName = "Movie Library";
        private readonly string sVersion = Application.ProductVersion;
        // Settings ("key=value" lines, CD_Library.frmCDLIBMain.CFGFile_IO) beside the exe.
        private readonly string sCFGFile = Path.Combine(Application.StartupPath, "MyDB.cfg");

        private IContainer components;
        private Hashtable hshCFGItems = new Hashtable();

        // The table in the grid, and its page: userTable, bound through bindingSource1. sFilter is
        // the filter the page was loaded with.
        private string sTableName, sFilter = "";
        // The table whose fields lstFields holds.
        private string sFieldListTable;
        private DataTable userTable;
        private int nPage, nRecordCount;

        private string connectionString, sDatabaseName, sDefaultDateTime;
        private DataSet LinkDataSet;
        // Per table: its fields as "name|type|length" entries joined by sDelimiter, and its key.
        private SortedList sltTablesFields = new SortedList(), sltPrimaryKeys = new SortedList();
        private char sDelimiter = '\t';
        private string[] sFieldValues;
        // Per lstFields index: the "key|text" entries of a linked field's table, in the order of
        // its combo box.
        private List<string>[] cboItems = new List<string>[0];

        private frmRecView RecView = new frmRecView();
        private ArrayList labels, textboxes, comboboxes, checkboxes, dtpickers;
        private int nCHeight, nCY, nLblStart, nLblWidth, nMemoWidth, nMemoNumLines, nDataStart, nMemoHeight;
        // The record view's width: one value with RecView.sWidth.
        private string sRVWidth => RecView.sWidth;

        private bool bRegister;
        private int nNumDaysLeft = 30;

        public frmMain()
        {
            InitializeComponent();
            // The record view's OK writes the record's cells in the handler joined before this one;
            // then they are saved.
            userDataGridView.RowHeaderMouseClick += delegate { SaveChanges(); };
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        // The record view's layout for a table: its size and the six layout values.
        private void LoadRecView(string sFileName)
        {
            Hashtable hshLayout = new Hashtable();
            CD_Library.frmCDLIBMain.CFGFile_IO(sFileName, hshLayout, "read");
            RecView.sWidth = hshLayout["Width"].ToString();
            RecView.sHeight = hshLayout["Height"].ToString();
            nCHeight = Convert.ToInt32(hshLayout["Field Height"]);
            nLblWidth = Convert.ToInt32(hshLayout["Field Name Width"]);
            nLblStart = Convert.ToInt32(hshLayout["Field Name X"]);
            nCY = Convert.ToInt32(hshLayout["Field Y Distance"]);
            nMemoWidth = Convert.ToInt32(hshLayout["Memo Width"]);
            nMemoNumLines = Convert.ToInt32(hshLayout["Memo Lines"]);
        }

        private void SaveRecView(string sTable)
        {
            Hashtable hshLayout = new Hashtable();
            hshLayout["Width"] = RecView.sWidth;
            hshLayout["Height"] = RecView.sHeight;
            hshLayout["Field Height"] = nCHeight.ToString();
            hshLayout["Field Name Width"] = nLblWidth.ToString();
            hshLayout["Field Name X"] = nLblStart.ToString();
            hshLayout["Field Y Distance"] = nCY.ToString();
            hshLayout["Memo Width"] = nMemoWidth.ToString();
            hshLayout["Memo Lines"] = nMemoNumLines.ToString();
            CD_Library.frmCDLIBMain.CFGFile_IO(sTable + "_recview.mdf", hshLayout, "write");
        }

        // "length|type" of a field, from its "name|type|length" entry.
        private string sGetFieldLengthAndType(string sTable, string sField)
        {
            foreach (string sEntry in sltTablesFields[sTable].ToString().Split(sDelimiter))
            {
                string[] sParts = sEntry.Split('|');
                if (sParts[0] == sField)
                    return sParts[2] + "|" + sParts[1];
            }
            return "|130";
        }
    }
}
