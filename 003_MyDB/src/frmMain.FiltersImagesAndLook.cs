using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Microsoft.Win32;

namespace MyDB
{
    public partial class frmMain
    {
        // Set while a page is put into the grid, when column widths change without the user.
        private bool bLoadingPage;
        private DataGridViewCellStyle styleHeadings, styleRows;

        #region filters
        private void btnFindMovie_Click(object sender, EventArgs e)
        {
            hshCFGItems["Last Filter"] = txtFilter.Text;
            sFilter = txtFilter.Text;
            nPage = 0;
            LoadPage();
        }

        // A name typed with Enter keeps the filter under that name.
        private void cboFilterName_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != (char)Keys.Enter || cboFilterName.Text == "")
                return;
            e.Handled = true;
            hshCFGItems["Filter " + cboFilterName.Text] = txtFilter.Text;
            if (!cboFilterName.Items.Contains(cboFilterName.Text))
                cboFilterName.Items.Add(cboFilterName.Text);
            hshCFGItems["Filters"] = string.Join(sDelimiter.ToString(), cboFilterName.Items.Cast<object>());
        }

        private void cboFilterName_SelectedIndexChanged(object sender, EventArgs e)
        {
            txtFilter.Text = (string)hshCFGItems["Filter " + cboFilterName.Text];
        }

        private void btnDeleteFilter_Click(object sender, EventArgs e)
        {
            if (!cboFilterName.Items.Contains(cboFilterName.Text))
                return;
            hshCFGItems.Remove("Filter " + cboFilterName.Text);
            cboFilterName.Items.Remove(cboFilterName.Text);
            cboFilterName.Text = "";
            hshCFGItems["Filters"] = string.Join(sDelimiter.ToString(), cboFilterName.Items.Cast<object>());
        }
        #endregion

        #region images and trailers
        private void btnSetImgField_Click(object sender, EventArgs e)
        {
            if (lstFields.SelectedIndex == -1)
                return;
            string sField = FieldName(lstFields.Text);
            if (!cboImgFields.Items.Contains(sField))
                cboImgFields.Items.Add(sField);
            cboImgFields.SelectedItem = sField;
            SaveImageFields();
        }

        private void btnRemImgField_Click(object sender, EventArgs e)
        {
            if (cboImgFields.SelectedIndex == -1)
                return;
            cboImgFields.Items.RemoveAt(cboImgFields.SelectedIndex);
            if (cboImgFields.Items.Count > 0)
                cboImgFields.SelectedIndex = 0;
            SaveImageFields();
        }

        private void SaveImageFields()
        {
            hshCFGItems["Image Fields " + cmbTables.Text] = string.Join(sDelimiter.ToString(), cboImgFields.Items.Cast<object>());
            txtImageFolder.Text = (string)hshCFGItems["Image Folder " + cmbTables.Text + "." + cboImgFields.Text];
        }

        // The cover-art folder of the selected image field, typed with Enter or chosen with "...".
        private void txtImageFolder_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != (char)Keys.Enter)
                return;
            e.Handled = true;
            hshCFGItems["Image Folder " + cmbTables.Text + "." + cboImgFields.Text] = txtImageFolder.Text;
        }

        private void btnSelectPath_Click(object sender, EventArgs e)
        {
            folderBrowserDialog1.SelectedPath = txtImageFolder.Text;
            if (folderBrowserDialog1.ShowDialog() != DialogResult.OK)
                return;
            txtImageFolder.Text = folderBrowserDialog1.SelectedPath;
            hshCFGItems["Image Folder " + cmbTables.Text + "." + cboImgFields.Text] = txtImageFolder.Text;
        }

        private void btnSelectTrailerFolder_Click(object sender, EventArgs e)
        {
            folderBrowserDialog1.SelectedPath = txtTrailerFolder.Text;
            if (folderBrowserDialog1.ShowDialog() == DialogResult.OK)
                txtTrailerFolder.Text = folderBrowserDialog1.SelectedPath;
        }

        // The current record's image file: the image field's value in the image folder.
        private string ImageFile()
        {
            DataRow row = SelectedRow();
            if (row == null || cboImgFields.Text == "" || !row.Table.Columns.Contains(cboImgFields.Text) || row[cboImgFields.Text] is DBNull || txtImageFolder.Text == "")
                return null;
            return Path.Combine(txtImageFolder.Text, row[cboImgFields.Text].ToString());
        }

        // A trailer is a file in the trailer folder named as the record's image file.
        private string TrailerFile()
        {
            string sImage = ImageFile();
            if (sImage == null || !Directory.Exists(txtTrailerFolder.Text))
                return null;
            return Directory.GetFiles(txtTrailerFolder.Text, Path.GetFileNameWithoutExtension(sImage) + ".*").FirstOrDefault();
        }

        // Shows the record's image (read through a copy, so the file stays free) and its trailer
        // button.
        private void userDataGridView_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            string sImage = ImageFile();
            picLogo.Image = sImage != null && File.Exists(sImage) ? new Bitmap(new MemoryStream(File.ReadAllBytes(sImage))) : null;
            btnTrailer.Visible = TrailerFile() != null;
        }

        private void StartProgram(string sFileName, string sArguments)
        {
            try
            {
                Process.Start(sFileName, sArguments);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, sFileName, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void picLogo_Click(object sender, EventArgs e)
        {
            if (picLogo.Image != null)
                StartProgram(ImageFile(), "");
        }

        private void btnTrailer_Click(object sender, EventArgs e)
        {
            StartProgram(TrailerFile(), "");
        }

        // The screen is captured and saved as the record's image, under the name in its image
        // field (asked for when the field is empty).
        private void toolStripButton_CaptureImage_Click(object sender, EventArgs e)
        {
            DataRow row = SelectedRow();
            if (row == null || cboImgFields.Text == "" || txtImageFolder.Text == "")
            {
                MessageBox.Show("Please select a movie, an image field and its cover arts folder.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            if (row[cboImgFields.Text] is DBNull || row[cboImgFields.Text].ToString() == "")
            {
                string sName = InputBox("Image file name?", "");
                if (sName == "")
                    return;
                row[cboImgFields.Text] = sName;
                SaveChanges();
            }
            Rectangle bounds = Screen.PrimaryScreen.Bounds;
            using (Bitmap capture = new Bitmap(bounds.Width, bounds.Height))
            {
                using (Graphics g = Graphics.FromImage(capture))
                    g.CopyFromScreen(bounds.Location, Point.Empty, bounds.Size);
                string sImage = ImageFile();
                capture.Save(sImage, Path.GetExtension(sImage).ToLower() == ".png" ? ImageFormat.Png : ImageFormat.Jpeg);
            }
            userDataGridView_CellClick(userDataGridView, null);
        }
        #endregion

        private void defaultDateForNULLDateTimeFieldToolStripMenuItem_Click(object sender, EventArgs e)
        {
            string sDate = InputBox("Default date for NULL date/time fields?", sDefaultDateTime);
            // Kept in the long form, which the record view's date picker takes as its text.
            if (sDate != "")
                sDefaultDateTime = Convert.ToDateTime(sDate).ToLongDateString();
        }

        #region grid look
        private static string FontText(Font font) => new FontConverter().ConvertToInvariantString(font);
        private static Font TextFont(object text) => (Font)new FontConverter().ConvertFromInvariantString(text.ToString());

        // The grid's colours and fonts from the settings, over the designer's.
        private void ApplyGridLook()
        {
            styleHeadings = styleHeadings ?? userDataGridView.ColumnHeadersDefaultCellStyle.Clone();
            styleRows = styleRows ?? userDataGridView.RowsDefaultCellStyle.Clone();
            userDataGridView.ColumnHeadersDefaultCellStyle = styleHeadings.Clone();
            userDataGridView.RowsDefaultCellStyle = styleRows.Clone();
            ApplyStyle(userDataGridView.ColumnHeadersDefaultCellStyle, "Column Headings");
            ApplyStyle(userDataGridView.RowsDefaultCellStyle, "Rows");
        }

        private void ApplyStyle(DataGridViewCellStyle style, string sKey)
        {
            if (hshCFGItems[sKey + " Font"] != null)
                style.Font = TextFont(hshCFGItems[sKey + " Font"]);
            if (hshCFGItems[sKey + " Color"] != null)
                style.ForeColor = Color.FromArgb(Convert.ToInt32(hshCFGItems[sKey + " Color"]));
            if (hshCFGItems[sKey + " Background Color"] != null)
                style.BackColor = Color.FromArgb(Convert.ToInt32(hshCFGItems[sKey + " Background Color"]));
        }

        // The table's column widths and each column's own look.
        private void ApplyColumnLook()
        {
            // The headings' height follows their font (Mono's grid does not size them itself).
            userDataGridView.ColumnHeadersHeight = (userDataGridView.ColumnHeadersDefaultCellStyle.Font ?? userDataGridView.Font).Height + 9;
            string[] sWidths = ((string)hshCFGItems["Column Widths " + sTableName] ?? "").Split(',');
            foreach (DataGridViewColumn column in userDataGridView.Columns)
            {
                if (column.Index < sWidths.Length && sWidths[column.Index] != "")
                    column.Width = Convert.ToInt32(sWidths[column.Index]);
                column.DefaultCellStyle = new DataGridViewCellStyle();
                ApplyStyle(column.DefaultCellStyle, ColumnKey(column));
            }
            // The rows' height follows the largest font that they show, as the headings' does.
            userDataGridView.RowTemplate.Height = userDataGridView.Columns.Cast<DataGridViewColumn>().Select(c => c.DefaultCellStyle.Font).Append(userDataGridView.RowsDefaultCellStyle.Font ?? userDataGridView.Font).Where(f => f != null).Max(f => f.Height) + 9;
            foreach (DataGridViewRow row in userDataGridView.Rows)
                row.Height = userDataGridView.RowTemplate.Height;
            bLoadingPage = false;
        }

        private bool ChooseFont(DataGridViewCellStyle style, string sKey)
        {
            fontDialog1.ShowColor = true;
            fontDialog1.Font = style.Font ?? userDataGridView.Font;
            fontDialog1.Color = style.ForeColor.IsEmpty ? userDataGridView.ForeColor : style.ForeColor;
            if (fontDialog1.ShowDialog() != DialogResult.OK)
                return false;
            style.Font = fontDialog1.Font;
            style.ForeColor = fontDialog1.Color;
            hshCFGItems[sKey + " Font"] = FontText(fontDialog1.Font);
            hshCFGItems[sKey + " Color"] = fontDialog1.Color.ToArgb().ToString();
            return true;
        }

        private bool ChooseColor(DataGridViewCellStyle style, string sKey)
        {
            colorDialog1.Color = style.BackColor;
            if (colorDialog1.ShowDialog() != DialogResult.OK)
                return false;
            style.BackColor = colorDialog1.Color;
            hshCFGItems[sKey + " Background Color"] = colorDialog1.Color.ToArgb().ToString();
            return true;
        }

        private void setColumnFontToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (ChooseFont(userDataGridView.ColumnHeadersDefaultCellStyle, "Column Headings"))
                ApplyColumnLook();
        }

        private void setColumnHeadingsColorToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ChooseColor(userDataGridView.ColumnHeadersDefaultCellStyle, "Column Headings");
        }

        private void setRowsFontToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (ChooseFont(userDataGridView.RowsDefaultCellStyle, "Rows"))
                ApplyColumnLook();
        }

        private void setRowsColorToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ChooseColor(userDataGridView.RowsDefaultCellStyle, "Rows");
        }

        // The selected columns: those of the selected cells.
        private IEnumerable<DataGridViewColumn> SelectedColumns()
        {
            return userDataGridView.SelectedCells.Cast<DataGridViewCell>().Select(c => c.OwningColumn).Distinct();
        }

        // The settings key of a column's own look.
        private string ColumnKey(DataGridViewColumn column) => "Column " + sTableName + "." + column.Name;

        // The look chosen for the first selected column (its named settings) goes to them all.
        private void SetSelectedColumnsLook(Func<DataGridViewCellStyle, string, bool> choose, params string[] sSettings)
        {
            DataGridViewColumn[] columns = SelectedColumns().ToArray();
            if (columns.Length == 0 || !choose(columns[0].DefaultCellStyle, ColumnKey(columns[0])))
                return;
            foreach (DataGridViewColumn column in columns)
                foreach (string sSetting in sSettings)
                    hshCFGItems[ColumnKey(column) + sSetting] = hshCFGItems[ColumnKey(columns[0]) + sSetting];
            ApplyColumnLook();
        }

        private void setColumnsFontColorToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SetSelectedColumnsLook(ChooseFont, " Font", " Color");
        }

        private void setColumnsBackgroundColorToolStripMenuItem_Click(object sender, EventArgs e)
        {
            SetSelectedColumnsLook(ChooseColor, " Background Color");
        }

        private void userDataGridView_ColumnWidthChanged(object sender, DataGridViewColumnEventArgs e)
        {
            if (!bLoadingPage && sTableName != null)
                hshCFGItems["Column Widths " + sTableName] = string.Join(",", userDataGridView.Columns.Cast<DataGridViewColumn>().Select(c => c.Width));
        }

        // Forgets the grid's fonts and colours and the table's column widths and looks.
        private void resetTableValuesToolStripMenuItem_Click(object sender, EventArgs e)
        {
            foreach (string sKey in hshCFGItems.Keys.Cast<string>().Where(k => k.StartsWith("Column Headings ") || k.StartsWith("Rows ") || k == "Column Widths " + sTableName || k.StartsWith("Column " + sTableName + ".")).ToList())
                hshCFGItems.Remove(sKey);
            ApplyGridLook();
            LoadPage();
        }
        #endregion

        // The current table as comma-separated lines: the fields the import reads, in the field
        // list's order without the key, so the file can be imported again.
        private void exportDataToFlatFileToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (sTableName == null)
                return;
            saveFileDialog1.Title = "Text File To Export To?";
            saveFileDialog1.Filter = "CSV (*.csv)|*.csv|Text (*.txt)|*.txt|All files (*.*)|*.*";
            saveFileDialog1.FileName = sTableName + ".csv";
            if (saveFileDialog1.ShowDialog() != DialogResult.OK)
                return;
            string[] sFields = lstFields.Items.Cast<object>().Select(i => FieldName(i.ToString())).Where(f => f != PrimaryKey).ToArray();
            DataSet ds = new DataSet();
            new OleDbDataAdapter("SELECT " + string.Join(", ", sFields.Select(f => "[" + f + "]")) + " FROM [" + sTableName + "]", connectionString).Fill(ds, sTableName);
            File.WriteAllLines(saveFileDialog1.FileName, ds.Tables[sTableName].Rows.Cast<DataRow>().Select(r =>
                string.Join(",", r.ItemArray.Select(v => v is DateTime d ? d.ToString("yyyy-MM-dd HH:mm:ss") : v.ToString()))));
            MessageBox.Show(ds.Tables[sTableName].Rows.Count + " records exported.", "OK", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        // AccessToSDF beside the exe: with "1" it exports the database for the PDA and ends;
        // without it shows its configuration.
        private void toolStripExportToPDA_Click(object sender, EventArgs e)
        {
            StartProgram(Path.Combine(Application.StartupPath, "AccessToSDF.exe"), "1");
        }

        private void Access2SDFConfiguration_Click(object sender, EventArgs e)
        {
            StartProgram(Path.Combine(Application.StartupPath, "AccessToSDF.exe"), "");
        }

        #region help
        private void toolStripRegister_Click(object sender, EventArgs e)
        {
            StartProgram("http://www.vendor.example/movielibrary.html", "");
        }

        private void toolStripMenuItem4_Click(object sender, EventArgs e)
        {
            string sRegCode = InputBox("Enter registration code for \"" + sProgramName + " " + sVersion + "\"", "");
            if (sRegCode == "")
                return;
            if (sRegCode == REGCODE)
            {
                Registry.CurrentUser.CreateSubKey("SOFTWARE\\MyDB").SetValue("DR", DateTime.Now.ToString());
                bRegister = true;
                MessageBox.Show("Thank you for purchasing \"" + sProgramName + "\"", "REGISTERED COPY ACTIVATED", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
                MessageBox.Show("Invalid registration code!", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        private void toolStripMenuContents_Click(object sender, EventArgs e)
        {
            Help.ShowHelp(this, Path.Combine(Application.StartupPath, "MyDB.chm"));
        }

        private void aboutDesktopPhotoDBToolStripMenuItem_Click(object sender, EventArgs e)
        {
            MessageBox.Show(sProgramName + "\nVersion " + sVersion + "\n" + (bRegister ? "Registered Version" : "Trial Version [" + nNumDaysLeft + " days left]"), "About " + sProgramName, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }
        #endregion

        // Paging keys: Page Up and Down, Ctrl+Home and Ctrl+End; F5 loads the page again.
        private void frmMain_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.PageDown) toolStripButton_NextPage.PerformClick();
            else if (e.KeyCode == Keys.PageUp) toolStripButton_PreviousPage.PerformClick();
            else if (e.Control && e.KeyCode == Keys.Home) toolStripButton_FirstPage.PerformClick();
            else if (e.Control && e.KeyCode == Keys.End) toolStripButton_LastPage.PerformClick();
            else if (e.KeyCode == Keys.F5) toolStripButton_Refresh.PerformClick();
            else return;
            e.Handled = true;
        }

        // The progress bar lies over the page-size box: it is shown only while a page loads.
        private void frmMain_Resize(object sender, EventArgs e)
        {
            prgProgress.Visible = false;
        }

        // A double-click on a row opens its record and saves it, as a click on its header does.
        // The edit the double-click began in its cell is ended first, or ending it later would
        // write the cell's old text over the record view's value.
        private void userDataGridView_DoubleClick(object sender, EventArgs e)
        {
            // The new row, which Mono's grid adds once it is entered, holds no record to open: the
            // value the ended edit wrote in it (Mono's grid writes a date's empty text as
            // DateTime.MinValue) is taken back, so the row stays one nothing was typed into.
            DataRow row = SelectedRow();
            object[] empty = row != null && row.RowState == DataRowState.Added && row.ItemArray.All(v => v is DBNull) ? row.ItemArray : null;
            userDataGridView.EndEdit();
            if (empty != null)
            {
                row.ItemArray = empty;
                return;
            }
            if (userDataGridView.CurrentRow != null && SelectedRow() != null)
            {
                userDataGridView_RowHeaderMouseClick(userDataGridView, new DataGridViewCellMouseEventArgs(-1, userDataGridView.CurrentRow.Index, 0, 0, new MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0)));
                SaveChanges();
            }
        }
    }
}
