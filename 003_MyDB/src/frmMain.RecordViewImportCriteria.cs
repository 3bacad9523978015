/*
 * Handles the main form's record editing, field ordering, database compacting, CSV import and
 * filter building. A row-header click builds a dialog with one label and one input control per
 * table column, picked by the column's data type. It shows the dialog modally, writes edited
 * values back to the grid row on OK, then saves the dialog's layout. The up and down buttons
 * reorder lstFields, and that order matters to the other handlers: the record dialog reads list
 * entries by column position, and the import maps CSV columns to fields in list order. The
 * criteria handlers append SQL-style clauses to txtFilter.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Windows.Forms;

using CD_Library;

namespace MyDB
{
  public partial class frmMain : Form
  {
    /// <summary>
    /// Shows the clicked grid row in the RecView dialog, copies the edited values back into the
    /// same row when the dialog returns OK, and keeps any layout changes made in the dialog.
    /// </summary>
    private void userDataGridView_RowHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
    {
      // The new-row line holds no record to show.
      if (userDataGridView.Rows[e.RowIndex].IsNewRow)
        return;
      // Uses the layout saved for this table if its file exists; otherwise the dialog gets a
      // default size of 420 by 500.
      if (File.Exists(sTableName + "_recview.mdf"))
        LoadRecView(sTableName + "_recview.mdf");
      else
      {
        RecView.sWidth = "420";
        RecView.sHeight = "500";
      }

      string sVal = null;
      int indexStart = 0;
      int indexEnd = 0;
      string sFieldname = null;
      string sFieldLength = null;

      if (labels != null)
        labels.Clear();
      if (textboxes != null)
        textboxes.Clear();
      if (comboboxes != null)
        comboboxes.Clear();
      if (checkboxes != null)
        checkboxes.Clear();

      int cnt = 0;
      int yVal = 75;
      int nComboIndex = -1;
      int textnum = 0;
      int comboboxnum = 0;
      int checkboxnum = 0;
      int dtpnum = 0;
      int nMemoWidthMax = 0;
      int nMaxFieldLength = 0;

      // Any layout value still at zero gets a default: 20 px control height, 25 px row step, label
      // x of 20, label width 50, memo width 512 and 4 memo lines.
      if (nCHeight == 0)
        nCHeight = 20;
      if (nCY == 0)
        nCY = 25;
      if (nLblStart == 0)
        nLblStart = 20;
      if (nLblWidth == 0)
        nLblWidth = 50;
      if (nMemoWidth == 0)
        nMemoWidth = 512;
      if (nMemoNumLines == 0)
        nMemoNumLines = 4;

      // Data controls start 10 px right of the label column, so the defaults give 20 + 50 + 10 =
      // 80.
      nDataStart = nLblStart + nLblWidth + 10;
      // With the defaults a memo box is 20 * 4 + 10 = 90 px tall.
      nMemoHeight = (nCHeight * nMemoNumLines) + 10;

      // Each control kind has its own list and counter, so a control's index in its list differs
      // from the column index cnt.
      labels = new ArrayList();
      textboxes = new ArrayList();
      comboboxes = new ArrayList();
      checkboxes = new ArrayList();
      dtpickers = new ArrayList();

      // Each column gets a right-aligned label at yVal and one data control on the same row, and
      // yVal moves down by nCY after each column.
      foreach (DataColumn column in userTable.Columns)
      {
        labels.Add(new Label());
        ((Label)labels[cnt]).Location = new Point(nLblStart, yVal);
        ((Label)labels[cnt]).Size = new Size(nLblWidth, nCHeight);
        ((Label)labels[cnt]).Text = userDataGridView.Columns[cnt].Name;
        ((Label)labels[cnt]).TextAlign = ContentAlignment.MiddleRight;
        RecView.Controls.Add(((Label)labels[cnt]));

        object columnValue;
        // The grid column at position cnt gives both the label text and the value, so the loop
        // relies on the grid listing the table's columns in table order.
        columnValue = userDataGridView.Rows[e.RowIndex].Cells[cnt].Value;

        switch (column.DataType.ToString())
        {
          case "System.DateTime":
            dtpickers.Add(new DateTimePicker());
            // A null date shows the text in sDefaultDateTime instead of a value.
            if (columnValue is System.DBNull)
              ((DateTimePicker)dtpickers[dtpnum]).Text = sDefaultDateTime;
            else
              ((DateTimePicker)dtpickers[dtpnum]).Value = Convert.ToDateTime(columnValue);

            ((DateTimePicker)dtpickers[dtpnum]).Location = new Point(nDataStart, yVal);
            RecView.Controls.Add(((DateTimePicker)dtpickers[dtpnum]));
            dtpnum++;

            break;

          // Booleans get a square check box, nCHeight on each side, and a null value shows as
          // unchecked.
          case "System.Boolean":
            checkboxes.Add(new CheckBox());
            ((CheckBox)checkboxes[checkboxnum]).Location = new Point(nDataStart, yVal);
            ((CheckBox)checkboxes[checkboxnum]).Name = userDataGridView.Columns[cnt].Name;
            ((CheckBox)checkboxes[checkboxnum]).Size = new Size(nCHeight, nCHeight);
            ((CheckBox)checkboxes[checkboxnum]).TabIndex = cnt;
            if (columnValue is System.DBNull)
              ((CheckBox)checkboxes[checkboxnum]).Checked = false;
            else
              ((CheckBox)checkboxes[checkboxnum]).Checked = Convert.ToBoolean(userDataGridView.Rows[e.RowIndex].Cells[cnt].Value);

            RecView.Controls.Add(((CheckBox)checkboxes[checkboxnum]));

            checkboxnum++;

            break;

          case "System.Int32":
          case "System.Int16":
          case "System.Byte":
            // The lstFields entry at the same position tells whether this integer column is linked
            // to a lookup table.
            sVal = lstFields.Items[cnt].ToString();

            if (sVal.Contains("->"))
            {
              comboboxes.Add(new ComboBox());

              int equals;
              string sValField;

              int dot = sVal.IndexOf(".");

              equals = sVal.IndexOf("=");
              sValField = sVal.Substring(equals + 1, (sVal.Length - equals) - 1);

              string sFieldName = sVal.Substring((dot + 1), (equals - dot) - 1);

              // A lookup entry reads "Field -> Table.Key=Text"; the first "." must be the one
              // after the table name. For "Genre -> Genres.ID=Name", dash 6 and dot 15 give
              // tableName "Genres" (9 to 15), sFieldName "ID" and sValField "Name".
              int dash = sVal.IndexOf("->");
              string tableName = sVal.Substring((dash + 3), (dot - dash) - 3);


              // Reads key and display text from the lookup table, sorted by text, so combo item n
              // comes from data row n.
              OleDbDataAdapter pkDataAdapter = new OleDbDataAdapter("select [" + sFieldName + "], [" + sValField + "] from " + tableName + " Order By [" + sValField + "]", connectionString);
              LinkDataSet = new DataSet(tableName);
              pkDataAdapter.Fill(LinkDataSet, tableName);

              int nMaxFieldLen = 0;
              int nRowsTables = LinkDataSet.Tables[tableName].Rows.Count;

              nComboIndex = -1;
              // Fills the combo with each display text, tracks the longest text, and remembers the
              // row whose key equals the cell value.
              for (int nRow = 0; nRow < nRowsTables; nRow++)
              {
                int nVal = Convert.ToInt32(LinkDataSet.Tables[tableName].Rows[nRow][0]);
                string sCurrItm = LinkDataSet.Tables[tableName].Rows[nRow][1].ToString();
                if (nMaxFieldLen < sCurrItm.Length)
                  nMaxFieldLen = sCurrItm.Length;

                ((ComboBox)comboboxes[comboboxnum]).Items.Add(sCurrItm);
                // A null cell gives an empty string, which matches no key, so the combo stays at
                // index -1 with nothing selected.
                if (nVal.ToString() == userDataGridView.Rows[e.RowIndex].Cells[cnt].Value.ToString())
                  nComboIndex = nRow;
              }

              // The combo is 7 px per character of its longest item and at least 10 characters
              // wide, so a 4-letter longest item gives 70 px and a 20-letter one 140 px.
              nMaxFieldLen = nMaxFieldLen < 10 ? 10 : nMaxFieldLen;
              ((ComboBox)comboboxes[comboboxnum]).Location = new Point(nDataStart, yVal);
              ((ComboBox)comboboxes[comboboxnum]).Name = userDataGridView.Columns[cnt].Name;
              ((ComboBox)comboboxes[comboboxnum]).Size = new Size((nMaxFieldLen * 7), nCHeight);
              ((ComboBox)comboboxes[comboboxnum]).TabIndex = cnt;
              RecView.Controls.Add(((ComboBox)comboboxes[comboboxnum]));

              ((ComboBox)comboboxes[comboboxnum]).SelectedIndex = nComboIndex;

              comboboxnum++;
            }
            else
            {
              // An unlinked integer column gets a plain text box as wide as the labels.
              textboxes.Add(new TextBox());
              ((TextBox)textboxes[textnum]).Location = new Point(nDataStart, yVal);
              ((TextBox)textboxes[textnum]).Name = userDataGridView.Columns[cnt].Name;
              ((TextBox)textboxes[textnum]).Size = new Size(nLblWidth, nCHeight);
              ((TextBox)textboxes[textnum]).TabIndex = cnt;
              ((TextBox)textboxes[textnum]).Text = userDataGridView.Rows[e.RowIndex].Cells[cnt].Value.ToString();
              RecView.Controls.Add(((TextBox)textboxes[textnum]));

              textnum++;
            }
            break;

          // Every other type gets a text box, sized by type and, for text columns, by the field
          // length stored for the table.
          default:
            textboxes.Add(new TextBox());
            ((TextBox)textboxes[textnum]).Name = userDataGridView.Columns[cnt].Name;
            switch (column.DataType.ToString())
            {
              // Decimals and doubles use a label-width box.
              case "System.Decimal":
              case "System.Double":
                {
                  ((TextBox)textboxes[textnum]).Size = new Size(nLblWidth, nCHeight);
                  ((TextBox)textboxes[textnum]).Text = userDataGridView.Rows[e.RowIndex].Cells[cnt].Value.ToString();
                  ((TextBox)textboxes[textnum]).Location = new Point(nDataStart, yVal);
                  break;
                }
              default:
                {
                  // The table's field list is one string split by sDelimiter; each entry holds the
                  // name before the first "|" and the length after the second "|".
                  sVal = sltTablesFields[cmbTables.Text].ToString();
                  sFieldValues = sVal.Split(sDelimiter);
                  for (int nField = 0; nField < sFieldValues.GetLength(0); nField++)
                  {
                    indexStart = sFieldValues[nField].IndexOf("|");
                    indexEnd = sFieldValues[nField].IndexOf("|", indexStart + 1);
                    sFieldname = sFieldValues[nField].Substring(0, indexStart);
                    if (sFieldname == column.ColumnName)
                    {
                      sFieldLength = sFieldValues[nField].Substring(indexEnd + 1);
                      // A length of "0" or empty means an unbounded text field, shown as a
                      // multi-line box with a vertical scroll bar.
                      if ((sFieldLength == "0") || (sFieldLength == ""))
                      {
                        ((TextBox)textboxes[textnum]).Multiline = true;
                        ((TextBox)textboxes[textnum]).ScrollBars = ScrollBars.Vertical;
                        ((TextBox)textboxes[textnum]).Width = nMemoWidth;
                        ((TextBox)textboxes[textnum]).Height = nMemoHeight;
                        ((TextBox)textboxes[textnum]).Location = new Point(nDataStart, yVal);
                        // Moves the next row down by the memo's extra height, 90 - 20 = 70 px with
                        // the defaults, so the next control does not overlap the box.
                        yVal += (nMemoHeight - nCHeight);
                        break;
                      }
                      else
                      {
                        ((TextBox)textboxes[textnum]).Height = nCHeight;
                        ((TextBox)textboxes[textnum]).Location = new Point(nDataStart, yVal);
                        // Width is 12 px per character, capped to fit the dialog: a length of 50
                        // gives 600, and sRVWidth "420" with nDataStart 80 caps it at 420 - 80 -
                        // 60 = 280. If no entry matches the column, the box keeps its default
                        // size.
                        nMaxFieldLength = 12 * Convert.ToInt32(sFieldLength);
                        nMemoWidthMax = Convert.ToInt32(sRVWidth) - nDataStart - 60;

                        if (nMaxFieldLength > nMemoWidthMax)
                          nMaxFieldLength = nMemoWidthMax;

                        ((TextBox)textboxes[textnum]).Width = nMaxFieldLength;
                        break;
                      }
                    }
                  }

                  ((TextBox)textboxes[textnum]).Text = userDataGridView.Rows[e.RowIndex].Cells[cnt].Value.ToString();
                  break;
                }
            }


            ((TextBox)textboxes[textnum]).TabIndex = cnt;
            RecView.Controls.Add(((TextBox)textboxes[textnum]));
            textnum++;
            break;
        }

        // Lets the form repaint while the controls are being built.
        Application.DoEvents();
        yVal += nCY;
        cnt++;
      }

      // Passes the current layout to the dialog as strings; the dialog may change them, and they
      // are read back after it closes.
      RecView.sFieldHeight = nCHeight.ToString();
      RecView.sFieldnameWidth = nLblWidth.ToString();
      RecView.sFieldNameX = nLblStart.ToString();
      RecView.sFieldYD = nCY.ToString();
      RecView.sMemoWidth = nMemoWidth.ToString();
      RecView.sMemoNumLines = nMemoNumLines.ToString();
      RecView.ShowDialog();

      // Walks the columns again in the same order with the counters reset, so each control list is
      // read in the order it was filled.
      if (RecView.bOK)
      {
        cnt = 0;
        textnum = 0;
        comboboxnum = 0;
        checkboxnum = 0;
        dtpnum = 0;


        foreach (DataColumn column in userTable.Columns)
        {
          switch (column.DataType.ToString())
          {
            case "System.Boolean":
              {
                userDataGridView.Rows[e.RowIndex].Cells[cnt].Value = ((CheckBox)checkboxes[checkboxnum]).Checked;
                checkboxnum++;
                break;
              }
            case "System.DateTime":
              {
                userDataGridView.Rows[e.RowIndex].Cells[cnt].Value = ((DateTimePicker)dtpickers[dtpnum]).Value;
                dtpnum++;
                break;
              }
            // An empty text box stores a database null, not an empty string.
            case "System.String":
              {
                if (((TextBox)textboxes[textnum]).Text == "")
                  userDataGridView.Rows[e.RowIndex].Cells[cnt].Value = System.DBNull.Value;
                else
                  userDataGridView.Rows[e.RowIndex].Cells[cnt].Value = ((TextBox)textboxes[textnum]).Text;

                textnum++;
                break;
              }
            // Covers numeric and other types: a linked field reads its combo, and any other field
            // reads its text box.
            default:
              {
                sVal = lstFields.Items[cnt].ToString();

                if (sVal.Contains("->"))
                {
                  int dot = sVal.IndexOf(".");
                  int dash = sVal.IndexOf("->");
                  string tableName = sVal.Substring((dash + 3), (dot - dash) - 3);

                  int sel;
                  sel = ((ComboBox)comboboxes[comboboxnum]).SelectedIndex;

                  // With no item selected the link is cleared to null.
                  if (sel == -1)
                    userDataGridView.Rows[e.RowIndex].Cells[cnt].Value = DBNull.Value;
                  else
                  {
                    // The key is the part before "|" of the cboItems entry for this column, at the
                    // selected position, so that list must follow the same text order as the combo
                    // items.
                    string sIndex = cboItems[cnt][sel];
                    int nLinkItm = Convert.ToInt32(sIndex.Substring(0, sIndex.IndexOf("|")));
                    userDataGridView.Rows[e.RowIndex].Cells[cnt].Value = nLinkItm;
                  }
                  comboboxnum++;
                }
                else
                {
                  // "$12.50" is stored as 12.50. For "($12.50)" the substring drops "($" and the
                  // trailing ")", and the amount in parentheses is stored negative, -12.50.
                  if (((TextBox)textboxes[textnum]).Text.StartsWith("$"))
                    userDataGridView.Rows[e.RowIndex].Cells[cnt].Value = Convert.ToDecimal(((TextBox)textboxes[textnum]).Text.Substring(1));
                  else
                    if (((TextBox)textboxes[textnum]).Text.StartsWith("($"))
                    {
                      string sTemp = ((TextBox)textboxes[textnum]).Text;
                      int n1 = sTemp.IndexOf("$");
                      sTemp = sTemp.Substring(n1 + 1, sTemp.Length - n1 - 2);
                      userDataGridView.Rows[e.RowIndex].Cells[cnt].Value = -Convert.ToDecimal(sTemp);

                    }
                    else
                      if ((((TextBox)textboxes[textnum]).Text == "") || (((TextBox)textboxes[textnum]).Text == null))
                        userDataGridView.Rows[e.RowIndex].Cells[cnt].Value = System.DBNull.Value;
                      else
                        userDataGridView.Rows[e.RowIndex].Cells[cnt].Value = ((TextBox)textboxes[textnum]).Text;

                  textnum++;
                }
                break;
              }
          }
          cnt++;
        }
      }
      // The layout is read back whether or not the user pressed OK, so layout changes are kept
      // even when the edit is cancelled.
      nCHeight = Convert.ToInt32(RecView.sFieldHeight);
      nLblWidth = Convert.ToInt32(RecView.sFieldnameWidth);
      nLblStart = Convert.ToInt32(RecView.sFieldNameX);
      nCY = Convert.ToInt32(RecView.sFieldYD);
      nMemoWidth = Convert.ToInt32(RecView.sMemoWidth);
      nMemoNumLines = Convert.ToInt32(RecView.sMemoNumLines);

      // Saved under the table the layout was loaded for, which the grid shows.
      SaveRecView(sTableName);

      // Labels exist for every column, while the other controls only up to their counters.
      // Disposing them takes them out of the dialog, which is left empty for the next record.
      for (cnt = 0; cnt < userTable.Columns.Count; cnt++)
        ((Label)labels[cnt]).Dispose();

      for (cnt = 0; cnt < textnum; cnt++)
        ((TextBox)textboxes[cnt]).Dispose();

      for (cnt = 0; cnt < comboboxnum; cnt++)
        ((ComboBox)comboboxes[cnt]).Dispose();

      for (cnt = 0; cnt < checkboxnum; cnt++)
        ((CheckBox)checkboxes[cnt]).Dispose();

      for (cnt = 0; cnt < dtpnum; cnt++)
        ((DateTimePicker)dtpickers[cnt]).Dispose();
    }

    /// <summary>
    /// Swaps the selected field with the one above it; nothing happens at the top of the list.
    /// </summary>
    private void btnUp_Click(object sender, EventArgs e)
    {
      if (lstFields.SelectedIndex == -1)
      {
        MessageBox.Show("Please select an item to move.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        return;
      }
      else
        if (lstFields.SelectedIndex == 0)
          return;

      string sTemp = lstFields.Items[lstFields.SelectedIndex - 1].ToString();
      int nIndex = lstFields.SelectedIndex;

      // Index 3 swaps with index 2, and the selection then moves to 2.
      lstFields.Items[lstFields.SelectedIndex - 1] = lstFields.Items[lstFields.SelectedIndex];
      lstFields.Items[lstFields.SelectedIndex] = sTemp;
      // The selection is cleared and then set to the item's new position, so the moved field stays
      // selected.
      lstFields.SelectedIndex = -1;
      lstFields.SelectedIndex = nIndex - 1;
    }

    /// <summary>
    /// Swaps the selected field with the one below it; nothing happens at the bottom of the list.
    /// </summary>
    private void btnDown_Click(object sender, EventArgs e)
    {
      if (lstFields.SelectedIndex == -1)
      {
        MessageBox.Show("Please select an item to move.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        return;
      }
      else
        if (lstFields.SelectedIndex == lstFields.Items.Count - 1)
          return;

      string sTemp = lstFields.Items[lstFields.SelectedIndex + 1].ToString();
      int nIndex = lstFields.SelectedIndex;

      lstFields.Items[lstFields.SelectedIndex + 1] = lstFields.Items[lstFields.SelectedIndex];
      lstFields.Items[lstFields.SelectedIndex] = sTemp;
      lstFields.SelectedIndex = -1;
      lstFields.SelectedIndex = nIndex + 1;
    }

    /// <summary>
    /// Compacts the configured database into a new file, then puts it in place of the original.
    /// </summary>
    private void compactDatabaseToolStripMenuItem_Click(object sender, EventArgs e)
    {
      Cursor = Cursors.WaitCursor;
      this.Text = "BUSY: Compacting ";
      // Lets the busy title and wait cursor show before the compact starts.
      Application.DoEvents();

      string dbFile = hshCFGItems["Database"].ToString();
      string cs = null;
      string cfile = null;

      // Files ending in "accdb" use the ACE provider; all others use the Jet 4.0 provider.
      if (dbFile.EndsWith("accdb"))
      {
        cs = @"Data Source={0};Provider=Microsoft.ACE.OLEDB.12.0;";
        // The compacted copy gets a random name in the database's folder, so it cannot clash with
        // an existing file.
        cfile = Path.Combine(Path.GetDirectoryName(dbFile), Guid.NewGuid().ToString("N") + ".accdb");
      }
      else
      {
        cs = @"Data Source={0};Provider=Microsoft.Jet.OLEDB.4.0;";
        cfile = Path.Combine(Path.GetDirectoryName(dbFile), Guid.NewGuid().ToString("N") + ".mdb");
      }

      JRO.JetEngine je = new JRO.JetEngine();
      try
      {
        // The original is deleted only after the compact succeeds; if the compact throws, delete
        // and move are skipped and the original stays as it was.
        je.CompactDatabase(string.Format(cs, dbFile), string.Format(cs, cfile));
        File.Delete(dbFile);
        File.Move(cfile, dbFile);
      }
      catch (Exception ex)
      {
        MessageBox.Show(ex.Message, "ERROR (compactDatabaseToolStripMenuItem_Click)", MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
      finally
      {
        // The title and cursor are restored whether or not the compact succeeded.
        this.Text = sDatabaseName;
        Cursor = Cursors.Default;
      }
    }

    /// <summary>
    /// Imports a comma-separated file into the current table, one insert per line, with a parameter
    /// for every non-key field.
    /// </summary>
    private void importDataFromExcelToolStripMenuItem_Click(object sender, EventArgs e)
    {
      openFileDialog1.FileName = "";

      openFileDialog1.Title = "Text File To Import?";
      openFileDialog1.Filter = "CSV (*.csv)|*.csv|Text (*.txt)|*.txt|All files (*.*)|*.*";
      openFileDialog1.FilterIndex = 0;
      openFileDialog1.RestoreDirectory = true;

      DialogResult dlgResult = openFileDialog1.ShowDialog();

      if (dlgResult != DialogResult.OK)
        return;

      // The connection is opened before the header question and stays open for the whole import.
      OleDbConnection tw_dbc = new OleDbConnection(connectionString);
      tw_dbc.Open(); // open the connection

      bool bColumnNames = false;
      if (MessageBox.Show("Does the first record contain column headings?", "TABLE IMPORT", MessageBoxButtons.YesNo,
                                  MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2, 0, false) == DialogResult.Yes)
      {
        bColumnNames = true;
      }

      int cnt = 0;

      using (TextReader tw_reader = new StreamReader(openFileDialog1.FileName))
      {
        string sline = null;
        string sInsertValue = null;
        string sInsertColumnNames = null;

        // When the file has headings, the first line is read only to skip it; its values are
        // overwritten just below.
        if (bColumnNames)
        {
          sline = tw_reader.ReadLine();
          sFieldValues = sline.Split(new char[] { ',' });
        }

        // Builds a map from field name to its type code, the text between the first and second "|"
        // of each field entry.
        string sVal = sltTablesFields[cmbTables.Text].ToString();
        sFieldValues = sVal.Split(sDelimiter);
        int indexStart = 0;
        int indexEnd = 0;
        string sFieldName = null;
        string sFieldType = null;
        Hashtable htFieldNameType = new Hashtable();

        for (int nField = 0; nField < sFieldValues.GetLength(0); nField++)
        {
          indexStart = sFieldValues[nField].IndexOf("|");
          indexEnd = sFieldValues[nField].IndexOf("|", indexStart + 1);
          sFieldName = sFieldValues[nField].Substring(0, indexStart);
          sFieldType = sFieldValues[nField].Substring(indexStart + 1, indexEnd - indexStart - 1);
          htFieldNameType[sFieldName] = sFieldType;
       }


        try
        {
          // Each remaining line becomes one row; an exception at any line ends the import, and
          // rows already inserted stay in the table.
          while ((sline = tw_reader.ReadLine()) != null)
          {
            sFieldValues = sline.Split(new char[] { ',' });
            string sPkField = sltPrimaryKeys[cmbTables.Text].ToString();

            // Column names cover every list field except the primary key, by its field name (a
            // linked field without its " -> ..." part), and are rebuilt for each line.
            for (int nField = 0; nField < lstFields.Items.Count; nField++)
              if (lstFields.Items[nField].ToString() != sPkField)
                sInsertColumnNames = sInsertColumnNames + "[" + FieldName(lstFields.Items[nField].ToString()) + "],";

            OleDbCommand cmd = new OleDbCommand();
            // Values are taken by position: CSV column nColumn feeds the same list field as the
            // column names, the key skipped. The file's columns must follow the current field
            // order. A comma inside a value splits it.
            int nColumn = 0;
            for (int nField = 0; nField < lstFields.Items.Count; nField++)
              if (lstFields.Items[nField].ToString() != sPkField)
              switch (htFieldNameType[FieldName(lstFields.Items[nField].ToString())].ToString())
              {
                // For these type codes, which the criteria builder quotes with "#" or "'", the CSV
                // text is passed as is, so an empty value stays an empty string.
                case "7":
                case "130":
                  sInsertValue = sInsertValue + "?,";
                  cmd.Parameters.AddWithValue("@p" + nField, sFieldValues[nColumn++]);
                  break;
                // For all other types an empty CSV value is passed as a database null.
                default:
                  sInsertValue = sInsertValue + "?,";
                  cmd.Parameters.AddWithValue("@p" + nField, sFieldValues[nColumn] == "" ? (object)DBNull.Value : sFieldValues[nColumn]);
                  nColumn++;
                  break;
              }

            // Drops the trailing commas: with fields Name and Price after the key, the statement
            // becomes Insert Into [T] ([Name],[Price]) Values (?,?).
            sInsertColumnNames = sInsertColumnNames.Substring(0, sInsertColumnNames.Length-1);
            sInsertValue = sInsertValue.Substring(0, sInsertValue.Length - 1);
            string StrInstruction = "Insert Into [" + sTableName + "] (" + sInsertColumnNames + ") Values (" + sInsertValue + ")";

            cmd.CommandText = StrInstruction;
            cmd.Connection = tw_dbc;
            // OLE DB binds the "?" placeholders by position, in the order the parameters were
            // added, not by their names.
            cmd.ExecuteNonQuery();
            cnt++;
            Application.DoEvents();
            this.Text = "Importing record " + cnt;

            sInsertColumnNames = null;
            sInsertValue = null;
          }

          tw_reader.Close();

          // One record or none gives the singular message.
          if(cnt > 1)
            MessageBox.Show(cnt + " records imported.", "OK", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
          else
            MessageBox.Show(cnt + " record imported.", "OK", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);

          // Reloads the grid so the new rows show.
          toolStripButton_Refresh.PerformClick();
        }

        catch (Exception ex)
        {
          MessageBox.Show(ex.Message.ToString(), "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
        }
      }
      // The connection is closed on both the success and the error path, since the catch lies
      // inside the using block.
      tw_dbc.Close();
      tw_dbc.Dispose();
    }

    /// <summary>
    /// Checks the picked field, operator and value, then appends one clause for the field to the
    /// filter text.
    /// </summary>
    private void btnAddCriteria_Click(object sender, EventArgs e)
    {
      if (lstFields.SelectedIndex == -1)
      {
        MessageBox.Show("Please select a field to filter on.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        return;
      }

      if (cboCondOp.SelectedIndex == -1)
      {
        MessageBox.Show("Please select an operator.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        return;
      }

      // A value must be typed only when the text box is showing.
      if (txtCriteria.Visible)
        if ((txtCriteria.Text == "") || (txtCriteria.Text == null))
        {
          MessageBox.Show("Please type in a criteria.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
          txtCriteria.Focus();
          return;
        }

      // Is Exactly on a linked field filters on the key of the value picked in cboCriteria.
      if (cboCriteria.Visible && (cboCondOp.SelectedIndex == 1) && (cboCriteria.SelectedIndex == -1))
      {
        MessageBox.Show("Please select a criteria.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        cboCriteria.Focus();
        return;
      }

      // AND or OR is needed only when the filter already has a clause.
      if ((cboAND_OR.SelectedIndex == -1) && ((txtFilter.Text != "") && (txtFilter.Text != null)))
      {
        MessageBox.Show("Please select AND or OR.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        return;
      }

      // Doubles single quotes so the typed text stays inside the quoted literal. The typed text is
      // put back at the end, so a second criterion does not escape it again.
      string sTypedCriteria = txtCriteria.Text;
      txtCriteria.Text = txtCriteria.Text.Replace("'", "''");
      string filterValue = null;
      int dash = lstFields.Text.IndexOf("->");
      // A linked entry "Genre -> Genres.ID=Name" gives "Genre"; dash - 1 also drops the space
      // before the arrow.
      string fieldName = dash > 0 ? lstFields.Text.Substring(0, dash - 1) : lstFields.Text;

      string sLengthAndType = sGetFieldLengthAndType(cmbTables.Text, fieldName);
      // The field type code is the part of the returned string after "|".
      int nFieldType = Convert.ToInt32(sLengthAndType.Substring(sLengthAndType.IndexOf("|") + 1));

      switch (cboCondOp.SelectedIndex)
      {
        case 0:		// Contains
          filterValue = " LIKE '%" + txtCriteria.Text + "%'";
          break;

        case 1:		// Is Exactly
          if (cboCriteria.Visible)
          {
            // The key is the part before "|" of the cboItems entry at the picked field and item
            // positions.
            string sVal = cboItems[lstFields.SelectedIndex][cboCriteria.SelectedIndex];
            int nVal = Convert.ToInt32(sVal.Substring(0, sVal.IndexOf("|")));
            filterValue = " = " + nVal;
          }
          else
            if (cboTrueFalse.Visible)
              if (cboTrueFalse.SelectedIndex == 0)
                filterValue = "= true";
              else
                if (cboTrueFalse.SelectedIndex == 1)
                  filterValue = "= false";
                else
                  filterValue = "= false";
            else
              if (nFieldType == 7)
                filterValue = " = #" + txtCriteria.Text + "#";
              else
                if (nFieldType == 130)
                  filterValue = " = '" + txtCriteria.Text + "'";
                else
                  filterValue = " = " + txtCriteria.Text;
          break;

        case 2:		// Starts With
          filterValue = " LIKE '" + txtCriteria.Text + "%'";
          break;

        case 3:		// Greater Than
          // Comparisons put only type 7 values inside "#"; all other values are used as typed.
          if (nFieldType == 7)
            filterValue = " > #" + txtCriteria.Text + "#";
          else
            filterValue = " > " + txtCriteria.Text;
          break;

        case 4:		// Greater Than or Equal to
          if (nFieldType == 7)
            filterValue = " >= #" + txtCriteria.Text + "#";
          else
            filterValue = " >= " + txtCriteria.Text;
          break;

        case 5:		// Less Than
          if (nFieldType == 7)
            filterValue = " < #" + txtCriteria.Text + "#";
          else
            filterValue = " < " + txtCriteria.Text;
          break;

        case 6:		// Less Than or Equal to
          if (nFieldType == 7)
            filterValue = " <= #" + txtCriteria.Text + "#";
          else
            filterValue = " <= " + txtCriteria.Text;
          break;

        case 7:		// Is Not Exactly
          if (nFieldType == 7)
            filterValue = " <> #" + txtCriteria.Text + "#";
          else
            if (nFieldType == 130)
              filterValue = " <> '" + txtCriteria.Text + "'";
            else
              filterValue = " <> " + txtCriteria.Text;
          break;

        case 8:		// Does Not Contain
          filterValue = " NOT LIKE '%" + txtCriteria.Text + "%'";
          break;

      }

      // The first clause stands alone, and later ones are joined with the AND/OR text: Price
      // greater than 10 followed by AND Name contains O'Brien gives "[Price]  > 10 AND [Name]
      // LIKE '%O''Brien%'". A linked field is named by its part before " ->".
      if (cboCriteria.Visible)
      {
        string sFieldName = lstFields.Text.Substring(0, lstFields.Text.IndexOf("->") - 1);
        if ((txtFilter.Text == "") || (txtFilter.Text == null))
          txtFilter.Text = txtFilter.Text + "[" + sFieldName + "] " + filterValue;
        else
          txtFilter.Text = txtFilter.Text + " " + cboAND_OR.Text + " [" + sFieldName + "] " + filterValue;
      }
      else
        if ((txtFilter.Text == "") || (txtFilter.Text == null))
          txtFilter.Text = txtFilter.Text + "[" + lstFields.Text + "] " + filterValue;
        else
          txtFilter.Text = txtFilter.Text + " " + cboAND_OR.Text + " [" + lstFields.Text + "] " + filterValue;
      txtCriteria.Text = sTypedCriteria;
    }

    /// <summary>
    /// Empties the filter, so the next criterion starts a new filter and needs no AND or OR.
    /// </summary>
    private void btnClearCriteria_Click(object sender, EventArgs e)
    {
      txtFilter.Text = null;
    }
  }
}
