/*
 * Checks that a settings file written and then read back keeps every entry. Also checks that the
 * input box returns the typed text after OK and its fresh default after Cancel.
 */
using System.Collections;
using System.IO;
using CD_Library;
using Xunit;

public class LibraryTests
{
    [Fact]
    public void SettingsFileKeepsEveryKeyAndValue()
    {
        using (var folder = new FormDriver.Folder())
        {
            string file = Path.Combine("settings", "my.cfg");
            var written = new Hashtable { ["Access File"] = "/data/PDB_DB.accdb", ["Filter"] = "[Year] = 1999", ["Split Pane"] = true, ["Empty"] = "" };
            frmCDLIBMain.CFGFile_IO(file, written, "write");

            // Reading adds to the table without clearing it, so the existing "Kept" entry plus the
            // four written ones give the count of 5 checked below.
            var read = new Hashtable { ["Kept"] = "1" };
            frmCDLIBMain.CFGFile_IO(file, read, "read");

            Assert.Equal(5, read.Count);
            Assert.Equal("/data/PDB_DB.accdb", read["Access File"]);
            // The line "Filter=[Year] = 1999" is split at its first '=', so the '=' inside the
            // value survives.
            Assert.Equal("[Year] = 1999", read["Filter"]);
            Assert.True(System.Convert.ToBoolean(read["Split Pane"]));
            Assert.Equal("", read["Empty"]);
            Assert.Equal("1", read["Kept"]);
        }
    }

    [Fact]
    public void InputBoxGivesTheTypedTextOnOkAndSetsCancel()
    {
        using (new FormDriver.Folder())
        {
            Assert.Equal("default", frmInputBox.InputBx("Prompt?", "default"));
            FormDriver.Answer("=typed");
            new frmInputBox().ShowDialog();
            Assert.False(frmInputBox.bCancel);
            Assert.Equal("typed", frmInputBox.InputBx("Prompt?", "default"));
            Assert.Equal("Prompt?|Prompt?", FormDriver.Seen[0]);

            frmInputBox.InputBx("Again?", "second");
            FormDriver.Answer("Cancel");
            new frmInputBox().ShowDialog();
            Assert.True(frmInputBox.bCancel);
            // Cancel left the answered flag clear, so this call stores its new arguments and
            // returns its own default.
            Assert.Equal("next", frmInputBox.InputBx("Next?", "next"));
        }
    }
}
