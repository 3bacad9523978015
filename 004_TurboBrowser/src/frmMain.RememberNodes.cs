/*
 * Restores the expanded and selected folder in two tree views from saved index lists. Each method
 * reads a text file with one integer per line, where each value is a child index at the next
 * depth. The walk starts at the tree's root collection and goes down one level per value,
 * expanding and selecting each node and adding its text to that pane's path string. It stops at
 * the first -1 or after 19 levels. On success the parsed array goes to arNodes1 or arNodes2; on
 * any failure the saved file is deleted, a new copy of the executable is launched and bQuit is
 * set.
 */
using System;
using System.Windows.Forms;
using IWshRuntimeLibrary;
using System.IO;
using System.Management;
using System.Diagnostics;
using File = System.IO.File;
using MessageBox = System.Windows.Forms.MessageBox;

namespace TurboBrowser
{
    public partial class frmMain : Form
    {
        #region Upper TreeView Remember Nodes
        /// <summary>
        /// Rebuilds the upper pane's expansion path from sNodes1FileName and sets sUpperPaneFolder
        /// to the path text of the deepest restored node. A missing file returns at once, leaving
        /// arNodes1, sUpperPaneFolder and treeView1 untouched. Otherwise the file's indexes are
        /// read into a 20-slot array prefilled with -1, so unread slots act as end markers. The
        /// method then walks treeView1 from the root, one slot per depth, for slots 0 to 18. Only
        /// the success paths assign arNodes1. The catch path leaves it at whatever it held before
        /// the call.
        /// </summary>
        private void ExpandNode1()
        {
            // check if file exists
            if (!File.Exists(sNodes1FileName))
                return;

            // expand the chosen nodes
            int[] arToInt = { -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, };

            // The try covers both reading and walking, so a bad number, too many lines or an index
            // that no longer exists in the tree all end in the same catch.
            try
            {
                // The using block sits inside the try, so the reader is disposed before the catch
                // block runs. That lets the catch delete the file without it still being held
                // open.
                using (TextReader tr = new StreamReader(sNodes1FileName))
                {
                    string line = null;
                    // i is the depth slot for the next line read; line one fills slot 0 (the root
                    // index), line two fills slot 1, and so on.
                    int i = 0;
                    // Every line fills one slot, with no limit check. A 21st line writes to
                    // arToInt[20], which throws IndexOutOfRangeException and sends control to the
                    // catch.
                    while ((line = tr.ReadLine()) != null)
                    {
                        // Convert.ToInt32 on a string parses it with the current culture.
                        // Surrounding whitespace and a sign are accepted, but an empty or
                        // non-numeric line throws FormatException, which is caught below. A stored
                        // -1 is parsed like any other value and ends the walk at that depth.
                        arToInt[i] = Convert.ToInt32(line);
                        i++;
                    }
                }

                // Slot 0 picks a node in treeView1's top-level collection. A -1 here happens when
                // the file is empty or its first line is -1, and in that case nothing is expanded
                // or selected.
                if (arToInt[0] != -1)
                {
                    // Any index outside the collection's range, including negatives other than -1,
                    // throws ArgumentOutOfRangeException here and ends in the catch. Expanding
                    // comes before selecting at every depth, so each node is open before the next
                    // slot indexes into its Nodes collection.
                    treeView1.Nodes[arToInt[0]].Expand();
                    // Assigning SelectedNode raises the TreeView's selection events at each depth,
                    // one per restored level. sUpperPaneFolder is updated only after this
                    // assignment, so code running during those events sees the value from the
                    // previous step.
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]];
                    // populate path root
                    sUpperPaneFolder = treeView1.SelectedNode.Text;
                }
                else
                {
                    // Root slot is -1: the array is kept as the remembered state, but
                    // sUpperPaneFolder is left as it was, because the assignment to it is skipped.
                    arNodes1 = arToInt;
                    return;
                }
                // Makes the root text end in a backslash, so the first child can be added with no
                // separator. For example, root text "A" becomes "A\", while a root already ending
                // in "\" is left as is.
                if (sUpperPaneFolder.EndsWith(@"\") == false)
                {
                    sUpperPaneFolder += @"\";
                }
                // Depth 1 adds the child's text directly after the root's trailing backslash. For
                // example, "A\" plus child "B" gives "A\B".
                if (arToInt[1] != -1)
                {
                    // Each depth resolves the whole chain again from treeView1.Nodes instead of
                    // keeping the previous node. So an index that is valid for the parent but
                    // missing in the current tree throws here, not earlier.
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]];
                    // populate path
                    sUpperPaneFolder += treeView1.SelectedNode.Text;
                }
                else
                {
                    // Stopping at depth 1 leaves sUpperPaneFolder as just the root with its
                    // trailing backslash, such as "A\".
                    arNodes1 = arToInt;
                    return;
                }
                // From depth 2 on, each level adds a backslash before the node text. Continuing
                // the example, child "C" turns "A\B" into "A\B\C".
                if (arToInt[2] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Expand();
                    // The selection moves one level deeper each time, so after the walk the
                    // selected node is the deepest one restored, and its ancestors are all
                    // expanded.
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    // Each else branch stores the full 20-slot array, trailing -1 values included,
                    // so arNodes1 always holds exactly 20 entries after a successful restore.
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[3] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                // Slots 4 to 18 repeat the same three steps at successively deeper levels: expand,
                // select, and add "\" plus the node text.
                if (arToInt[4] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[5] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[6] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[7] != -1)
                {
                    // Each depth must exist in the current tree. A folder removed or reordered
                    // since the indexes were saved can shift or break the chain, and a break leads
                    // to the catch.
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[8] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[9] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                // The chains keep growing by one Nodes lookup per level. Each lookup indexes the
                // collection of the node chosen at the level above, using that level's slot.
                if (arToInt[10] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[11] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[12] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[13] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[14] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                // As at every earlier depth, a -1 in this slot ends the restore here and keeps the
                // expansions and path built so far.
                if (arToInt[15] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[16] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                if (arToInt[17] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]].Nodes[arToInt[17]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]].Nodes[arToInt[17]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    arNodes1 = arToInt;
                    return;
                }
                // Slot 18 is the last depth walked. Slot 19 can be filled from a twentieth line
                // and is stored in arNodes1, but it never selects a node.
                if (arToInt[18] != -1)
                {
                    treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]].Nodes[arToInt[17]].Nodes[arToInt[18]].Expand();
                    treeView1.SelectedNode = treeView1.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]].Nodes[arToInt[17]].Nodes[arToInt[18]];
                    // populate path
                    sUpperPaneFolder = sUpperPaneFolder + @"\" + treeView1.SelectedNode.Text;
                }
                else
                {
                    // A -1 in slot 18 ends the walk after 18 levels, with every one of them
                    // expanded and its text in sUpperPaneFolder.
                    arNodes1 = arToInt;
                    return;
                }
            }
            catch (Exception)
            {
                // Removing the saved file means a later call returns at the File.Exists check,
                // instead of failing on the same data again. Nodes already expanded and any partly
                // built sUpperPaneFolder from before the failure are left as they are.
                File.Delete(sNodes1FileName);
                // Launches a new process from this application's own executable path.
                Process.Start(Application.ExecutablePath);
                // Application.Exit asks the message loops to close the forms and then returns, so
                // the lines after it still run in this method.
                Application.Exit();
                // bQuit records that this instance is shutting down after a failed restore.
                bQuit = true;
                // Returning here skips the final assignment, so arNodes1 is not replaced by the
                // partly read array.
                return;
            }

            // Reached only when slots 0 to 18 all held indexes and every level was restored; the
            // array, including slot 19, becomes the remembered upper-pane state.
            arNodes1 = arToInt;
        }
        #endregion
        #region Lower TreeView Remember Nodes
        /// <summary>
        /// Restores the lower pane the same way, from sNodes2FileName into treeView2, building
        /// sLowerPaneFolder and storing the parsed array in arNodes2. A missing file returns at
        /// once and changes nothing. Parsing and walking follow the same slot layout: up to 20
        /// integers, a -1 end marker, and depths 0 to 18.
        /// </summary>
        private void ExpandNode2()
        {
            // check if file exists
            if (!File.Exists(sNodes2FileName))
                return;

            // expand the chosen nodes
            int[] arToInt = { -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, -1, };

            // The try covers reading and all 19 depth steps, so any parse or lookup failure
            // reaches the single catch at the bottom.
            try
            {
                // The reader is disposed when an exception leaves the using block, before the
                // catch runs, so the catch can delete sNodes2FileName.
                using (TextReader tr = new StreamReader(sNodes2FileName))
                {
                    string line = null;
                    int i = 0;
                    // Lines fill slots in order from 0. More than 20 lines throws on the write to
                    // slot 20.
                    while ((line = tr.ReadLine()) != null)
                    {
                        // Blank lines and text that is not a number throw FormatException;
                        // whitespace around a number is accepted.
                        arToInt[i] = Convert.ToInt32(line);
                        i++;
                    }
                }

                // Slot 0 picks one of treeView2's top-level nodes; -1 means there is nothing to
                // restore.
                if (arToInt[0] != -1)
                {
                    // An index that is negative (other than -1) or too large throws, leading to
                    // the catch.
                    treeView2.Nodes[arToInt[0]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]];
                    // populate path root
                    sLowerPaneFolder = treeView2.SelectedNode.Text;
                }
                else
                {
                    // With no root restored, sLowerPaneFolder keeps its previous value and
                    // arNodes2 is set to the array.
                    arNodes2 = arToInt;
                    return;
                }
                // Adds a trailing backslash to the root text only when it has none, so the depth-1
                // text can be joined directly.
                if (sLowerPaneFolder.EndsWith(@"\") == false)
                {
                    sLowerPaneFolder += @"\";
                }
                // Depth 1 joins with no separator because the root already ends in "\". For
                // example, "R\" plus child "S" gives "R\S".
                if (arToInt[1] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Expand();
                    // The selection follows the walk downward, ending on the deepest restored
                    // node.
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]];
                    // populate path
                    sLowerPaneFolder += treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                // From depth 2 on, each level adds "\" plus the node text. For example, "R\S" plus
                // "T" gives "R\S\T".
                if (arToInt[2] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    // Stopping here leaves a two-level path such as "R\S", with no trailing
                    // backslash.
                    arNodes2 = arToInt;
                    return;
                }
                // Every depth rebuilds the chain from treeView2.Nodes using all earlier slots, so
                // any stale index anywhere in the chain fails at that depth.
                if (arToInt[3] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                // Slots 4 to 18 repeat the same expand, select and add-text steps, one level
                // deeper each time.
                if (arToInt[4] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[5] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[6] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[7] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[8] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                // If the file lists fewer depths than this, the remaining slots hold -1 and one of
                // these else branches ends the walk.
                if (arToInt[9] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[10] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[11] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[12] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[13] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                // As at every level, an index missing from the current children throws
                // ArgumentOutOfRangeException, which the catch handles by deleting the file and
                // relaunching.
                if (arToInt[14] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[15] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[16] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                if (arToInt[17] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]].Nodes[arToInt[17]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]].Nodes[arToInt[17]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    arNodes2 = arToInt;
                    return;
                }
                // Slot 18 is the deepest level restored; slot 19 is read and stored but never used
                // to select a node.
                if (arToInt[18] != -1)
                {
                    treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]].Nodes[arToInt[17]].Nodes[arToInt[18]].Expand();
                    treeView2.SelectedNode = treeView2.Nodes[arToInt[0]].Nodes[arToInt[1]].Nodes[arToInt[2]].Nodes[arToInt[3]].Nodes[arToInt[4]].Nodes[arToInt[5]].Nodes[arToInt[6]].Nodes[arToInt[7]].Nodes[arToInt[8]].Nodes[arToInt[9]].Nodes[arToInt[10]].Nodes[arToInt[11]].Nodes[arToInt[12]].Nodes[arToInt[13]].Nodes[arToInt[14]].Nodes[arToInt[15]].Nodes[arToInt[16]].Nodes[arToInt[17]].Nodes[arToInt[18]];
                    // populate path
                    sLowerPaneFolder = sLowerPaneFolder + @"\" + treeView2.SelectedNode.Text;
                }
                else
                {
                    // A -1 at slot 18 ends the restore after 18 levels, with the array stored as
                    // the remembered state.
                    arNodes2 = arToInt;
                    return;
                }
            }
            catch
            {
                // Deleting the file makes the next restore return at the existence check, not fail
                // on the same indexes. Expansions made before the failure stay in treeView2.
                File.Delete(sNodes2FileName);
                // Starts a new process from this application's executable path.
                Process.Start(Application.ExecutablePath);
                // This catch sets bQuit without calling Application.Exit, and returns.
                bQuit = true;
                // arNodes2 is not assigned on this path, so it keeps whatever it held before the
                // call.
                return;
            }

            // Reached only after all 19 depths were restored; the full 20-slot array becomes the
            // remembered lower-pane state.
            arNodes2 = arToInt;
        }
        #endregion
    }
}
