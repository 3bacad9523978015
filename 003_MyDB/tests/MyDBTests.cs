/*
 * End-to-end xUnit tests drive the movie library's main form against a SQLite file built with the
 * sqlite3 command-line tool. Each test starts in its own program folder and builds the Genres and
 * Movies tables with MakeDatabase. It then writes the settings file through CFGFile_IO, opens
 * frmMain with Start, and works the form's controls by name through the FormDriver helpers,
 * calling Application.DoEvents so pending messages are handled. Replies to the dialogs the program
 * raises are queued with Answer before the step that raises them, and the recorded messages are
 * checked afterwards in Seen. Each result is checked twice: in the grid, through Titles and Shown,
 * and in the file, through Query. Settings meant to outlive the form are read back with Saved once
 * the exit item has closed it.
 */
using System;
using System.Collections;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using CD_Library;
using Microsoft.Win32;
using MyDB;
using Xunit;
using static FormDriver;

public class MyDBTests
{
    // Each test runs in its own copy of the program folder, with a home (and so a registry) of
    // its own.
    static bool InProgramFolder([CallerMemberName] string test = null) => ProgramFolder.Run(new string[0], test, iomap: "");

    /// <summary>
    /// The settings file and the database both live in the test's own program folder, so tests
    /// cannot see each other's files.
    /// </summary>
    static string Settings => Path.Combine(Application.StartupPath, "MyDB.cfg");
    static string Database => Path.Combine(Application.StartupPath, "movies.mdb");

    // Runs SQL on the database file with the sqlite3 tool, as the README makes a database.
    static void Sql(string sql)
    {
        // The SQL goes in through standard input rather than as an argument, so a script of
        // several statements with quotes inside needs no escaping.
        var start = new ProcessStartInfo("sqlite3", "\"" + Database + "\"") { UseShellExecute = false, RedirectStandardInput = true };
        using (Process p = Process.Start(start))
        {
            p.StandardInput.Write(sql);
            // Closing standard input ends sqlite3's script, so WaitForExit can return; without it
            // the tool would wait for more input.
            p.StandardInput.Close();
            p.WaitForExit();
        }
    }

    // Genres (3 rows) and Movies (A to E), Movies.Genre holding a Genres.ID.
    static void MakeDatabase()
    {
        // The IDs come from INTEGER PRIMARY KEY, so Genres gets 1 Drama, 2 Comedy, 3 Action and
        // Movies gets 1 to 5 for A to E; the tests below depend on these numbers.
        Sql("CREATE TABLE Genres (ID INTEGER PRIMARY KEY, Name TEXT(30));" +
            "CREATE TABLE Movies (ID INTEGER PRIMARY KEY, Title TEXT(50), Genre INTEGER, Released DATE, Seen BIT, Price CURRENCY, Notes MEMO, Cover TEXT(100));" +
            "INSERT INTO Genres (Name) VALUES ('Drama'), ('Comedy'), ('Action');" +
            "INSERT INTO Movies (Title, Genre, Released, Seen, Price, Notes, Cover) VALUES " +
            "('A', 1, '2001-01-01 00:00:00', 1, 1.5, 'one', 'a.png'), ('B', 2, '2002-02-02 00:00:00', 0, 2, NULL, 'b.png'), " +
            "('C', 3, '2003-03-03 00:00:00', 1, 3, 'three', NULL), ('D', 1, '2004-04-04 00:00:00', 0, 4, NULL, NULL), ('E', 2, '2005-05-05 00:00:00', 1, 5, NULL, NULL);");
    }

    /// <summary>
    /// Settings come as alternating key and value, for example Start("Table", "Movies", "Records
    /// Per Page", "2"); an odd count would make settings[i + 1] run past the end.
    /// </summary>
    static frmMain Start(params string[] settings)
    {
        // The database path is always written, so every start opens this test's file; a pair with
        // the key "Database" would replace it.
        var items = new Hashtable { ["Database"] = Database };
        for (int i = 0; i < settings.Length; i += 2) items[settings[i]] = settings[i + 1];
        frmCDLIBMain.CFGFile_IO(Settings, items, "write");
        var form = new frmMain();
        form.Show();
        // Letting queued messages run lets the form finish loading its table before the test reads
        // the grid.
        Application.DoEvents();
        return form;
    }

    /// <summary>
    /// Reads the settings file as the form last left it; tests call this after the exit item, once
    /// the form has written its values.
    /// </summary>
    static Hashtable Saved()
    {
        var items = new Hashtable();
        frmCDLIBMain.CFGFile_IO(Settings, items, "read");
        return items;
    }

    /// <summary>
    /// Every lookup fetches the grid anew by its control name, so it also works on a form opened
    /// again after a restart.
    /// </summary>
    static DataGridView Grid(frmMain form) => Get<DataGridView>(form, "userDataGridView");

    // The titles the grid shows, without its new-row line.
    static string[] Titles(frmMain form)
    {
        // Pending grid updates are handled first, so the titles reflect the last click rather than
        // the state before it.
        Application.DoEvents();
        // A row whose Title is NULL holds DBNull, whose ToString is an empty string, so such rows
        // show up here as "".
        return Grid(form).Rows.Cast<DataGridViewRow>().Where(r => !r.IsNewRow).Select(r => r.Cells["Title"].Value.ToString()).ToArray();
    }

    /// <summary>
    /// The label reads like "Number of movies = 5 [page 1 of 3]"; the paging tests compare against
    /// that exact wording.
    /// </summary>
    static string Shown(frmMain form) => Get<Label>(form, "lblRecordsDisplayed").Text;

    static void Click(frmMain form, string item) => Get<ToolStripItem>(form, item).PerformClick();

    // The field editor's tab, where the table and field controls are.
    static void Advanced(frmMain form)
    {
        // Index 1 is the second tab; the field list, the table combo and the load button are only
        // worked with after it is selected.
        Get<TabControl>(form, "tabControl1").SelectedIndex = 1;
        Application.DoEvents();
    }

    [Fact]
    public void FirstStartAsksForTheDatabaseAndTheNextStartComesBackToTheTableAndOptions()
    {
        // When Run returns true, the test has already been run in its own folder, so this call
        // does nothing more.
        if (InProgramFolder()) return;
        MakeDatabase();
        // The only queued answer is the database path, for the prompt a first start raises when no
        // settings file exists yet.
        Answer("=" + Database);
        var form = new frmMain();
        form.Show();
        Application.DoEvents();
        Assert.Equal("Movie Library - movies.mdb [TRIAL VERSION]", form.Text);
        Assert.Equal(new[] { "Genres", "Movies" }, Get<ComboBox>(form, "cmbTables").Items.Cast<string>());
        // With no table saved, the first table is loaded, which is Genres with its 3 rows.
        Assert.Equal(3, Grid(form).Rows.Cast<DataGridViewRow>().Count(r => !r.IsNewRow));

        Advanced(form);
        Get<ComboBox>(form, "cmbTables").SelectedItem = "Movies";
        Get<Button>(form, "btnLoad").PerformClick();
        Get<ComboBox>(form, "cmbNoOfRecords").SelectedItem = "2";
        Click(form, "GoToLastRecordAutomatically");
        Click(form, "exitToolStripMenuItem");
        Assert.True(form.IsDisposed);
        Hashtable saved = Saved();
        // The four settings the exit wrote: the database, the table loaded on the field tab, the
        // page size and the go-to-last flag.
        Assert.Equal(new object[] { Database, "Movies", "2", "True" }, new[] { saved["Database"], saved["Table"], saved["Records Per Page"], saved["Go To Last Record Automatically"] });

        Answer("OK");
        form = new frmMain();
        form.Show();
        Application.DoEvents();
        // The second start shows the trial message, with 30 days left on a fresh registry.
        Assert.Equal("30 days remained.", Seen.Last().Split('|')[1]);
        // With 2 records a page, 5 movies make 3 pages, and going to the last record lands on page
        // 3, which holds only E.
        Assert.Equal(new[] { "E" }, Titles(form));
        Assert.Equal("Number of movies = 5 [page 3 of 3]", Shown(form));
        Click(form, "toolStripButton_Exit");
        Assert.True(form.IsDisposed);
    }

    [Fact]
    public void AnExpiredTrialAsksForTheCodeAndEndsWithoutIt()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        // The registry hive belongs to this test's own home, so writing to it leaves the other
        // tests untouched.
        using (RegistryKey key = Registry.CurrentUser.CreateSubKey("SOFTWARE\\MyDB"))
        {
            // The value stored here is a date 40 days back, more than the 30 days a fresh start
            // reports as left.
            key.SetValue("FR", DateTime.Now.AddDays(-40).ToString());
            key.SetValue("DR", "?");
        }
        // A single answer, a code that is not accepted, is queued for the code prompt.
        Answer("=ANY-CODE");
        frmMain form = Start();
        // Seen holds exactly one message, the expiry prompt, so nothing else is shown before the
        // program stops.
        Assert.StartsWith("Trial period has expired.", Seen.Single());
        Assert.True(form.IsDisposed || !form.Visible);
        // The user table was never filled, so no data was loaded after the refused code.
        Assert.Null(Get<DataTable>(form, "userTable"));
    }

    [Fact]
    public void ATablesFieldsComeInTheSavedOrderWithLinksAndLoadThatWayWithTheFilter()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        // The saved list is separated by tabs; a linked field carries its link as "Genre ->
        // Genres.ID=Name", which ties Genre to Genres.ID and shows Name.
        string saved = string.Join("\t", "Title", "ID", "Genre -> Genres.ID=Name", "Released", "Seen", "Price", "Notes", "Cover");
        frmMain form = Start("Table", "Movies", "Fields Movies", saved);
        ListBox fields = Get<ListBox>(form, "lstFields");
        Assert.Equal(saved.Split('\t'), fields.Items.Cast<string>());
        // The grid's columns follow the saved order, with Title ahead of ID.
        Assert.Equal(new[] { "Title", "ID", "Genre" }, Grid(form).Columns.Cast<DataGridViewColumn>().Take(3).Select(c => c.Name));
        // The linked column still holds the stored integer, not the genre name.
        Assert.IsType<int>(Grid(form).Rows[0].Cells["Genre"].Value);

        // The filter is set on the first tab before the load on the second one; the load applies
        // it, and only rows with Seen = 1, namely A, C and E, remain.
        Get<TextBox>(form, "txtFilter").Text = "[Seen] = true";
        Advanced(form);
        Get<Button>(form, "btnLoad").PerformClick();
        Assert.Equal(new[] { "A", "C", "E" }, Titles(form));

        Get<Button>(form, "btnLoadOriginalFields").PerformClick();
        // Restoring the original fields brings back the table's own column order, with ID first.
        Assert.Equal(new[] { "ID", "Title", "Genre", "Released", "Seen", "Price", "Notes", "Cover" }, fields.Items.Cast<string>());
        Assert.Equal("ID", Grid(form).Columns[0].Name);
    }

    [Fact]
    public void PagesOfTheChosenSizeWithTheirCountsAndRefresh()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        // 5 movies at 2 a page give 3 pages: A B, C D, and E.
        frmMain form = Start("Table", "Movies", "Records Per Page", "2");
        Assert.Equal(new[] { "A", "B" }, Titles(form));
        Assert.Equal("Number of movies = 5 [page 1 of 3]", Shown(form));
        Click(form, "toolStripButton_NextPage");
        Assert.Equal(new[] { "C", "D" }, Titles(form));
        Click(form, "toolStripButton_LastPage");
        Assert.Equal(new[] { "E" }, Titles(form));
        // Going to the next page from the last one stays on page 3 instead of running past the
        // end.
        Click(form, "toolStripButton_NextPage");
        Assert.Equal("Number of movies = 5 [page 3 of 3]", Shown(form));
        Click(form, "toolStripButton_PreviousPage");
        Assert.Equal(new[] { "C", "D" }, Titles(form));
        Click(form, "toolStripButton_FirstPage");
        Assert.Equal(new[] { "A", "B" }, Titles(form));

        // The row goes in behind the form's back; only the refresh below makes it visible.
        Sql("INSERT INTO Movies (Title) VALUES ('F');");
        Click(form, "toolStripButton_LastPage");
        Click(form, "toolStripButton_Refresh");
        // After the refresh the movie count is 6, so the last page, page 3, holds E and F.
        Assert.Equal(new[] { "E", "F" }, Titles(form));
        Assert.Equal("Number of movies = 6 [page 3 of 3]", Shown(form));
        Get<ComboBox>(form, "cmbNoOfRecords").SelectedItem = "5";
        // Changing the page size recomputes the pages at once: 6 movies at 5 a page make 2 pages,
        // and the view starts again at page 1.
        Assert.Equal("Number of movies = 6 [page 1 of 2]", Shown(form));
        Assert.Equal("Number of movies per page = 5", Get<Label>(form, "lblNumMoviesPerPage").Text);
    }

    [Fact]
    public void CompactingKeepsTheData()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        // 100000 random bytes as hex make 200000 characters; dropping the table leaves the file
        // with free space that compacting can give back.
        Sql("CREATE TABLE Scratch (Text MEMO); INSERT INTO Scratch VALUES (hex(randomblob(100000))); DROP TABLE Scratch;");
        long before = new FileInfo(Database).Length;
        frmMain form = Start("Table", "Movies");
        Click(form, "compactDatabaseToolStripMenuItem");
        Assert.True(new FileInfo(Database).Length < before);
        // Exactly one .mdb file remains, so compacting leaves no second database file beside the
        // original.
        Assert.Single(Directory.GetFiles(Application.StartupPath, "*.mdb"));
        Click(form, "toolStripButton_Refresh");
        // Refreshing after the compact shows all five rows, which proves the data survived it.
        Assert.Equal(new[] { "A", "B", "C", "D", "E" }, Titles(form));
    }

    [Fact]
    public void ImportAddsTheLinesOfATextFileAndAWrongLineShowsItsError()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        string file = Path.Combine(Application.StartupPath, "movies.csv");
        // The first line names the columns, and the last line "H" has just one value, so reading
        // its other columns fails.
        File.WriteAllLines(file, new[] { "Title,Genre,Released,Seen,Price,Notes,Cover", "F,1,2006-06-06 00:00:00,1,6,six,f.png", "G,2,2007-07-07 00:00:00,0,7,,", "H" });
        // The saved list puts ID first, followed by seven fields, matching the seven values on
        // each line.
        frmMain form = Start("Table", "Movies", "Fields Movies", string.Join("\t", "ID", "Title", "Genre -> Genres.ID=Name", "Released", "Seen", "Price", "Notes", "Cover"));
        // Three answers are queued: the file's path, Yes, and OK for the message that follows.
        Answer("=" + file, "Yes", "OK");
        Click(form, "importDataFromExcelToolStripMenuItem");
        // The error message carries the text of the exception the short line raised.
        Assert.StartsWith("ERROR|Index was outside the bounds of the array.", Seen.Last());

        // Line J leaves Genre and Cover empty, which shows how empty values are stored.
        File.WriteAllLines(file, new[] { "I,3,2008-08-08 00:00:00,1,8,eight,i.png", "J,,2009-09-09 00:00:00,0,9,nine," });
        Answer("=" + file, "No", "OK");
        Click(form, "importDataFromExcelToolStripMenuItem");
        Assert.Equal("OK|2 records imported.", Seen.Last());
        // The linked field is imported into its own column; an empty number is no value, an empty
        // text an empty one.
        Assert.Equal("3", Query("SELECT Genre FROM Movies WHERE Title = 'I'"));
        Assert.Equal("NULL|''", Query("SELECT quote(Genre) || '|' || quote(Cover) FROM Movies WHERE Title = 'J'"));
        Assert.Equal(new[] { "A", "B", "C", "D", "E", "F", "G", "I", "J" }, Titles(form));
    }

    // The database's answer to a query, one line a row, through the sqlite3 tool.
    static string Query(string sql)
    {
        // The query is passed as an argument, and sqlite3 prints each row with its columns
        // separated by '|', which is the format the asserts compare against.
        var start = new ProcessStartInfo("sqlite3", "\"" + Database + "\" \"" + sql + "\"") { UseShellExecute = false, RedirectStandardOutput = true };
        using (Process p = Process.Start(start))
        {
            // Trimming removes the final newline, so a one-value result compares as plain text,
            // and no row at all gives "".
            string output = p.StandardOutput.ReadToEnd().Trim();
            p.WaitForExit();
            return output;
        }
    }

    static void SelectRow(frmMain form, string title)
    {
        DataGridView grid = Grid(form);
        // Titles leaves out the new row, which comes last in the grid, so an index into Titles is
        // also the index of the grid row.
        grid.CurrentCell = grid.Rows[Array.IndexOf(Titles(form), title)].Cells["Title"];
    }

    [Fact]
    public void RecordsAddedCopiedAndDeletedReachTheDatabaseAndTheGrid()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        frmMain form = Start("Table", "Movies", "Records Per Page", "10");
        // The grid's new row entered and left adds no row, and the grid goes on showing the
        // table's rows, no more and no fewer, after each change and a refresh.
        DataGridView grid = Grid(form);
        // Entering the new row and leaving it again must not create a record.
        grid.CurrentCell = grid.Rows[grid.NewRowIndex].Cells["Title"];
        grid.CurrentCell = grid.Rows[1].Cells["Title"];
        Assert.Equal(new[] { "A", "B", "C", "D", "E" }, Titles(form));
        Click(form, "toolStripButton_Refresh");
        Assert.Equal(new[] { "A", "B", "C", "D", "E" }, Titles(form));
        Click(form, "toolStripButton_AddMovie");
        // The added record gets the next ID, 6, with a NULL title, which sqlite3 prints as nothing
        // after the '|'.
        Assert.Equal("6|", Query("SELECT ID, Title FROM Movies ORDER BY ID DESC LIMIT 1"));
        // The added record becomes the current row, the sixth in the grid.
        Assert.Equal(6, Grid(form).CurrentRow.Index + 1);

        SelectRow(form, "B");
        Click(form, "toolStripButton_Copy");
        // The copy gets ID 7 and all of B's other values; B's NULL Notes appear as the empty field
        // between the two '|'.
        Assert.Equal("7|B|2|2002-02-02 00:00:00|0|2||b.png", Query("SELECT * FROM Movies WHERE ID = 7"));
        // The copy is shown at the end of the grid, carrying B's title.
        Assert.Equal("B", Titles(form).Last());

        SelectRow(form, "C");
        // Answering No to the delete question must keep the row.
        Answer("No");
        Click(form, "toolStripButton_Delete");
        // There are 7 rows: the original 5, plus the added one, plus the copy, since C was not
        // deleted.
        Assert.Equal("7", Query("SELECT COUNT(*) FROM Movies"));
        SelectRow(form, "C");
        Answer("Yes");
        Click(form, "toolStripButton_Delete");
        Assert.Equal("", Query("SELECT ID FROM Movies WHERE Title = 'C'"));
        // ifnull is needed because group_concat skips NULLs, and the added row's NULL title
        // appears in Titles as "".
        Assert.Equal(Query("SELECT group_concat(ifnull(Title, ''), ',') FROM Movies"), string.Join(",", Titles(form)));
    }

    [Fact]
    public void AnEditedCellIsSavedWhenItIsLeft()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        frmMain form = Start("Table", "Movies");
        DataGridView grid = Grid(form);
        grid.Focus();
        grid.CurrentCell = grid.Rows[1].Cells["Title"];
        grid.BeginEdit(true);
        // The text goes into the editing control without being committed; moving the current cell
        // on the next line is what should save it.
        grid.EditingControl.Text = "Bravo";
        grid.CurrentCell = grid.Rows[2].Cells["Title"];
        Application.DoEvents();
        Assert.Equal("Bravo", Query("SELECT Title FROM Movies WHERE ID = 2"));

        // The new row adds a record only when something is typed into it, also when an edit of
        // its date ends with nothing typed.
        grid.CurrentCell = grid.Rows[grid.NewRowIndex].Cells["Released"];
        Application.DoEvents();
        grid.BeginEdit(true);
        grid.CurrentCell = grid.Rows[0].Cells["Title"];
        Application.DoEvents();
        // The date edit on the new row, left with nothing typed, added no record, so 5 rows
        // remain.
        Assert.Equal("5", Query("SELECT COUNT(*) FROM Movies"));
        void AddThroughNewRow(string title)
        {
            grid.CurrentCell = grid.Rows[grid.NewRowIndex].Cells["Title"];
            // As between a click and the first key, the program takes in the row the grid added.
            Application.DoEvents();
            grid.BeginEdit(true);
            grid.EditingControl.Text = title;
            grid.CurrentCell = grid.Rows[0].Cells["Title"];
            Application.DoEvents();
        }
        AddThroughNewRow("Foxtrot");
        // Rows typed in are added one after another, also with the new row entered from the page's
        // last row.
        grid.CurrentCell = grid.Rows[grid.NewRowIndex - 1].Cells["Title"];
        AddThroughNewRow("Golf");
        // The two typed rows get the next IDs in order: 6 for Foxtrot and 7 for Golf.
        Assert.Equal("6|Foxtrot,7|Golf", Query("SELECT group_concat(ID || '|' || Title, ',') FROM Movies WHERE ID > 5"));
        // The grid and the table list the same titles in the same order.
        Assert.Equal(Query("SELECT group_concat(Title, ',') FROM Movies"), string.Join(",", Titles(form)));
    }

    [Fact]
    public void TheRecordViewShowsTheRecordWritesItBackOnOKAndKeepsItsLayout()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        frmMain form = Start("Table", "Movies", "Fields Movies", string.Join("\t", "ID", "Title", "Genre -> Genres.ID=Name", "Released", "Seen", "Price", "Notes", "Cover"));
        string shown = null;
        WhenShown<frmRecView>(dialog =>
        {
            Control Field(string name) => All<Control>(dialog).Single(c => c.Name == name);
            // The values are taken as the dialog opens: the Title text and its width, the Genre
            // text, the date, the Seen box, whether Notes is multi-line, and the Price text.
            shown = string.Join("|", Field("Title").Text, Field("Title").Width, Field("Genre").Text, All<DateTimePicker>(dialog).Single().Value.ToString("yyyy-MM-dd"), ((CheckBox)Field("Seen")).Checked, ((TextBox)Field("Notes")).Multiline, Field("Price").Text);
            Field("Title").Text = "Alpha";
            // The bracketed amount is read as a negative currency value and stored as -12.5.
            Field("Price").Text = "($12.50)";
            ((ComboBox)Field("Genre")).SelectedItem = "Action";
            ((CheckBox)Field("Seen")).Checked = false;
            // The first NumericUpDown of frmRecView is the field height, so the layout value saved
            // is 30.
            All<NumericUpDown>(dialog).First().Value = 30;
            dialog.AcceptButton.PerformClick();
        });
        // A header click on row 0 opens the record view for A, ID 1; Action is genre 3 and
        // unticking Seen stores 0.
        Call(Grid(form), "OnRowHeaderMouseClick", new DataGridViewCellMouseEventArgs(-1, 0, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)));
        Assert.Equal("Alpha|3|0|-12.5", Query("SELECT Title, Genre, Seen, Price FROM Movies WHERE ID = 1"));
        // The new-row line opens no record view.
        Call(Grid(form), "OnRowHeaderMouseClick", new DataGridViewCellMouseEventArgs(-1, Grid(form).NewRowIndex, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)));
        // A title of 50 characters is as wide as the 420-pixel view allows: 420 - 80 - 60.
        Assert.Equal("A|280|Drama|2001-01-01|True|True|1.5", shown);
        // The record view's layout is kept in its own file per table, named after the table with
        // "_recview.mdf".
        var layout = new Hashtable();
        frmCDLIBMain.CFGFile_IO("Movies_recview.mdf", layout, "read");
        Assert.Equal("30", layout["Field Height"]);

        WhenShown<frmRecView>(dialog =>
        {
            All<NumericUpDown>(dialog).First().Value = 24;
            dialog.CancelButton.PerformClick();
        });
        // frmRecView saves its layout values in FormClosing no matter which button closed it, so
        // Cancel still stores 24 while record B stays unchanged.
        Call(Grid(form), "OnRowHeaderMouseClick", new DataGridViewCellMouseEventArgs(-1, 1, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)));
        layout.Clear();
        frmCDLIBMain.CFGFile_IO("Movies_recview.mdf", layout, "read");
        Assert.Equal("24", layout["Field Height"]);
        Assert.Equal("B", Query("SELECT Title FROM Movies WHERE ID = 2"));

        // A double-click on a cell, which begins its edit, opens the record: that field's new
        // value is saved too.
        DataGridView grid = Grid(form);
        // Row 2 is C, ID 3; clicking 5 pixels inside its Title cell makes that cell current before
        // the edit starts.
        System.Drawing.Rectangle cell = grid.GetCellDisplayRectangle(grid.Columns["Title"].Index, 2, false);
        var click = new MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y + 5, 0);
        Call(grid, "OnMouseDown", click);
        Call(grid, "OnMouseUp", click);
        Application.DoEvents();
        grid.BeginEdit(false);
        WhenShown<frmRecView>(dialog =>
        {
            All<Control>(dialog).Single(c => c.Name == "Title").Text = "Charlie";
            dialog.AcceptButton.PerformClick();
        });
        // The edit is still open when the double-click comes, and the value typed in the dialog,
        // Charlie, is the one that reaches the database.
        Call(grid, "OnDoubleClick", EventArgs.Empty);
        Assert.Equal("Charlie", Query("SELECT Title FROM Movies WHERE ID = 3"));

        // Nor does a double-click on the new row, which adds no record either.
        cell = grid.GetCellDisplayRectangle(grid.Columns["Released"].Index, grid.NewRowIndex, false);
        click = new MouseEventArgs(MouseButtons.Left, 1, cell.X + 5, cell.Y + 5, 0);
        Call(grid, "OnMouseDown", click);
        Call(grid, "OnMouseUp", click);
        Application.DoEvents();
        grid.BeginEdit(false);
        Call(grid, "OnDoubleClick", EventArgs.Empty);
        Application.DoEvents();
        // The count stays at 5: the row header clicks and double-clicks above changed existing
        // rows but added none.
        Assert.Equal("5", Query("SELECT count(*) FROM Movies"));
    }

    [Fact]
    public void TheFieldEditorAddsModifiesAndDeletesFieldsAndTheOrderCanBeMovedAndRestored()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        // Notes has no key column, which the last part of this test relies on.
        Sql("CREATE TABLE Notes (Text TEXT(20)); INSERT INTO Notes VALUES ('x');");
        frmMain form = Start("Table", "Movies");
        Advanced(form);
        ListBox fields = Get<ListBox>(form, "lstFields");
        Get<TextBox>(form, "txtAddField").Text = "Rating";
        Get<ComboBox>(form, "cboDataType").Text = "TEXT";
        Get<TextBox>(form, "txtFieldLength").Text = "10";
        Get<Button>(form, "btnAddField").PerformClick();
        Assert.Equal("Rating", fields.Items.Cast<string>().Last());
        Assert.Equal("Rating", Grid(form).Columns.Cast<DataGridViewColumn>().Last().Name);
        Assert.Equal("TEXT(10)", Query("SELECT type FROM pragma_table_info('Movies') WHERE name = 'Rating'"));

        fields.SelectedItem = "Rating";
        Call(form, "lstFields_Click", fields, EventArgs.Empty);
        // Clicking the field reads its length back into the length box.
        Assert.Equal("10", Get<TextBox>(form, "txtFieldLength").Text);
        Get<ComboBox>(form, "cboDataType").Text = "INTEGER";
        Get<Button>(form, "btnModifyField").PerformClick();
        Assert.Equal("INTEGER", Query("SELECT type FROM pragma_table_info('Movies') WHERE name = 'Rating'"));
        // Changing the type keeps the table's data.
        Assert.Equal("A", Query("SELECT Title FROM Movies WHERE ID = 1"));

        fields.SelectedItem = "Rating";
        Answer("Yes");
        // The deletion asks for confirmation first, and the queued Yes answers it.
        Get<Button>(form, "btnDeleteField").PerformClick();
        Assert.Equal("", Query("SELECT name FROM pragma_table_info('Movies') WHERE name = 'Rating'"));
        Assert.DoesNotContain("Rating", fields.Items.Cast<string>());

        fields.SelectedItem = "Title";
        // Title moves up one place, from index 1 to index 0.
        Get<Button>(form, "btnUp").PerformClick();
        Assert.Equal("Title", fields.Items[0]);
        Get<Button>(form, "btnLoadOriginalFields").PerformClick();
        Assert.Equal("ID", fields.Items[0]);

        // A key field added to a table without one.
        Get<ComboBox>(form, "cmbTables").SelectedItem = "Notes";
        Get<TextBox>(form, "txtAddField").Text = "ID";
        Get<ComboBox>(form, "cboDataType").Text = "INTEGER";
        Get<CheckBox>(form, "chkAsPrimaryKey").Checked = true;
        Get<Button>(form, "btnAddField").PerformClick();
        // The existing row x gets ID 1 in the new key column.
        Assert.Equal("1|x", Query("SELECT ID, Text FROM Notes"));
        // The form records the new key field of Notes under the table's name.
        Assert.Equal("ID", Get<SortedList>(form, "sltPrimaryKeys")["Notes"]);
    }

    [Fact]
    public void LinksAreMadeClearedAndKeptAcrossARestart()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        frmMain form = Start("Table", "Movies");
        Advanced(form);
        ListBox fields = Get<ListBox>(form, "lstFields");
        fields.SelectedItem = "Genre";
        // The queued answer is the link text typed into the prompt the double-click raises.
        Answer("=Genres.ID=Name");
        Call(form, "lstFields_DoubleClick", fields, EventArgs.Empty);
        Assert.Equal("Genre -> Genres.ID=Name", fields.Items[2]);
        Call(form, "lstFields_Click", fields, EventArgs.Empty);
        ComboBox criteria = Get<ComboBox>(form, "cboCriteria");
        Assert.True(criteria.Visible);
        // For a linked field, the criteria box lists the names from Genres in sorted order.
        Assert.Equal(new[] { "Action", "Comedy", "Drama" }, criteria.Items.Cast<string>());

        Click(form, "exitToolStripMenuItem");
        Answer("OK");
        // The second start gets the field list the exit saved, which carries the link.
        form = Start("Table", "Movies", "Fields Movies", (string)Saved()["Fields Movies"]);
        Advanced(form);
        fields = Get<ListBox>(form, "lstFields");
        Assert.Equal("Genre -> Genres.ID=Name", fields.Items[2]);
        fields.SelectedIndex = 2;
        Get<Button>(form, "btnClearLinkField").PerformClick();
        Assert.Equal("Genre", fields.Items[2]);
        // A second link is written straight into the list, so clearing all links has more than one
        // link to remove.
        fields.Items[1] = "Title -> Genres.ID=Name";
        Get<Button>(form, "btnClearAllLinks").PerformClick();
        Assert.DoesNotContain(fields.Items.Cast<string>(), i => i.Contains("->"));
    }

    [Fact]
    public void TheAutomaticEntryPromptAsksForTheMarkedFieldsAndAddsTheRecord()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        frmMain form = Start("Table", "Movies");
        Advanced(form);
        ListBox fields = Get<ListBox>(form, "lstFields");
        foreach (string field in new[] { "Title", "Notes" })
        {
            fields.SelectedItem = field;
            Call(form, "lstFields_Click", fields, EventArgs.Empty);
            // The checkbox is ticked after each click, so the mark goes to the field that was
            // selected.
            Get<CheckBox>(form, "chkAutoPrompt").Checked = true;
        }
        fields.SelectedItem = "Title";
        Call(form, "lstFields_Click", fields, EventArgs.Empty);
        Assert.True(Get<CheckBox>(form, "chkAutoPrompt").Checked);

        Answer("=Zulu", "=last one");
        Click(form, "toolStripButton_AutoPopulate");
        // The prompts come in field order, one per marked field, each captioned with the field
        // name and '?'.
        Assert.Equal(new[] { "Title?|", "Notes?|" }, Seen.Select(s => s.Substring(0, s.IndexOf('|') + 1)));
        // The record added from the answers gets the next ID, 6.
        Assert.Equal("Zulu|last one", Query("SELECT Title, Notes FROM Movies WHERE ID = 6"));
        Assert.Equal("Zulu", Titles(form).Last());
    }

    [Fact]
    public void FiltersPickTheirInputAreBuiltRunAndKeptByName()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        frmMain form = Start("Table", "Movies", "Fields Movies", string.Join("\t", "ID", "Title", "Genre -> Genres.ID=Name", "Released", "Seen", "Price", "Notes", "Cover"));
        Advanced(form);
        ListBox fields = Get<ListBox>(form, "lstFields");
        TextBox filter = Get<TextBox>(form, "txtFilter"), criteria = Get<TextBox>(form, "txtCriteria");
        ComboBox op = Get<ComboBox>(form, "cboCondOp"), andOr = Get<ComboBox>(form, "cboAND_OR");
        void Choose(string field) { fields.SelectedItem = field; Call(form, "lstFields_Click", fields, EventArgs.Empty); }
        void AddCriteria() => Get<Button>(form, "btnAddCriteria").PerformClick();

        Choose("Seen");
        Assert.True(Get<ComboBox>(form, "cboTrueFalse").Visible && !criteria.Visible);
        // With no field selected, the first add raises the first of four warnings; each of them is
        // closed by one of the queued OKs.
        fields.SelectedIndex = -1;
        Answer("OK", "OK", "OK", "OK");
        AddCriteria();
        Choose("Title");
        Assert.True(criteria.Visible);
        AddCriteria();
        op.SelectedIndex = 1;
        AddCriteria();
        criteria.Text = "B";
        // B is the first criterion and goes into the filter without AND or OR; D, the next one,
        // needs a choice between them, which is the fourth warning.
        AddCriteria();
        criteria.Text = "D";
        AddCriteria();
        Assert.Equal(new[] { "Please select a field to filter on.", "Please select an operator.", "Please type in a criteria.", "Please select AND or OR." }, Seen.Select(t => t.Split('|')[1]));
        andOr.SelectedItem = "OR";
        AddCriteria();
        // The built filter has two spaces between the field and the operator, and joins the two
        // parts with OR.
        Assert.Equal("[Title]  = 'B' OR [Title]  = 'D'", filter.Text);
        Get<Button>(form, "btnFindMovie").PerformClick();
        Assert.Equal(new[] { "B", "D" }, Titles(form));

        // The linked field is chosen by its full list entry, link text included.
        Choose("Genre -> Genres.ID=Name");
        ComboBox linked = Get<ComboBox>(form, "cboCriteria");
        Answer("OK");
        AddCriteria();
        Assert.Equal("WARNING|Please select a criteria.", Seen.Last());
        linked.SelectedItem = "Comedy";
        andOr.SelectedItem = "AND";
        AddCriteria();
        // Comedy is filtered by its stored ID, 2, not by its name.
        Assert.EndsWith(" AND [Genre]  = 2", filter.Text);

        ComboBox names = Get<ComboBox>(form, "cboFilterName");
        names.Text = "B or D";
        // Pressing Enter in the name box saves the current filter under that name.
        Call(form, "cboFilterName_KeyPress", names, new KeyPressEventArgs('\r'));
        Get<Button>(form, "btnClearCriteria").PerformClick();
        Assert.Equal("", filter.Text);
        names.SelectedItem = "B or D";
        // Choosing the saved name puts its filter text back.
        Assert.EndsWith(" AND [Genre]  = 2", filter.Text);
        Get<Button>(form, "btnDeleteFilter").PerformClick();
        Assert.Empty(names.Items);

        filter.Text = "[Title] = 'E'";
        Get<Button>(form, "btnFindMovie").PerformClick();
        Click(form, "runLastFilterAutomaticallyToolStripMenuItem");
        Click(form, "exitToolStripMenuItem");
        // The deleted filter is no longer in the saved settings.
        Assert.Null(Saved()["Filter B or D"]);
        Answer("OK");
        // The last filter run was [Title] = 'E'; with run-last-filter on, the restart shows only
        // E.
        form = Start("Table", "Movies", "Run Last Filter Automatically", "True", "Last Filter", (string)Saved()["Last Filter"]);
        Assert.Equal(new[] { "E" }, Titles(form));
    }

    [Fact]
    public void TheRecordsImageAndTrailerAreShownAndOpenedAndACaptureBecomesItsImage()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        string covers = Directory.CreateDirectory(Path.Combine(Application.StartupPath, "covers")).FullName;
        string trailers = Directory.CreateDirectory(Path.Combine(Application.StartupPath, "trailers")).FullName;
        // A 20 by 30 bitmap, so the 30 checked below shows the picture was loaded from this file.
        using (var image = new System.Drawing.Bitmap(20, 30)) image.Save(Path.Combine(covers, "a.png"));
        File.WriteAllText(Path.Combine(trailers, "a.avi"), "");
        frmMain form = Start("Table", "Movies");
        Advanced(form);
        Get<ListBox>(form, "lstFields").SelectedItem = "Cover";
        Get<Button>(form, "btnSetImgField").PerformClick();
        TextBox folder = Get<TextBox>(form, "txtImageFolder");
        folder.Text = covers;
        // Enter in the folder box stores the image folder for Movies.Cover.
        Call(form, "txtImageFolder_KeyPress", folder, new KeyPressEventArgs('\r'));
        Get<TextBox>(form, "txtTrailerFolder").Text = trailers;
        Get<TabControl>(form, "tabControl1").SelectedIndex = 0;

        PictureBox picture = Get<PictureBox>(form, "picLogo");
        Button trailer = Get<Button>(form, "btnTrailer");
        SelectRow(form, "A");
        // Clicking a cell of row 0, which is A, shows a.png from the image folder and offers the
        // trailer a.avi.
        Call(form, "userDataGridView_CellClick", Grid(form), new DataGridViewCellEventArgs(1, 0));
        Assert.Equal(30, picture.Image.Height);
        Assert.True(trailer.Visible);
        Answer("OK", "OK");
        trailer.PerformClick();
        Call(form, "picLogo_Click", picture, EventArgs.Empty);
        // The recorded entries start with the trailer's path and then the image's path, which are
        // the files opened by the two clicks.
        Assert.Equal(new[] { Path.Combine(trailers, "a.avi"), Path.Combine(covers, "a.png") }, Seen.Select(t => t.Split('|')[0]));

        SelectRow(form, "D");
        Call(form, "userDataGridView_CellClick", Grid(form), new DataGridViewCellEventArgs(1, 3));
        // D has no cover and no trailer file, so no picture is shown and the trailer button is
        // hidden.
        Assert.Null(picture.Image);
        Assert.False(trailer.Visible);
        Answer("=d.png");
        // The queued answer gives the capture its file name; the capture is saved in the image
        // folder and written into D's Cover.
        Click(form, "toolStripButton_CaptureImage");
        Assert.True(File.Exists(Path.Combine(covers, "d.png")));
        Assert.NotNull(picture.Image);
        Assert.Equal("d.png", Query("SELECT Cover FROM Movies WHERE Title = 'D'"));

        Click(form, "exitToolStripMenuItem");
        Hashtable saved = Saved();
        // The saved keys name the table and field they belong to, such as "Image Folder
        // Movies.Cover".
        Assert.Equal(new object[] { "Cover", covers, trailers }, new[] { saved["Image Fields Movies"], saved["Image Folder Movies.Cover"], saved["Trailer Folder"] });
    }

    [Fact]
    public void TheDefaultDateStandsForEmptyDatesInTheRecordViewAndIsKept()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        // F has no release date and is row 5, after A to E.
        Sql("INSERT INTO Movies (Title) VALUES ('F');");
        frmMain form = Start("Table", "Movies");
        Answer("=12/31/1999");
        Click(form, "defaultDateForNULLDateTimeFieldToolStripMenuItem");
        DateTime shown = DateTime.MinValue;
        WhenShown<frmRecView>(dialog =>
        {
            shown = All<DateTimePicker>(dialog).Single().Value.Date;
            dialog.CancelButton.PerformClick();
        });
        Call(Grid(form), "OnRowHeaderMouseClick", new DataGridViewCellMouseEventArgs(-1, 5, 0, 0, new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)));
        Assert.Equal(new DateTime(1999, 12, 31), shown);
        Click(form, "exitToolStripMenuItem");
        // The default date is saved as a long date string.
        Assert.Equal(new DateTime(1999, 12, 31).ToLongDateString(), Saved()["Default Date"]);
    }

    [Fact]
    public void TheGridsLookAndColumnWidthsAreKeptAndResetForgetsThem()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        frmMain form = Start("Table", "Movies", "Rows Background Color", "-65536", "Column Headings Font", "DejaVu Serif, 14pt", "Rows Font", "DejaVu Sans, 14pt");
        DataGridView grid = Grid(form);
        Assert.Equal(-65536, grid.RowsDefaultCellStyle.BackColor.ToArgb());
        Assert.Equal("DejaVu Serif", grid.ColumnHeadersDefaultCellStyle.Font.Name);
        // The header is taller than its font, so the headings fit their text.
        Assert.True(grid.ColumnHeadersHeight > grid.ColumnHeadersDefaultCellStyle.Font.Height);
        // The rows are as high as their font needs, at the start and after a font is chosen.
        void RowsFitTheirFont() => Assert.All(grid.Rows.Cast<DataGridViewRow>(), r => Assert.True(r.Height > grid.RowsDefaultCellStyle.Font.Height));
        RowsFitTheirFont();

        // Four OKs are queued, one for each font or colour dialog that the menu items below open.
        Answer("OK", "OK", "OK", "OK");
        Click(form, "setColumnFontToolStripMenuItem");
        // The rows font is set to 20 pt before its menu item, so rows that still fit afterwards
        // were resized to the larger font.
        grid.RowsDefaultCellStyle.Font = new System.Drawing.Font("DejaVu Sans", 20);
        Click(form, "setRowsFontToolStripMenuItem");
        RowsFitTheirFont();
        Click(form, "setColumnHeadingsColorToolStripMenuItem");
        // The current cell's column, Title, is the one whose background colour is set, saved as
        // "Column Movies.Title Background Color".
        grid.CurrentCell = grid.Rows[0].Cells["Title"];
        Click(form, "setColumnsBackgroundColorToolStripMenuItem");
        grid.Columns["Title"].Width = 150;
        Click(form, "exitToolStripMenuItem");
        Hashtable saved = Saved();
        foreach (string key in new[] { "Column Headings Font", "Column Headings Color", "Rows Font", "Column Headings Background Color", "Column Movies.Title Background Color" })
            Assert.True(saved[key] != null, key);

        Answer("OK");
        // Only the column widths saved on exit and the background colour are passed to this second
        // start.
        form = Start("Table", "Movies", "Rows Background Color", "-65536", "Column Widths Movies", (string)saved["Column Widths Movies"]);
        Assert.Equal(150, Grid(form).Columns["Title"].Width);
        Click(form, "resetTableValuesToolStripMenuItem");
        // The reset drops both the saved width and the row colour.
        Assert.NotEqual(150, Grid(form).Columns["Title"].Width);
        Assert.NotEqual(-65536, Grid(form).RowsDefaultCellStyle.BackColor.ToArgb());
        Click(form, "exitToolStripMenuItem");
        // After the reset, the exit no longer writes the row colour.
        Assert.Null(Saved()["Rows Background Color"]);
    }

    [Fact]
    public void ExportWritesLinesThatTheImportReadsBack()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        string file = Path.Combine(Application.StartupPath, "export.csv");
        frmMain form = Start("Table", "Movies");
        Answer("=" + file, "OK");
        Click(form, "exportDataToFlatFileToolStripMenuItem");
        // The export writes no header line and leaves out the ID, and the Seen bit is written as
        // True.
        Assert.Equal("A,1,2001-01-01 00:00:00,True,1.5,one,a.png", File.ReadLines(file).First());

        Sql("DELETE FROM Movies;");
        // The table is empty by now, so every imported line becomes a new row.
        Answer("=" + file, "No", "OK");
        Click(form, "importDataFromExcelToolStripMenuItem");
        // The 5 exported lines come back in as 5 records, in their original order.
        Assert.Equal("5 records imported.", Seen.Last().Split('|')[1]);
        Assert.Equal(new[] { "A", "B", "C", "D", "E" }, Titles(form));
    }

    [Fact]
    public void ExportToPdaStartsAccessToSDFWhichExportsTheDatabase()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        string sdf = Path.Combine(Application.StartupPath, "movies.sdf");
        // AccessToSDF's settings, at the relative path it reads them from.
        File.WriteAllLines("c:\\windows\\AccessToSDF.cfg", new[] { "Access File=" + Database, "SDF File=" + sdf, "Access2007=true", "RegDate=" });
        frmMain form = Start("Table", "Movies");
        Click(form, "toolStripExportToPDA");
        // The export runs as a separate program, so the test waits until the .sdf file appears.
        Assert.True(WaitFor(() => File.Exists(sdf)));
    }

    [Fact]
    public void HelpPurchaseRegistrationContentsAboutAndPagingKeys()
    {
        if (InProgramFolder()) return;
        MakeDatabase();
        frmMain form = Start("Table", "Movies", "Records Per Page", "2");
        // Four answers are queued, one for each of the four messages checked below, in the order
        // they are raised.
        Answer("OK", "=WRONG-CODE", "OK", "OK");
        Click(form, "toolStripRegister");
        Click(form, "toolStripEnterRegCode");
        Click(form, "aboutDesktopPhotoDBToolStripMenuItem");
        Assert.StartsWith("http://www.vendor.example/movielibrary.html|", Seen[0]);
        // The third message is the warning that the typed code was not accepted.
        Assert.Equal("WARNING|Invalid registration code!", Seen[2]);
        // The program's version alone, as its assembly has it.
        string version = typeof(frmMain).Assembly.GetName().Version.ToString(3);
        Assert.EndsWith("\"Movie Library " + version + "\"", Seen[1]);
        // The About text gives the version and the 30 trial days left on a fresh registry.
        Assert.Equal("About Movie Library|Movie Library\nVersion " + version + "\nTrial Version [30 days left]", Seen[3]);

        Click(form, "toolStripMenuContents");
        // The help viewer is started as a separate process, so the test waits for the log to
        // appear before reading the command line it wrote.
        Assert.True(WaitFor(() => File.Exists("stand-ins.log")));
        Assert.Equal("chmsee " + Path.Combine(Application.StartupPath, "MyDB.chm"), File.ReadAllText("stand-ins.log").Trim());

        // With 2 records a page, PageDown moves to page 2, which holds C and D.
        Call(form, "frmMain_KeyDown", form, new KeyEventArgs(Keys.PageDown));
        Assert.Equal(new[] { "C", "D" }, Titles(form));
        // Ctrl+End goes to the last page, PageUp goes back one page.
        Call(form, "frmMain_KeyDown", form, new KeyEventArgs(Keys.Control | Keys.End));
        Assert.Equal(new[] { "E" }, Titles(form));
        Call(form, "frmMain_KeyDown", form, new KeyEventArgs(Keys.PageUp));
        Assert.Equal(new[] { "C", "D" }, Titles(form));
    }
}
