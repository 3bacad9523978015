/*
 * Loads an Access database into a paged grid and keeps the user's choices in a settings table
 * between runs. Load reads the settings and registry trial values, builds the connection string,
 * reads every table's schema into sltTablesFields and sltPrimaryKeys, then selects the last table
 * and loads it. Choosing a table fills the field list from its saved order and links, or from the
 * schema; Load then saves that list, builds the lookup lists for linked fields and calls LoadPage.
 * LoadPage counts the filtered rows, clamps nPage to the pages that exist and binds one page to
 * the grid. Closing writes the settings back.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;

namespace MyDB
{
    public partial class frmMain
    {
        /// <summary>
        /// Reads the settings, checks the trial, opens the database (asked for on the first start)
        /// and comes back to the last table with its options.
        /// </summary>
        private void frmMain_Load(object sender, EventArgs e)
        {
            // With no settings file hshCFGItems keeps what it already holds, and every lookup
            // below falls back to its default.
            if (File.Exists(sCFGFile))
                CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFile, hshCFGItems, "read");

            // The trial: FR is the first start, DR "?" until registered.
            RegistryKey regVersion = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MyDB");
            // FR and DR live under the current user's registry key, not in the settings file, so
            // they are kept even when the settings file is removed.
            string sFirstRun = (string)regVersion.GetValue("FR");
            string sRegDate = (string)regVersion.GetValue("DR");
            // First start: the trial clock starts now and DR "?" marks the copy as unregistered;
            // nNumDaysLeft is not computed on this start.
            if (sFirstRun == null)
            {
                regVersion.SetValue("FR", DateTime.Now.ToString());
                regVersion.SetValue("DR", "?");
            }
            else if (sRegDate == "?")
            {
                // Whole days since the first start are taken from 30: ten days after the first
                // start gives 20; on day 30 it is 0, which still only shows the message.
                nNumDaysLeft = 30 - (DateTime.Now - Convert.ToDateTime(sFirstRun)).Days;
                if (nNumDaysLeft < 0)
                {
                    // Only a negative count asks for the code; a cancelled box gives "" and so
                    // closes the form like a wrong code.
                    if (InputBox("Trial period has expired. Enter registration code:", "") != REGCODE)
                    {
                        regVersion.Close();
                        // Close inside Load ends the start; FormClosing still runs and decides
                        // from connectionString whether to save.
                        Close();
                        return;
                    }
                }
                else
                    MessageBox.Show(nNumDaysLeft.ToString() + " days remained.", sProgramName + " " + sVersion, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            else
                bRegister = true;
            // The key is closed on every path that goes on past the trial check.
            regVersion.Close();

            // A saved database that no longer exists is asked for again, as on the first start.
            string sDatabase = (string)hshCFGItems["Database"];
            if (sDatabase == null || !File.Exists(sDatabase))
            {
                openFileDialog1.Title = "Movie database?";
                openFileDialog1.Filter = "Access (*.mdb;*.accdb)|*.mdb;*.accdb|All files (*.*)|*.*";
                openFileDialog1.FileName = "";
                // Without a database there is nothing to show, so cancelling the dialog closes the
                // form.
                if (openFileDialog1.ShowDialog() != DialogResult.OK)
                {
                    Close();
                    return;
                }
                sDatabase = openFileDialog1.FileName;
                hshCFGItems["Database"] = sDatabase;
            }
            // The provider follows the extension, as in the compact code.
            if (sDatabase.EndsWith("accdb"))
                connectionString = string.Format("Data Source={0};Provider=Microsoft.ACE.OLEDB.12.0;", sDatabase);
            else
                connectionString = string.Format("Data Source={0};Provider=Microsoft.Jet.OLEDB.4.0;", sDatabase);
            // The title is kept in sDatabaseName because LoadPage puts it back after each page.
            sDatabaseName = sProgramName + " - " + Path.GetFileName(sDatabase) + (bRegister ? "" : " [TRIAL VERSION]");
            this.Text = sDatabaseName;

            // A missing setting converts to false, so both options start unchecked.
            GoToLastRecordAutomatically.Checked = Convert.ToBoolean(hshCFGItems["Go To Last Record Automatically"]);
            runLastFilterAutomaticallyToolStripMenuItem.Checked = Convert.ToBoolean(hshCFGItems["Run Last Filter Automatically"]);
            sDefaultDateTime = (string)hshCFGItems["Default Date"] ?? DateTime.Today.ToLongDateString();
            // Setting the page size fires its SelectedIndexChanged handler, which stores the value
            // and calls LoadPage; LoadPage returns at once while sTableName is null.
            cmbNoOfRecords.SelectedItem = (string)hshCFGItems["Records Per Page"] ?? "10";
            txtTrailerFolder.Text = (string)hshCFGItems["Trailer Folder"];
            cboFilterName.Items.AddRange(Items("Filters"));
            // The grid look is applied before any page is bound, so the first page already has the
            // saved fonts and colours.
            ApplyGridLook();

            using (OleDbConnection conn = new OleDbConnection(connectionString))
            {
                conn.Open();
                // The restriction array is catalog, schema, table name and type; the type "TABLE"
                // limits the list to plain tables.
                foreach (DataRow table in conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, new object[] { null, null, null, "TABLE" }).Rows)
                {
                    string sTable = table["TABLE_NAME"].ToString();
                    cmbTables.Items.Add(sTable);
                    // Each table's schema is read on the same open connection, so later selections
                    // need no schema query.
                    ReadTableSchema(conn, sTable);
                }
            }
            prgProgress.Visible = false;
            // A database with no tables leaves the grid empty and nothing is loaded.
            if (cmbTables.Items.Count == 0)
                return;
            // Setting SelectedItem fires cmbTables_SelectedIndexChanged, which fills the field
            // list; a saved table that no longer exists leaves the index at -1, and the first
            // table is taken instead.
            cmbTables.SelectedItem = hshCFGItems["Table"];
            if (cmbTables.SelectedIndex == -1)
                cmbTables.SelectedIndex = 0;
            // Called directly, so the saved table is shown without the user pressing Load.
            btnLoad_Click(btnLoad, EventArgs.Empty);
        }

        // sltTablesFields and sltPrimaryKeys for a table, from the database's schema.
        private void ReadTableSchema(OleDbConnection conn, string sTable)
        {
            // The Columns restriction array is catalog, schema and table name, limiting the rows
            // to this table's columns.
            DataTable columns = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, new object[] { null, null, sTable, null });
            // Each field is stored as "name|data type|maximum length", ordered by
            // ORDINAL_POSITION, and the fields are joined with sDelimiter; SchemaFields later
            // keeps only the part before the first "|".
            sltTablesFields[sTable] = string.Join(sDelimiter.ToString(), columns.Rows.Cast<DataRow>()
                .OrderBy(c => Convert.ToInt64(c["ORDINAL_POSITION"]))
                .Select(c => c["COLUMN_NAME"] + "|" + c["DATA_TYPE"] + "|" + c["CHARACTER_MAXIMUM_LENGTH"]));
            DataTable keys = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Primary_Keys, new object[] { null, null, sTable });
            // Only the first key column is kept; a table without a key has its entry removed, so
            // no key from a previous read stays behind.
            if (keys.Rows.Count > 0)
                sltPrimaryKeys[sTable] = keys.Rows[0]["COLUMN_NAME"].ToString();
            else
                sltPrimaryKeys.Remove(sTable);
        }

        // A setting holding a list, its items joined by sDelimiter.
        private string[] Items(string sKey)
        {
            // A missing or empty setting gives an empty array instead of one empty item.
            string sValue = (string)hshCFGItems[sKey];
            return string.IsNullOrEmpty(sValue) ? new string[0] : sValue.Split(sDelimiter);
        }

        private static string FieldName(string sItem)
        {
            // "Genre -> Genres.ID=Name" gives "Genre"; a name without " -> ", or with it at the
            // very start, is returned whole.
            int dash = sItem.IndexOf(" -> ");
            return dash > 0 ? sItem.Substring(0, dash) : sItem;
        }

        private string[] SchemaFields(string sTable)
        {
            // "Title|type|length" becomes "Title"; the result is the table's field names in schema
            // order.
            return sltTablesFields[sTable].ToString().Split(sDelimiter).Select(f => f.Substring(0, f.IndexOf("|"))).ToArray();
        }

        // The table's fields in their saved order with their links, or in the table's own order.
        private void cmbTables_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The list still showing belongs to sFieldListTable, so it is saved under that table
            // before the new one replaces it.
            SaveFieldList();
            sFieldListTable = cmbTables.Text;
            string[] sSaved = Items("Fields " + cmbTables.Text);
            string[] sSchema = SchemaFields(cmbTables.Text);
            lstFields.Items.Clear();
            // The saved list is used only when its field names, sorted, match the schema's names
            // exactly; after a field is added, dropped or renamed the schema order is shown and
            // the saved order and links are dropped.
            if (sSaved.Select(FieldName).OrderBy(f => f).SequenceEqual(sSchema.OrderBy(f => f)))
                lstFields.Items.AddRange(sSaved);
            else
                lstFields.Items.AddRange(sSchema);
            // Image fields and their folder belong to the table, so they are replaced with its
            // saved ones; the folder key is "Image Folder table.field".
            cboImgFields.Items.Clear();
            cboImgFields.Items.AddRange(Items("Image Fields " + cmbTables.Text));
            if (cboImgFields.Items.Count > 0)
                cboImgFields.SelectedIndex = 0;
            txtImageFolder.Text = (string)hshCFGItems["Image Folder " + cmbTables.Text + "." + cboImgFields.Text];
        }

        // The list's order and links are what the next load selects and shows.
        private void SaveFieldList()
        {
            if (sFieldListTable != null)
                hshCFGItems["Fields " + sFieldListTable] = string.Join(sDelimiter.ToString(), lstFields.Items.Cast<object>());
        }

        private void btnLoad_Click(object sender, EventArgs e)
        {
            // Nothing is loaded until a table is selected.
            if (cmbTables.SelectedIndex == -1)
                return;
            // The field list is saved before the load so the order and links about to be shown are
            // also kept.
            SaveFieldList();
            sTableName = cmbTables.Text;
            hshCFGItems["Table"] = sTableName;
            // With the option on, the saved last filter replaces what is typed in the filter box.
            if (runLastFilterAutomaticallyToolStripMenuItem.Checked && hshCFGItems["Last Filter"] != null)
                txtFilter.Text = hshCFGItems["Last Filter"].ToString();
            sFilter = txtFilter.Text;
            // Link lists are rebuilt before LoadPage so their positions match the field list that
            // the page uses.
            BuildLinkItems();
            // int.MaxValue asks for the last page; LoadPage clamps it to the real last page.
            nPage = GoToLastRecordAutomatically.Checked ? int.MaxValue : 0;
            LoadPage();
        }

        // cboItems: for each linked field ("Field -> Table.Key=Text") the key and text of every row
        // of its table, in the order of the record view's combo box.
        private void BuildLinkItems()
        {
            // One list per field position, left empty for fields without a link, so cboItems[i]
            // always lines up with lstFields.Items[i].
            cboItems = new List<string>[lstFields.Items.Count];
            for (int i = 0; i < lstFields.Items.Count; i++)
            {
                cboItems[i] = new List<string>();
                string sVal = lstFields.Items[i].ToString();
                if (!sVal.Contains("->"))
                    continue;
                // Trace for "Genre -> Genres.ID=Name": the table starts three characters after
                // "->" (past "-> ") and ends at the next dot, giving "Genres"; the key runs from
                // that dot to "=", giving "ID"; the rest is the text field, "Name".
                int dash = sVal.IndexOf("->");
                int dot = sVal.IndexOf(".", dash);
                int equals = sVal.IndexOf("=", dot);
                string sTable = sVal.Substring(dash + 3, dot - dash - 3);
                string sKey = sVal.Substring(dot + 1, equals - dot - 1);
                string sText = sVal.Substring(equals + 1);
                DataSet ds = new DataSet();
                // Rows are ordered by the text field so the combo box lists them alphabetically.
                new OleDbDataAdapter("select [" + sKey + "], [" + sText + "] from " + sTable + " Order By [" + sText + "]", connectionString).Fill(ds, sTable);
                foreach (DataRow row in ds.Tables[sTable].Rows)
                    cboItems[i].Add(row[0] + "|" + row[1]);
            }
        }

        // The current page of the table in the field list's order, with the filter it was loaded
        // with; a page past the end is the last page.
        private void LoadPage()
        {
            if (sTableName == null)
                return;
            // The wait cursor and progress bar are shown and the labels hidden; DoEvents lets them
            // repaint before the queries below block the window.
            Cursor = Cursors.WaitCursor;
            prgProgress.Visible = true;
            prgProgress.Value = 0;
            lblRecordsDisplayed.Visible = false;
            lblNumMoviesPerPage.Visible = false;
            Application.DoEvents();
            int nPageSize = int.Parse(cmbNoOfRecords.Text);
            // The filter text is used as the WHERE clause as typed, for both the count and the
            // page.
            string sWhere = string.IsNullOrEmpty(sFilter) ? "" : " WHERE " + sFilter;
            try
            {
                using (OleDbConnection conn = new OleDbConnection(connectionString))
                {
                    conn.Open();
                    // The count uses the same filter as the page, so the page numbers match the
                    // filtered rows.
                    nRecordCount = Convert.ToInt32(new OleDbCommand("SELECT COUNT(*) FROM [" + sTableName + "]" + sWhere, conn).ExecuteScalar());
                }
                prgProgress.Value = 50;
                // Pages are rounded up: 25 records at 10 per page give (25 + 9) / 10 = 3; no
                // records still give one empty page.
                int nPages = Math.Max(1, (nRecordCount + nPageSize - 1) / nPageSize);
                // nPage is kept between 0 and the last page: int.MaxValue with 3 pages becomes 2,
                // and the product in the next query cannot overflow.
                nPage = Math.Max(0, Math.Min(nPage, nPages - 1));
                // Fields are selected in the field list's order, with the link suffix removed and
                // names bracketed.
                string sFields = string.Join(", ", lstFields.Items.Cast<object>().Select(i => "[" + FieldName(i.ToString()) + "]"));
                DataSet ds = new DataSet();
                // Fill skips nPage * nPageSize rows and keeps at most nPageSize: page 2 at 10 per
                // page gives rows 20 to 29.
                new OleDbDataAdapter("SELECT " + sFields + " FROM [" + sTableName + "]" + sWhere, connectionString).Fill(ds, nPage * nPageSize, nPageSize, sTableName);
                userTable = ds.Tables[sTableName];
                // The grid's columns are made again for each page, from the page's own columns.
                bLoadingPage = true;
                // Mono's grid keeps its new-row state once its new row has been entered and left
                // (the row it adds on entering moves the new row down), and bound anew in that state
                // it would take the page's last row for its new row. The page ends that state.
                typeof(DataGridView).GetField("new_row_editing", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)?.SetValue(userDataGridView, false);
                // Unbinding and clearing the columns makes the grid generate new columns from this
                // page's table.
                userDataGridView.DataSource = null;
                userDataGridView.Columns.Clear();
                bindingSource1.DataSource = userTable;
                userDataGridView.DataSource = bindingSource1;
                prgProgress.Value = 100;
                lblRecordsDisplayed.Text = string.Format("Number of movies = {0} [page {1} of {2}]", nRecordCount, nPage + 1, nPages);
                lblNumMoviesPerPage.Text = "Number of movies per page = " + nPageSize;
                // The saved widths and per-column looks must be applied after binding, as the
                // columns are new for each page.
                ApplyColumnLook();
                if (GoToLastRecordAutomatically.Checked && userDataGridView.Rows.Count > 0)
                    userDataGridView.CurrentCell = userDataGridView.Rows[userTable.Rows.Count > 0 ? userTable.Rows.Count - 1 : 0].Cells[0];
            }
            catch (Exception ex)
            {
                // Any failure while counting, reading or binding is shown, and the finally block
                // still restores the form.
                MessageBox.Show(ex.Message, "ERROR (LoadPage)", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                prgProgress.Visible = false;
                lblRecordsDisplayed.Visible = true;
                lblNumMoviesPerPage.Visible = true;
                // The title is reset to the database name after each load.
                this.Text = sDatabaseName;
                Cursor = Cursors.Default;
            }
        }

        private void toolStripButton_FirstPage_Click(object sender, EventArgs e)
        {
            nPage = 0;
            LoadPage();
        }

        private void toolStripButton_PreviousPage_Click(object sender, EventArgs e)
        {
            // Never goes below page 0.
            nPage = Math.Max(0, nPage - 1);
            LoadPage();
        }

        private void toolStripButton_NextPage_Click(object sender, EventArgs e)
        {
            // Going past the last page is harmless: LoadPage clamps nPage back to the last page.
            nPage++;
            LoadPage();
        }

        private void toolStripButton_LastPage_Click(object sender, EventArgs e)
        {
            // LoadPage clamps int.MaxValue to the last page, so the page count need not be known
            // here.
            nPage = int.MaxValue;
            LoadPage();
        }

        private void toolStripButton_Refresh_Click(object sender, EventArgs e)
        {
            LoadPage();
        }

        private void cmbNoOfRecords_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The page size is saved and paging starts again from the first page, as page numbers
            // change with the size.
            hshCFGItems["Records Per Page"] = cmbNoOfRecords.Text;
            nPage = 0;
            LoadPage();
        }

        // The table's own fields in its own order, without links; then the table is loaded again.
        private void btnLoadOriginalFields_Click(object sender, EventArgs e)
        {
            if (cmbTables.SelectedIndex == -1)
                return;
            // The schema list has no links, so the reload below also empties the link lists.
            lstFields.Items.Clear();
            lstFields.Items.AddRange(SchemaFields(cmbTables.Text));
            // The Load button saves this plain list over the table's saved order and links, then
            // loads the table.
            btnLoad.PerformClick();
        }

        private void frmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Nothing is saved while connectionString is null, so a form closed before a database
            // was opened leaves the settings file as it was.
            if (connectionString == null)
                return;
            // The current table's field list is saved with the options before the settings are
            // written to the file.
            SaveFieldList();
            hshCFGItems["Go To Last Record Automatically"] = GoToLastRecordAutomatically.Checked.ToString();
            hshCFGItems["Run Last Filter Automatically"] = runLastFilterAutomaticallyToolStripMenuItem.Checked.ToString();
            hshCFGItems["Default Date"] = sDefaultDateTime;
            hshCFGItems["Trailer Folder"] = txtTrailerFolder.Text;
            CD_Library.frmCDLIBMain.CFGFile_IO(sCFGFile, hshCFGItems, "write");
        }

        private void exitToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Close runs FormClosing, which writes the settings.
            Close();
        }

        private void toolStripButton_Exit_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// Shows the library's input box with sInput (null taken as "") and returns the text;
        /// Cancel returns "", so callers treat a cancel like an empty entry.
        /// </summary>
        private static string InputBox(string sTitle, string sInput)
        {
            CD_Library.frmInputBox oIB = new CD_Library.frmInputBox();
            CD_Library.frmInputBox.InputBx(sTitle, sInput ?? "");
            oIB.ShowDialog();
            return CD_Library.frmInputBox.bCancel ? "" : CD_Library.frmInputBox.InputBx(sTitle, sInput ?? "");
        }
    }
}
