/*
 * Edits the records of the grid's table and the fields of the table shown in the field list,
 * through OleDb commands built from sTableName and the key stored in sltPrimaryKeys. Adding,
 * copying, deleting and prompted entry each write one command and then reload the page through
 * LoadPage. Grid edits reach SaveChanges from three grid events, each queued with BeginInvoke.
 * Selecting a field in lstFields fills the field editor from the stored schema. The add, modify
 * and delete buttons run ALTER TABLE through AlterTable, which rereads the schema, and then reload
 * the grid with btnLoad. Field links live in the lstFields item text, and the auto prompt field
 * lists live in hshCFGItems.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Windows.Forms;

namespace MyDB
{
    public partial class frmMain
    {
        // Set while lstFields_Click fills the field editor, so chkAutoPrompt_CheckedChanged does
        // not take that for the user's choice.
        private bool bFillingFieldEditor;

        /// <summary>
        /// The key field of the grid's table; the SortedList indexer gives null when no key is
        /// recorded for the table, and callers test for that.
        /// </summary>
        private string PrimaryKey => (string)sltPrimaryKeys[sTableName];

        private DataRow SelectedRow()
        {
            // Null when the grid has no current row or its item is not a DataRowView, so callers
            // can use one null test for "nothing selected".
            DataRowView view = userDataGridView.CurrentRow?.DataBoundItem as DataRowView;
            return view?.Row;
        }

        // INSERT INTO [t] ([f1], [f2]) VALUES (?, ?) with the values as parameters, an empty value
        // as NULL.
        private void InsertRecord(string[] sFields, object[] values)
        {
            using (OleDbConnection conn = new OleDbConnection(connectionString))
            {
                conn.Open();
                OleDbCommand cmd = new OleDbCommand("INSERT INTO [" + sTableName + "] (" + string.Join(", ", sFields.Select(f => "[" + f + "]")) + ") VALUES (" + string.Join(", ", sFields.Select(f => "?")) + ")", conn);
                // OleDb binds "?" placeholders by position, not by name, so values must line up
                // with sFields one for one. A DBNull cell's ToString() is "", so a copied empty
                // cell also goes in as DBNull.Value.
                for (int i = 0; i < values.Length; i++)
                    cmd.Parameters.AddWithValue("@p" + i, values[i] == null || values[i].ToString() == "" ? DBNull.Value : values[i]);
                cmd.ExecuteNonQuery();
            }
        }

        // After a record is added the last page is shown with the new record selected.
        private void ShowLastRecord()
        {
            // The page number is set past any real page, so that the last page is the one loaded.
            nPage = int.MaxValue;
            LoadPage();
            if (userTable.Rows.Count > 0)
                userDataGridView.CurrentCell = userDataGridView.Rows[userTable.Rows.Count - 1].Cells[0];
        }

        private void toolStripButton_AddMovie_Click(object sender, EventArgs e)
        {
            if (sTableName == null)
                return;
            // Only one non-key column is named, with a null value, so the new record gets NULL
            // there and defaults elsewhere. First throws if the key is the table's only column.
            string sField = userTable.Columns.Cast<DataColumn>().Select(c => c.ColumnName).First(c => c != PrimaryKey);
            InsertRecord(new[] { sField }, new object[] { null });
            ShowLastRecord();
        }

        private void toolStripButton_Copy_Click(object sender, EventArgs e)
        {
            DataRow row = SelectedRow();
            if (row == null)
                return;
            // The key is left out, so the copy gets a key of its own instead of repeating the
            // selected record's.
            string[] sFields = userTable.Columns.Cast<DataColumn>().Select(c => c.ColumnName).Where(c => c != PrimaryKey).ToArray();
            InsertRecord(sFields, sFields.Select(f => row[f]).ToArray());
            ShowLastRecord();
        }

        private void toolStripButton_Delete_Click(object sender, EventArgs e)
        {
            DataRow row = SelectedRow();
            // Without a key there is no column to name in the WHERE clause.
            if (row == null || PrimaryKey == null)
                return;
            if (MessageBox.Show("Delete the selected movie?", "DELETE", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                return;
            using (OleDbConnection conn = new OleDbConnection(connectionString))
            {
                conn.Open();
                OleDbCommand cmd = new OleDbCommand("DELETE FROM [" + sTableName + "] WHERE [" + PrimaryKey + "] = ?", conn);
                cmd.Parameters.AddWithValue("@p0", row[PrimaryKey]);
                cmd.ExecuteNonQuery();
            }
            LoadPage();
        }

        // Edited rows of the page go to the database by their key; a row typed into the grid's
        // new row is added.
        private void SaveChanges()
        {
            if (userTable == null || PrimaryKey == null || !userTable.Columns.Contains(PrimaryKey))
                return;
            // Both edits are ended first, so the value in the open cell reaches the DataRow and
            // its RowState shows it.
            userDataGridView.EndEdit();
            bindingSource1.EndEdit();
            // This is the same non-key field list, in the same order, that InsertRecord and the
            // UPDATE below use for their positional parameters.
            string[] sFields = userTable.Columns.Cast<DataColumn>().Select(c => c.ColumnName).Where(c => c != PrimaryKey).ToArray();
            // Mono's grid writes a date's empty text as DateTime.MinValue when its edit ends; in a
            // row the grid added, that is taken back, as nothing was typed there.
            foreach (DataRow row in userTable.Rows.Cast<DataRow>().Where(r => r.RowState == DataRowState.Added))
                foreach (string sField in sFields.Where(f => DateTime.MinValue.Equals(row[f])))
                    row[sField] = DBNull.Value;
            // The grid adds a row as soon as its new row is entered; one nothing was typed into is
            // left out.
            DataRow[] changed = userTable.Rows.Cast<DataRow>().Where(r => r.RowState == DataRowState.Modified || (r.RowState == DataRowState.Added && sFields.Any(f => !(r[f] is DBNull)))).ToArray();
            // Such a row, once the added rows are left, is no row of the table: the page is loaded
            // again without it, at the same cell. (Mono's grid, its new row entered while the
            // page's last row is current, adds two rows and the second is the current one.)
            bool bNewRowLeft = userTable.Rows.Cast<DataRow>().Any(r => r.RowState == DataRowState.Added && !changed.Contains(r)) && SelectedRow()?.RowState != DataRowState.Added;
            // This returns without any database work or reload when there is nothing to write and
            // no empty added row to drop.
            if (changed.Length == 0 && !bNewRowLeft)
                return;
            try
            {
                foreach (DataRow row in changed)
                {
                    // A row added in the grid has no key in the database yet, so it is inserted
                    // rather than updated.
                    if (row.RowState == DataRowState.Added)
                    {
                        InsertRecord(sFields, sFields.Select(f => row[f]).ToArray());
                        continue;
                    }
                    using (OleDbConnection conn = new OleDbConnection(connectionString))
                    {
                        conn.Open();
                        // For example, fields a and b with key k give "UPDATE [t] SET [a] = ?, [b]
                        // = ? WHERE [k] = ?". The key value is the last parameter, at index
                        // sFields.Length.
                        OleDbCommand cmd = new OleDbCommand("UPDATE [" + sTableName + "] SET " + string.Join(", ", sFields.Select(f => "[" + f + "] = ?")) + " WHERE [" + PrimaryKey + "] = ?", conn);
                        for (int i = 0; i < sFields.Length; i++)
                            cmd.Parameters.AddWithValue("@p" + i, row[sFields[i]]);
                        // The key's original version is used, so a row whose key cell was edited
                        // is still found under its stored key.
                        cmd.Parameters.AddWithValue("@p" + sFields.Length, row[PrimaryKey, DataRowVersion.Original]);
                        cmd.ExecuteNonQuery();
                    }
                }
                // The rows are marked unchanged only after every command has succeeded, so a later
                // SaveChanges call does not send them again.
                foreach (DataRow row in changed)
                    row.AcceptChanges();
                // An inserted row still has DBNull as its key in the grid. The reload brings in
                // the real key, which a later update or delete needs.
                if (changed.Any(r => r[PrimaryKey] is DBNull) || bNewRowLeft)
                {
                    // The current cell is kept across the reload and restored only if its row
                    // index still exists in the reloaded page.
                    System.Drawing.Point cell = userDataGridView.CurrentCellAddress;
                    LoadPage();
                    if (cell.Y >= 0 && cell.Y < userTable.Rows.Count)
                        userDataGridView.CurrentCell = userDataGridView[cell.X, cell.Y];
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "ERROR (SaveChanges)", MessageBoxButtons.OK, MessageBoxIcon.Error);
                userTable.RejectChanges();
            }
        }

        // The edit is saved once the grid has taken it in.
        private void userDataGridView_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // Posting the call lets it run after the grid has finished the event and committed the
            // value. When the three handlers all queue a call, the later calls find no changes and
            // return early.
            BeginInvoke(new MethodInvoker(SaveChanges));
        }

        private void userDataGridView_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            BeginInvoke(new MethodInvoker(SaveChanges));
        }

        private void userDataGridView_RowLeave(object sender, DataGridViewCellEventArgs e)
        {
            BeginInvoke(new MethodInvoker(SaveChanges));
        }

        /// <summary>
        /// Turns the type number and length from sGetFieldLengthAndType into a name from the field
        /// editor's type list. Its fallback "|130" gives length "" and so TEXT. Type 130 with
        /// length "0" gives MEMO, and any number not listed gives INTEGER.
        /// </summary>
        private static string JetTypeName(int nType, string sLength)
        {
            switch (nType)
            {
                case 130: return sLength == "0" ? "MEMO" : "TEXT";
                case 7: return "DATE";
                case 6: return "CURRENCY";
                case 11: return "BIT";
                case 131: return "DECIMAL";
                case 4:
                case 5: return "DOUBLE";
                case 17: return "BYTE";
                default: return "INTEGER";
            }
        }

        private void cboDataType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Only text has a length.
            txtFieldLength.Enabled = cboDataType.Text == "TEXT";
            if (!txtFieldLength.Enabled)
                txtFieldLength.Text = "";
        }

        // The selected field in the field editor, and the criterion input that suits it.
        private void lstFields_Click(object sender, EventArgs e)
        {
            if (lstFields.SelectedIndex == -1)
                return;
            string sItem = lstFields.Items[lstFields.SelectedIndex].ToString();
            string sField = FieldName(sItem);
            // The entry comes as "length|type", so index 0 is the length and index 1 is the type
            // number.
            string[] sLengthType = sGetFieldLengthAndType(cmbTables.Text, sField).Split('|');
            int nType = Convert.ToInt32(sLengthType[1]);
            bFillingFieldEditor = true;
            txtAddField.Text = sField;
            cboDataType.Text = JetTypeName(nType, sLengthType[0]);
            // The handler is called directly, so the length box is enabled or cleared even when
            // setting Text raises no SelectedIndexChanged.
            cboDataType_SelectedIndexChanged(cboDataType, EventArgs.Empty);
            // This must follow the call above, which empties the length box for types other than
            // TEXT.
            txtFieldLength.Text = cboDataType.Text == "TEXT" ? sLengthType[0] : "";
            chkAsPrimaryKey.Checked = (string)sltPrimaryKeys[cmbTables.Text] == sField;
            chkAutoPrompt.Checked = Items("Auto Prompt " + cmbTables.Text).Contains(sField);
            bFillingFieldEditor = false;

            // An item containing "->" is a linked field (see lstFields_DoubleClick), so it gets
            // the combo of the linked table's texts. A field of type 11 gets the true/false combo.
            cboCriteria.Visible = sItem.Contains("->");
            cboTrueFalse.Visible = !cboCriteria.Visible && nType == 11;
            txtCriteria.Visible = !cboCriteria.Visible && !cboTrueFalse.Visible;
            if (cboCriteria.Visible)
            {
                // cboItems is indexed like lstFields, so it is rebuilt whenever the two counts
                // differ.
                if (cboItems.Length != lstFields.Items.Count)
                    BuildLinkItems();
                cboCriteria.Items.Clear();
                // Each "key|text" entry shows only the part after the first "|". An entry with no
                // "|" gives IndexOf -1, so Substring(0) shows the whole string.
                cboCriteria.Items.AddRange(cboItems[lstFields.SelectedIndex].Select(i => (object)i.Substring(i.IndexOf("|") + 1)).ToArray());
            }
        }

        // Runs Jet DDL on the field list's table, then reads its schema again.
        private bool AlterTable(string sSql)
        {
            try
            {
                using (OleDbConnection conn = new OleDbConnection(connectionString))
                {
                    conn.Open();
                    new OleDbCommand(sSql, conn).ExecuteNonQuery();
                    // The schema is reread on the same connection, so sltTablesFields and
                    // sltPrimaryKeys match the altered table before the field list or grid is used
                    // again.
                    ReadTableSchema(conn, cmbTables.Text);
                }
                return true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // False tells the caller the DDL failed; the error has already been shown, so the
                // caller leaves lstFields and the grid alone.
                return false;
            }
        }

        // The type as the field editor gives it: "TEXT(50)", "INTEGER PRIMARY KEY", ...
        private string FieldType()
        {
            // TEXT with length 50 and the key box checked gives "TEXT(50) NOT NULL PRIMARY KEY".
            // With no length typed, TEXT goes out without a size.
            string sType = cboDataType.Text;
            if (sType == "TEXT" && txtFieldLength.Text != "")
                sType += "(" + txtFieldLength.Text + ")";
            if (chkAsPrimaryKey.Checked)
                sType += sType == "INTEGER" ? " PRIMARY KEY" : " NOT NULL PRIMARY KEY";
            return sType;
        }

        private void btnAddField_Click(object sender, EventArgs e)
        {
            if (cmbTables.SelectedIndex == -1 || txtAddField.Text == "" || cboDataType.Text == "")
            {
                MessageBox.Show("Please type in a field name and choose its data type.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // The new field joins lstFields only after the ALTER TABLE has succeeded.
            if (!AlterTable("ALTER TABLE [" + cmbTables.Text + "] ADD COLUMN [" + txtAddField.Text + "] " + FieldType()))
                return;
            lstFields.Items.Add(txtAddField.Text);
            btnLoad.PerformClick();
        }

        private void btnModifyField_Click(object sender, EventArgs e)
        {
            if (lstFields.SelectedIndex == -1 || cboDataType.Text == "")
            {
                MessageBox.Show("Please select a field and its data type.", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // FieldName takes the item text without any link part, so a linked field is altered by
            // its own name.
            if (AlterTable("ALTER TABLE [" + cmbTables.Text + "] ALTER COLUMN [" + FieldName(lstFields.Text) + "] " + FieldType()))
                btnLoad.PerformClick();
        }

        private void btnDeleteField_Click(object sender, EventArgs e)
        {
            if (lstFields.SelectedIndex == -1)
                return;
            string sField = FieldName(lstFields.Text);
            if (MessageBox.Show("Delete the field \"" + sField + "\" and all its data?", "DELETE FIELD", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                return;
            if (!AlterTable("ALTER TABLE [" + cmbTables.Text + "] DROP COLUMN [" + sField + "]"))
                return;
            // The item is removed only when the DROP COLUMN succeeded, so the list stays in step
            // with the table.
            lstFields.Items.RemoveAt(lstFields.SelectedIndex);
            btnLoad.PerformClick();
        }

        // Links the field to another table's key and text: "Field -> Table.Key=Text".
        private void lstFields_DoubleClick(object sender, EventArgs e)
        {
            if (lstFields.SelectedIndex == -1)
                return;
            string sItem = lstFields.Text;
            string sField = FieldName(sItem);
            // The current link, the text after the 4-character " -> ", is offered as the default
            // answer. For example, "Genre -> Genres.ID=Name" offers "Genres.ID=Name", and an empty
            // answer leaves the item as it was.
            string sLink = InputBox("Link \"" + sField + "\" to (Table.Key=Text)?", sItem.Contains(" -> ") ? sItem.Substring(sItem.IndexOf(" -> ") + 4) : "");
            if (sLink == "")
                return;
            lstFields.Items[lstFields.SelectedIndex] = sField + " -> " + sLink;
            // The list is saved and cboItems rebuilt, so the link's combo entries match the item's
            // new index and target.
            SaveFieldList();
            BuildLinkItems();
        }

        private void btnClearLinkField_Click(object sender, EventArgs e)
        {
            if (lstFields.SelectedIndex == -1)
                return;
            lstFields.Items[lstFields.SelectedIndex] = FieldName(lstFields.Text);
            SaveFieldList();
            BuildLinkItems();
        }

        private void btnClearAllLinks_Click(object sender, EventArgs e)
        {
            // Every item is reset to its bare field name.
            for (int i = 0; i < lstFields.Items.Count; i++)
                lstFields.Items[i] = FieldName(lstFields.Items[i].ToString());
            SaveFieldList();
            BuildLinkItems();
        }

        // AP: the selected field is asked for by the automatic data entry prompt.
        private void chkAutoPrompt_CheckedChanged(object sender, EventArgs e)
        {
            if (bFillingFieldEditor || lstFields.SelectedIndex == -1)
                return;
            // Removing and then adding keeps at most one copy of the field, placed last. Fields
            // are therefore prompted in the order their boxes were checked.
            List<string> sFields = Items("Auto Prompt " + cmbTables.Text).ToList();
            sFields.Remove(FieldName(lstFields.Text));
            if (chkAutoPrompt.Checked)
                sFields.Add(FieldName(lstFields.Text));
            // The list is stored joined by sDelimiter, the same form Items splits when reading it.
            hshCFGItems["Auto Prompt " + cmbTables.Text] = string.Join(sDelimiter.ToString(), sFields);
        }

        private void toolStripButton_AutoPopulate_Click(object sender, EventArgs e)
        {
            // When sTableName is null, the looked-up key is just "Auto Prompt " with nothing after
            // it, and the test below stops the method.
            string[] sFields = Items("Auto Prompt " + sTableName);
            if (sTableName == null || sFields.Length == 0)
            {
                MessageBox.Show("Please first set the fields to prompt for (AP).", "WARNING", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            object[] values = new object[sFields.Length];
            for (int i = 0; i < sFields.Length; i++)
            {
                values[i] = InputBox(sFields[i] + "?", "");
                // Cancelling any prompt ends the method with nothing inserted, even if earlier
                // answers were given.
                if (CD_Library.frmInputBox.bCancel)
                    return;
            }
            // Empty answers become NULL in InsertRecord, and fields that were not prompted for
            // keep their defaults.
            InsertRecord(sFields, values);
            ShowLastRecord();
        }
    }
}
