/*
 * Handles the main window's user actions for a two-pane file browser. It copies selected files
 * between an upper and a lower folder, saves splitter and file-spec choices into hshCFGItems,
 * shows a file's attributes and details, launches files, and runs drag-and-drop between two grids
 * and two trees. When a drag starts, the handler records the source pane and quadrant in
 * nActivePane and nQuadrantNum. Each drop handler reads nQuadrantNum to choose the copy direction,
 * and it deletes afterwards only when bShift is set and bNoDelete is clear. A grid is in full-path
 * mode when column 2 of its first row is null; otherwise its names are relative to the folder
 * shown in the matching status label.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Globalization;
using System.IO;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Security.Permissions;
using System.Windows.Forms;
using System.Xml.Serialization;
using System.Diagnostics;
using System.Management; //need to add a reference to System.Management

namespace TurboBrowser {
	public partial class frmMain : System.Windows.Forms.Form {
		#region EVENT HANDLERS
		//=============================================================
		#region COPY
		//to upper folder
		private void CopyToUpperFolder() {
			// Both watchers stop raising events before any file is written, so the copies made
			// below raise no watcher events.
			fwatcher1.EnableRaisingEvents = false;
			fwatcher2.EnableRaisingEvents = false;
			this.Cursor = Cursors.WaitCursor;

			this.Text = "BUSY: Copying files to upper folder...";
			// DoEvents lets the new title and wait cursor paint before the copy loop holds the UI
			// thread.
			System.Windows.Forms.Application.DoEvents();
			Flash(1);

			string sSourceFile = null;
			string sFullFileName = null;
			string sDestination = null;
			string sFileNameTemp = null;
			bool bYesToAll = false;
			// bNoDelete is shared with the drop handlers, so it is cleared here. Every skipped,
			// aborted or failed file sets it again, and that cancels the delete half of a
			// shift-drag move.
			bNoDelete = false;
            System.Diagnostics.Stopwatch sw = new System.Diagnostics.Stopwatch();

            sw.Reset();
            sw.Start();

			// The loop walks the lower grid's selected rows. Files come from the folder in
			// toolStripStatusLabel2 and go to the folder in toolStripStatusLabel1.
			for (int ix = 0; ix < dataGridView2.SelectedRows.Count; ix++) {
                sSourceFile = dataGridView2.SelectedRows[ix].Cells["File Name"].Value.ToString();
				// bCancel is checked before each file, and when it is set the method returns at
				// once.
				if (bCancel) {return;}
				// In full-path mode the row already holds the full source path, and only its leaf
				// name is appended to the upper folder. For example, "C:\a\b.txt" is copied to
				// toolStripStatusLabel1.Text + "\b.txt".
				if (dataGridView2[2,0].Value == null) {
					sFullFileName = sSourceFile;
					sFileNameTemp = sSourceFile.Substring(sSourceFile.LastIndexOf("\\") + 1);
					sDestination = toolStripStatusLabel1.Text + "\\" + sFileNameTemp;
				}
				else {
					// In relative mode the same row name is joined to the lower folder for the
					// source and to the upper folder for the destination.
					sFullFileName = toolStripStatusLabel2.Text + "\\" + sSourceFile;
					sDestination = toolStripStatusLabel1.Text + "\\" + sSourceFile;
				}
				FileInfo lFile = new FileInfo(sFullFileName);
				// A missing source shows a size of 0. With "#,###", 1234567 shows as "1,234,567",
				// and 0 formats as an empty string.
				toolStripStatusLabel.Text = string.Format("BUSY: Copying {0} ({1} bytes)...", sSourceFile, (lFile.Exists ? lFile.Length : 0).ToString("#,###"));
				System.Windows.Forms.Application.DoEvents();
				
				try {
					// An existing destination needs the user's choice, unless an earlier YesToAll
					// already allowed every overwrite in this run.
					if(System.IO.File.Exists(sDestination)) {
						// A describes the source and B the existing destination; both are built by
						// sGetFileInfo and shown in the prompt.
						string A = sGetFileInfo(sFullFileName);
						string B = sGetFileInfo(sDestination);
						if (bYesToAll) {
							CopyFile(sFullFileName, sDestination, true);
						}
						else {
							frmYesNoYesToAllAbort frmX = new frmYesNoYesToAllAbort();
							frmX.lblMessage.Text = "The upper folder already contains a file named " + '"'+ sSourceFile +'"' + ".\r" + "\r" + "Replace the existing file" + "\r" + "\r" + B + "\r" + "with this one?" + "\r" + "\r" + A;
							frmX.ShowDialog();
							// Yes copies this file only, and YesToAll copies it and suppresses
							// later prompts. No skips the file and Abort ends the loop; both set
							// bNoDelete. Any other answer copies nothing and moves on.
							if (frmX.sAnswer == "Yes") {
								CopyFile(sFullFileName, sDestination, true);
							}
							else if (frmX.sAnswer == "YesToAll"){
								CopyFile(sFullFileName, sDestination, true);
								bYesToAll = true;
							}
							else if (frmX.sAnswer == "No") {
								bNoDelete = true;
								continue;
							}
							else if (frmX.sAnswer == "Abort") {
								bNoDelete = true;
								break;
							}
						}
					}
					else {
						CopyFile(sFullFileName, sDestination, true);
					}
				}
				catch (System.Exception oException) {
					// Any exception shows its message, blocks the follow-up delete and stops the
					// loop. Files already copied stay where they are.
					System.Windows.Forms.MessageBox.Show(oException.Message.ToString(), "ERROR (CopyToUpperFolder)", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
					bNoDelete = true;
					break;
				}
			}
			// The upper grid is repopulated whether the loop finished, was aborted or failed.
			PopulateGridView1();
			toolStripProgressBar2.Visible = false;

            sw.Stop();
			this.Text = sProgramName;
			Flash(0);
			this.Cursor = Cursors.Default;

			if (bShowElapsedTime) {
				// Milliseconds are scaled to seconds, so 2500 ms reads "Copy operation took 2.5
				// second(s)".
				string sDone = "Copy operation took " + 0.001 * sw.ElapsedMilliseconds + " second(s)";
				System.Windows.Forms.MessageBox.Show(sDone, "FILE COPY", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
			}
			return;
		}
		//context menu
		private void copyToLowerFolderToolStripMenuItem_Click(object sender, System.EventArgs e) {CopyToLowerFolder();}
		private void copyToUpperFolderToolStripMenuItem_Click(object sender, System.EventArgs e) {CopyToUpperFolder();}
		#endregion
		//=============================================================
		#region OPERATIONS
		//splitter events
		private void splitContainer2_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e) {
			// bLoading keeps splitter moves caused by form setup from overwriting the saved
			// widths; only moves made after loading are stored.
			if (!bLoading) {hshCFGItems["Upper Pane Left Pane Width"] = e.SplitX.ToString();}
		}
		private void splitContainer3_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e) {
			if (!bLoading) {hshCFGItems["Lower Pane Left Pane Width"] = e.SplitX.ToString();}
		}
		private void splitContainer1_SplitterMoved(object sender, System.Windows.Forms.SplitterEventArgs e) {
			if (!bLoading) {hshCFGItems["Upper Pane Height"] = e.SplitY.ToString();}
		}
		//misc
		public void Flash(int nFtype) {
			// Builds the FLASHWINFO block for FlashWindowEx from this form's handle. nFtype is
			// passed straight through as the flag set; CopyToUpperFolder passes 1 when it starts
			// and 0 when it ends.
			FLASHWINFO fInfo = new FLASHWINFO();
			fInfo.cbSize = Convert.ToUInt32(System.Runtime.InteropServices.Marshal.SizeOf(typeof(FLASHWINFO))); //size of the structure
			fInfo.hwnd = Handle; //handle of the window that should flash
			fInfo.dwFlags = nFtype; //flash flags
			// The largest UInt32 count makes the flashing run on until a later call with other
			// flags.
			fInfo.uCount = System.UInt32.MaxValue; //flash as much as possible
			FlashWindowEx(ref fInfo); //start flashing
		}
		#endregion
		//===============================================================
		#region TOOLBAR
		private void cboFileSpec1_SelectedIndexChanged(object sender, System.EventArgs e) {
			// Choosing a spec from the list saves it and refills the upper grid at once. The
			// KeyDown handler does the same for typed text when Enter is pressed.
			hshCFGItems["File Spec 1"] = cboFileSpec1.Text;
			PopulateGridView1();
		}
		private void cboFileSpec1_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {
			if (e.KeyCode == Keys.Enter) {
				hshCFGItems["File Spec 1"] = cboFileSpec1.Text;
				PopulateGridView1();
			}
		}
		private void cboFileSpec2_SelectedIndexChanged(object sender, System.EventArgs e) {
			hshCFGItems["File Spec 2"] = cboFileSpec2.Text;
			PopulateGridView2();
		}
		private void cboFileSpec2_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e) {
			if (e.KeyCode == Keys.Enter) {
				hshCFGItems["File Spec 2"] = cboFileSpec2.Text;
				PopulateGridView2();
			}
		}
		private void toolStripTextBox1_Click(object sender, System.EventArgs e) {
			// The prompt is pre-filled with the current threshold; an empty or cancelled answer
			// leaves everything unchanged.
			string sX = InputBox("Maximum # of files before going into turbo mode?", lNumFilesToShow.ToString());
			if (sX == null || sX == "") {return;}
			// Only a whole number is taken and saved.
			int nThreshold;
			if (!int.TryParse(sX, out nThreshold)) {return;}
			lNumFilesToShow = nThreshold;
			// The saved value is the text as typed, so " 50 " parses to 50 and is stored with its
			// spaces.
			hshCFGItems["Turbo Mode Threshold"] = sX;
		}
		/// <summary>
		/// Returns "" when the dialog's bCancel is set; otherwise it returns what InputBx gives
		/// after the dialog closes. A null sInput is turned into "" first.
		/// </summary>
		private static string InputBox(string sTitle, string sInput) {
			if (sInput == null) {sInput = "";}
			CD_Library.frmInputBox oIB = new CD_Library.frmInputBox();
			string sResult = CD_Library.frmInputBox.InputBx(sTitle, sInput);
			oIB.ShowDialog();
			if (CD_Library.frmInputBox.bCancel) {sResult = "";} else {sResult = CD_Library.frmInputBox.InputBx(sTitle, sInput);}
			return sResult;
		}
		#endregion
		//===============================================================
		#region PROPERTID DIALOG
		private void propertiesToolStripMenuItem_Click(object sender, System.EventArgs e) {
			string sFileName = null;
			// In full-path mode the selected row's name is its full path.
			if (dataGridView1[2, 0].Value == null) {
				sFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
			}
			else {
				// A folder label may already end with a backslash, as a drive root "C:\" does. So
				// "C:\" + "a.txt" gives "C:\a.txt", while "C:\dir" gets a separator and gives
				// "C:\dir\a.txt".
				if (toolStripStatusLabel1.Text.EndsWith("\\")) {
					sFileName = toolStripStatusLabel1.Text + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
				}
				else {
					sFileName = toolStripStatusLabel1.Text + "\\" + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
				}
			}
			frmFileAttributes frmX = new frmFileAttributes();
			frmX.sFullFileName = sFileName;
			// Each check box state comes from masking one flag out of the file's attribute set.
			bool bRO = ((File.GetAttributes(sFileName) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly);
			bool bHid = ((File.GetAttributes(sFileName) & FileAttributes.Hidden) == FileAttributes.Hidden);
			bool bArc = ((File.GetAttributes(sFileName) & FileAttributes.Archive) == FileAttributes.Archive);
			bool bSys = ((File.GetAttributes(sFileName) & FileAttributes.System) == FileAttributes.System);
			
			frmX.chkReadOnly.Checked = bRO;
			frmX.chkHidden.Checked = bHid;
			frmX.chkArchive.Checked = bArc;
			frmX.chkSystem.Checked = bSys;
			// sGetFileInfo supplies the multi-line dates, size, document fields, image data and
			// owner text shown in the dialog.
			frmX.lblFileInfo.Text = sGetFileInfo(sFileName);
			frmX.Text = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
			frmX.ShowDialog();
			return;
		}
		private void propertiesToolStripMenuItem2_Click(object sender, System.EventArgs e) {
			// Same as the upper-grid handler, but it uses dataGridView2 and the lower folder label
			// toolStripStatusLabel2.
			string sFileName = null;
			if (dataGridView2[2, 0].Value == null) {
				sFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
			}
			else {
				if (toolStripStatusLabel2.Text.EndsWith("\\")) {
					sFileName = toolStripStatusLabel2.Text + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
				}
				else {
					sFileName = toolStripStatusLabel2.Text + "\\" + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
				}
			}
			frmFileAttributes frmX = new frmFileAttributes();
			frmX.sFullFileName = sFileName;
			bool bRO = ((File.GetAttributes(sFileName) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly);
			bool bHid = ((File.GetAttributes(sFileName) & FileAttributes.Hidden) == FileAttributes.Hidden);
			bool bArc = ((File.GetAttributes(sFileName) & FileAttributes.Archive) == FileAttributes.Archive);
			bool bSys = ((File.GetAttributes(sFileName) & FileAttributes.System) == FileAttributes.System);
			
			frmX.chkReadOnly.Checked = bRO;
			frmX.chkHidden.Checked = bHid;
			frmX.chkArchive.Checked = bArc;
			frmX.chkSystem.Checked = bSys;
			frmX.lblFileInfo.Text = sGetFileInfo(sFileName);
			frmX.Text = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
			frmX.ShowDialog();
			return;
		}
		//get last write time for file
		private string sGetLastWriteTime(string sFileName) {
			// Returns the local last-write time as text in the current culture's default date and
			// time format.
			string sResult = null;
			System.IO.FileInfo f = new System.IO.FileInfo(sFileName);
			DateTime lastWriteTime = f.LastWriteTime;
			sResult += lastWriteTime.ToString();
			return sResult;
		}
		private DateTime dtGetLastWriteTime(string sFileName) {
			System.IO.FileInfo f = new System.IO.FileInfo(sFileName);
			DateTime lastWriteTime = f.LastWriteTime;
			// When the write time falls in daylight saving time, the delta from the current year's
			// daylight rules is subtracted. With a one-hour delta, 14:30 becomes 13:30. Times
			// outside daylight saving time are returned unchanged.
			if (TimeZone.CurrentTimeZone.IsDaylightSavingTime(lastWriteTime)) {
				TimeZone zone = TimeZone.CurrentTimeZone;
				DateTime today = DateTime.Now;
				int year = today.Year;
				DaylightTime dlTime = zone.GetDaylightChanges(year);
				lastWriteTime = lastWriteTime.Subtract(dlTime.Delta);
				return lastWriteTime;
			}
			else {
				return f.LastWriteTime;
			}
		}
		//get file information... used by properties dialog
		private string sGetFileInfo(string sFn) {
			// A trailing backslash is dropped so the path names the item itself, not an empty
			// child of it.
			if (sFn.EndsWith("\\")) {
				sFn = sFn.Substring((0), (sFn.Length - 1));
			}
			string sResult = null;

			System.IO.FileInfo f = new System.IO.FileInfo(sFn);
			CFileInfo cFile = new CFileInfo(sFn);
            // Each detail ends with "\r", so the caller gets one label-ready block of lines.
            sResult = "Creation Date: " + f.CreationTime.ToString() + "\r";
            sResult += "Last Modified: " + sGetLastWriteTime(sFn) + "\r";
			sResult += "Last Accessed: " + f.LastAccessTime.ToString() + "\r";
			sResult += "Size: " + f.Length.ToString("#,###") + " bytes\r";
			// Document fields from CFileInfo are added only when they are non-empty, and the
			// version only when it is non-zero, so missing fields leave no blank lines.
			if (cFile.FileAuthor != "") {sResult += "Author: " + cFile.FileAuthor + "\r";}
			if (cFile.FileComment != "") {sResult += "Comment: " + cFile.FileComment + "\r";}
			if (cFile.FileSubject != "") {sResult += "Subject: " + cFile.FileSubject + "\r";}
			if (cFile.FileTitle != "") {sResult += "Title: " + cFile.FileTitle + "\r";}
			if (cFile.FileType != "") {sResult += "Type: " + cFile.FileType + "\r";}
			if (cFile.FileVersion != 0) {sResult += "Version: " + cFile.FileVersion.ToString() + "\r";}
			if (cFile.FileCategory != "") {sResult += "Category: " + cFile.FileCategory + "\r";}
			// The extension test is made on the lower-cased name, so "PHOTO.JPG" also gets the
			// image lines.
			if (sFn.ToLower().EndsWith(".jpg") || sFn.ToLower().EndsWith(".bmp") || sFn.ToLower().EndsWith(".gif") || sFn.ToLower().EndsWith(".png")) {
				// The bitmap is opened only to read its size, format and resolution, and it is
				// disposed right after.
				Bitmap oImg = new System.Drawing.Bitmap(sFn);
				sResult += "Image Dimension: " + oImg.PhysicalDimension.ToString() + "\r";
				sResult += "Image PixelFormat: " + oImg.PixelFormat.ToString() + "\r";
				sResult += "Image HorizontalResolution: " + oImg.HorizontalResolution.ToString() + "\r";
				sResult += "Image VerticalResolution: " + oImg.VerticalResolution.ToString() + "\r";
				oImg.Dispose();
			}
			// A failed owner lookup, for example an unmapped SID or a file system without access
			// control lists, is ignored so the other details still show.
			try {
				IdentityReference idRef = f.GetAccessControl().GetOwner(typeof(System.Security.Principal.NTAccount));
				sResult += "Identity Reference: " + idRef.Value.ToString() + "\r";
			}
			catch {}
			return sResult;
		}
		#endregion
		//===============================================================
		#region GENERAL EVENTS
		private void dataGridView1_MouseHover(object sender, System.EventArgs e) {
			dataGridView1.Cursor = Cursors.Default;
            // Hovering refreshes the count line, for example "120 file(s) [3 selected]".
            toolStripStatusLabel3.Text = string.Format("{0} file(s) [{1} selected]", dataGridView1.Rows.Count, dataGridView1.SelectedRows.Count);
		}
		private void dataGridView2_MouseHover(object sender, System.EventArgs e) {
			dataGridView2.Cursor = Cursors.Default;
            toolStripStatusLabel4.Text = string.Format("{0} file(s) [{1} selected]", dataGridView2.Rows.Count, dataGridView2.SelectedRows.Count);
		}
		#endregion
		//open file in .exe launched associated app
		#region LaunchObject
		private void dataGridView1_CellDoubleClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e) {
			string sFileName = null;
			// An empty column 1 in the first row makes the double-click open sDragDropString, the
			// last string that Drag_Enter recorded, and not a grid row.
			if (dataGridView1[1,0].Value.ToString() == "") {
				sFileName = sDragDropString;
			}
			else {
                if (dataGridView1[2, 0].Value != null) {
                    // A selected row with no name, such as a blank new row, opens nothing.
                    if (dataGridView1.SelectedRows[0].Cells["File Name"].Value == null) {
                        return;
                    }
					if (toolStripStatusLabel1.Text.EndsWith("\\")) {
						sFileName = toolStripStatusLabel1.Text + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
					}
					else {
						sFileName = toolStripStatusLabel1.Text + "\\" + dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
					}
				}
				else {
					sFileName = dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString();
				}
			}
			LaunchObject(sFileName, null,false);
		}
		private void dataGridView2_CellDoubleClick(object sender, System.Windows.Forms.DataGridViewCellEventArgs e) {
			string sFileName = null;
			if (dataGridView2[1,0].Value.ToString() == "") {
				sFileName = sDragDropString;
			}
			else {
                if (dataGridView2[2, 0].Value != null) {
                    if (dataGridView2.SelectedRows[0].Cells["File Name"].Value == null) {
                        return;
                    }
					if (toolStripStatusLabel2.Text.EndsWith("\\")) {
						sFileName = toolStripStatusLabel2.Text + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
					}
					else {
						sFileName = toolStripStatusLabel2.Text + "\\" + dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
					}
				}
				else {
					sFileName = dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString();
				}
			}
			LaunchObject(sFileName, null,false);
		}
		//open .exe
		public static void LaunchObject(string sFn, string sArg, bool bHidden) {
			if (bUseBuiltInImgView) {
				if (sFn.ToLower().EndsWith(".jpg") || sFn.ToLower().EndsWith(".bmp") || sFn.ToLower().EndsWith(".gif") || sFn.ToLower().EndsWith(".png")) {
					System.IO.FileInfo fi = new System.IO.FileInfo(sFn);
					frmDisplayImage frmX = new frmDisplayImage();
					try {
						Bitmap imgX = new Bitmap(fi.FullName);
						frmX.pictureBox1.Image = imgX;
						// The caption reads path, pixel size, file size from sGetFileSize and
						// creation date, such as "C:\p.png [800 x 600] (...) {date}".
						frmX.label1.Text = sFn + " [" + imgX.Width.ToString() + " x " + imgX.Height.ToString() + "] (" + sGetFileSize(fi.Length) + ") {" + fi.CreationTime.ToShortDateString() + "}"; //with dimensions
						frmX.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
                        frmX.Size = System.Windows.Forms.SystemInformation.PrimaryMonitorSize;
                        frmX.TopMost = true;
						// The viewer opens modally at the primary monitor's size and stays on top;
						// the bitmap is disposed only after it closes.
						frmX.ShowDialog();
						imgX.Dispose();
					}
					catch (System.Exception oException) {
						System.Windows.Forms.MessageBox.Show(oException.Message, "ERROR (LaunchObject)", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
					}
					return;
				}
			}
            Process p = new Process();
			p.StartInfo.FileName = sFn;
            if (sArg != null) {
                // The argument is wrapped in quotes so that a value with spaces, such as C:\My
                // Files\a.txt, reaches the program as one argument.
                p.StartInfo.Arguments = '"' + sArg + '"';
            }
			if (bHidden) {
				p.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
			}
			else {
				p.StartInfo.WindowStyle = System.Diagnostics.ProcessWindowStyle.Normal;
			}
			p.EnableRaisingEvents = true;
			try {
				p.Start();
			}
			catch (System.Exception oException) {
				// A failure to start is reported with the file name as the caption.
				System.Windows.Forms.MessageBox.Show(oException.Message, sFn, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
			}
		}
		//menu
		private void useBuiltInImageViewerToolStripMenuItem_Click(object sender, System.EventArgs e) {
			// The menu state is saved as text for the settings and also copied to the static flag
			// that LaunchObject reads.
			hshCFGItems["Use Built-In Image Viewer"] = useBuiltInImageViewerToolStripMenuItem.Checked.ToString();
			bUseBuiltInImgView = useBuiltInImageViewerToolStripMenuItem.Checked;
		}
		//drag-drop copy-delete turbo
		private void dataGridView1_GiveFeedback(object sender, System.Windows.Forms.GiveFeedbackEventArgs e) {if (dataGridView1.SelectedRows.Count == 1) {e.UseDefaultCursors = !(e.Effect == System.Windows.Forms.DragDropEffects.Copy);}	}
		private void dataGridView2_GiveFeedback(object sender, System.Windows.Forms.GiveFeedbackEventArgs e) {if (dataGridView2.SelectedRows.Count == 1) {e.UseDefaultCursors = !(e.Effect == System.Windows.Forms.DragDropEffects.Copy);}	}
		//pane 1
		private void treeView1_GiveFeedback(object sender, System.Windows.Forms.GiveFeedbackEventArgs e) {e.UseDefaultCursors = !(e.Effect == System.Windows.Forms.DragDropEffects.Copy);}
		//pane 2		
		private void treeView2_GiveFeedback(object sender, System.Windows.Forms.GiveFeedbackEventArgs e) {e.UseDefaultCursors = !(e.Effect == System.Windows.Forms.DragDropEffects.Copy);}
		#endregion
		#region data grid or shell tree start
		//pane 1
		private void dataGridView1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e) {
            // Quadrants are numbered upper tree 1, upper grid 2, lower grid 3 and lower tree 4.
            // The drop handlers use this number to tell where the drag came from.
            nActivePane = 1; //for delete on drag-drop
			nQuadrantNum = 2;	
			// Only a single left click starts a drag, so double-clicks still reach
			// CellDoubleClick.
			if ((e.Button == System.Windows.Forms.MouseButtons.Left) && (e.Clicks == 1)) {
				System.Windows.Forms.DataGridView.HitTestInfo hitTest = dataGridView1.HitTest(e.X, e.Y);
				// A drag starts only over a real cell and only when at least one row is selected.
				if (hitTest.RowIndex >= 0 && hitTest.RowIndex >= 0 && hitTest.ColumnIndex >= 0 && dataGridView1.SelectedRows.Count > 0) {
					// arlDragCells is rebuilt with every selected name. One row with a null name
					// ends the handler before any drag begins.
					arlDragCells.Clear();
					for (int ix = 0; ix < dataGridView1.SelectedRows.Count; ix++) {
						if (dataGridView1.SelectedRows[ix].Cells["File Name"].Value == null) {return;}
						arlDragCells.Add(dataGridView1.SelectedRows[ix].Cells["File Name"].Value.ToString());
						}
					// Only the first selected name travels as the drag string. DoDragDrop does not
					// return until the drag ends, so the drop handler has already run by the next
					// line.
					dataGridView1.DoDragDrop(dataGridView1.SelectedRows[0].Cells["File Name"].Value.ToString(), System.Windows.Forms.DragDropEffects.Copy);
					this._OrigMousePoint = e.Location;
					// The move and up handlers added here remove themselves once the mouse travels
					// far enough or the button is released.
					dataGridView1.MouseMove += new System.Windows.Forms.MouseEventHandler(this.dataGridView1_MouseMove);
					dataGridView1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.dataGridView1_MouseUp);
					}
			}
		}
		//pane 2
		private void dataGridView2_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e) {
            nActivePane = 2; //for delete on drag-drop			
            nQuadrantNum = 3;	
			if ((e.Button == System.Windows.Forms.MouseButtons.Left) && (e.Clicks == 1)) {
				System.Windows.Forms.DataGridView.HitTestInfo hitTest = dataGridView2.HitTest(e.X, e.Y);
				if (hitTest.RowIndex >= 0 && hitTest.RowIndex >= 0 && hitTest.ColumnIndex >= 0 && dataGridView2.SelectedRows.Count > 0) {
					arlDragCells.Clear();
					for (int ix = 0; ix < dataGridView2.SelectedRows.Count; ix++) {
                        if (dataGridView2.SelectedRows[ix].Cells["File Name"].Value == null) { return; }
						arlDragCells.Add(dataGridView2.SelectedRows[ix].Cells["File Name"].Value.ToString());
						}
					dataGridView2.DoDragDrop(dataGridView2.SelectedRows[0].Cells["File Name"].Value.ToString(), System.Windows.Forms.DragDropEffects.Copy);
					this._OrigMousePoint = e.Location;
					dataGridView2.MouseMove += new System.Windows.Forms.MouseEventHandler(this.dataGridView2_MouseMove);
					dataGridView2.MouseUp += new System.Windows.Forms.MouseEventHandler(this.dataGridView2_MouseUp);
					}
			}
		}
		//pane 1
		private void treeView1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e) {
			nActivePane = 1;
			nQuadrantNum = 1;
			if ((e.Button == System.Windows.Forms.MouseButtons.Left) && (e.Clicks == 1)) { 
				// A tree drag carries the current folder path from the status label, and only when
				// folder drag-drop is enabled.
				if (bEnableFolderDragDrop) {treeView1.DoDragDrop(toolStripStatusLabel1.Text, System.Windows.Forms.DragDropEffects.Copy);}
				this._OrigMousePoint = e.Location;
				treeView1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.treeView1_MouseUp);
			}
		}
		//pane 2
		private void treeView2_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e) {
            nActivePane = 2;
            nQuadrantNum = 4;
            if ((e.Button == System.Windows.Forms.MouseButtons.Left) && (e.Clicks == 1)) {
				if (bEnableFolderDragDrop) {treeView2.DoDragDrop(toolStripStatusLabel2.Text, System.Windows.Forms.DragDropEffects.Copy);}
				this._OrigMousePoint = e.Location;
				treeView2.MouseMove += new System.Windows.Forms.MouseEventHandler(this.treeView2_MouseMove);
				treeView2.MouseUp += new System.Windows.Forms.MouseEventHandler(this.treeView2_MouseUp);
			}
		}
		#endregion
		#region drag-drop
		private void Drag_Enter (object sender, System.Windows.Forms.DragEventArgs e) {
			// Only string data is accepted; anything else, such as a file list from the shell,
			// gets no drop effect.
			if (!e.Data.GetDataPresent(typeof(string))) {
				e.Effect = System.Windows.Forms.DragDropEffects.None;
				return;
			}
			e.Effect = System.Windows.Forms.DragDropEffects.Copy;
			string t = e.Data.GetData(typeof(string)) as string;
			// The dragged text is kept in sDragDropString for the double-click handlers.
			sDragDropString = t;
			System.Drawing.SizeF size;
			// The text is measured with a 10-point bold sans-serif font on a throwaway 1x1 bitmap,
			// because measuring needs a Graphics object.
			System.Drawing.Font font = new System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 10, System.Drawing.FontStyle.Bold);
			using (System.Drawing.Bitmap map = new System.Drawing.Bitmap(1, 1)) {
				using (System.Drawing.Graphics gr = System.Drawing.Graphics.FromImage(map)) { //actually it returns "SizeF"
					size = gr.MeasureString(t, font);
				}
			}
			// Sizes are rounded up so no drawn pixel is cut off: a measured 123.4 x 16.2 gives a
			// 124 x 17 bitmap.
			System.Drawing.Bitmap bitmap = new System.Drawing.Bitmap((int)System.Math.Ceiling(size.Width), (int)System.Math.Ceiling(size.Height));
			using (System.Drawing.Graphics canvas = System.Drawing.Graphics.FromImage(bitmap)) {
				canvas.DrawString(t, font, System.Drawing.Brushes.Black, 0f, 0f);
			}
			// The text image becomes the current cursor, with its hot spot at the top-left corner;
			// the bitmap and font are then disposed.
			System.Windows.Forms.Cursor.Current = CreateCursor(bitmap, 0, 0);
			bitmap.Dispose();
			font.Dispose();
		}
		//pane 1
		private void dataGridView1_DragEnter(object sender, System.Windows.Forms.DragEventArgs e) {Drag_Enter(sender, e);}
		private void treeView1_DragEnter(object sender, System.Windows.Forms.DragEventArgs e) {Drag_Enter(sender, e);}
		private void treeview1_DragEnter(object sender, System.Windows.Forms.DragEventArgs e) {Drag_Enter(sender, e);}
		//pane 2
		private void dataGridView2_DragEnter(object sender, System.Windows.Forms.DragEventArgs e) {Drag_Enter(sender, e);}
		private void treeView2_DragEnter(object sender, System.Windows.Forms.DragEventArgs e) {Drag_Enter(sender, e);}
		//--------------------------------------------
		//drag-drops (valid drop points to grid-trees)
		//--------------------------------------------
		#region grid-tree
		//grid-grid
		private void dataGridView1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e) {
			// A drop on the upper grid from quadrant 3 copies the selected lower-grid files up. A
			// drop from quadrant 4 copies the whole lower folder up. Drags from the upper panes do
			// nothing here.
			if (nQuadrantNum == 3) {
				CopyToUpperFolder();
				// The delete turns the copy into a move, but only when shift is held and the copy
				// blocked nothing.
				if (this.bShift && !bNoDelete) {
                    DeleteSelecteFiles2();
				}
			}
			if (nQuadrantNum == 4) { //copy from 2 to 1
				CopyLowerFolderToUpper(true);
				if (this.bShift && !bNoDelete) {
					DeleteLowerFolder();
				}
			}
		}
		private void dataGridView2_DragDrop(object sender, System.Windows.Forms.DragEventArgs e) {
			// This mirrors the upper-grid drop. Quadrant 2 copies the selected upper files down,
			// quadrant 1 copies the whole upper folder down, and shift with no blocked file
			// deletes the source.
			if (nQuadrantNum == 2) {
				CopyToLowerFolder();
				if (this.bShift && !bNoDelete) {
					DeleteSelecteFiles1();
				}
			}
			if (nQuadrantNum == 1) {
				CopyUpperFolderToLower(true);
				if (this.bShift && !bNoDelete) {
					DeleteUpperFolder();
				}
			}
		}
		//tree-grid and tree-tree
		private void treeView1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e) {
			// A tree accepts only a folder dragged from the other tree; a grid selection dropped
			// on a tree is ignored.
			if (nQuadrantNum == 4) {
				CopyLowerFolderToUpper(true);
				if (this.bShift && !bNoDelete) {
					DeleteLowerFolder();
				}
			}
		}
		private void treeView2_DragDrop(object sender, System.Windows.Forms.DragEventArgs e) {
			if (nQuadrantNum == 1) {
				CopyUpperFolderToLower(true);
				if (this.bShift && !bNoDelete) {
					DeleteUpperFolder();
				}
			}
		}
		#endregion
		#endregion
		#region move mouse and exit
		//pane 1
		private void dataGridView1_MouseMove(System.Object sender, System.Windows.Forms.MouseEventArgs e) {
			// A move within 4 pixels on both axes with the left button held keeps the handlers.
			// From (10,10), a move to (12,13) stays, while a move to (15,10) removes both
			// handlers.
			if (Math.Abs(e.X - _OrigMousePoint.X) < 4 && Math.Abs(e.Y - _OrigMousePoint.Y) < 4 && e.Button == MouseButtons.Left) {return;}
			dataGridView1.MouseMove -= new System.Windows.Forms.MouseEventHandler(dataGridView1_MouseMove);
			dataGridView1.MouseUp -= new System.Windows.Forms.MouseEventHandler(dataGridView1_MouseUp);
		}
		//pane 2
		private void dataGridView2_MouseMove(System.Object sender, System.Windows.Forms.MouseEventArgs e) {
			if (Math.Abs(e.X - _OrigMousePoint.X) < 4 && Math.Abs(e.Y - _OrigMousePoint.Y) < 4 && e.Button == MouseButtons.Left) {return;}
			dataGridView2.MouseMove -= new System.Windows.Forms.MouseEventHandler(dataGridView2_MouseMove);
			dataGridView2.MouseUp -= new System.Windows.Forms.MouseEventHandler(dataGridView2_MouseUp);
		}
		//pane 1
		private void dataGridView1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e) {
			// Releasing the button removes both handlers; removing a handler that is not attached
			// has no effect.
			dataGridView1.MouseMove -= new System.Windows.Forms.MouseEventHandler(dataGridView1_MouseMove);
			dataGridView1.MouseUp -= new System.Windows.Forms.MouseEventHandler(dataGridView1_MouseUp);
		}
		//pane 2
		private void dataGridView2_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e) {
			dataGridView2.MouseMove -= new System.Windows.Forms.MouseEventHandler(dataGridView2_MouseMove);
			dataGridView2.MouseUp -= new System.Windows.Forms.MouseEventHandler(dataGridView2_MouseUp);
		}
		//pane 1
		private void treeView1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e) {
			treeView1.MouseMove -= new System.Windows.Forms.MouseEventHandler(treeView1_MouseMove);
			treeView1.MouseUp -= new System.Windows.Forms.MouseEventHandler(treeView1_MouseUp);
		}
		//pane 2
		private void treeView2_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e) {
			treeView2.MouseMove -= new System.Windows.Forms.MouseEventHandler(treeView2_MouseMove);
			treeView2.MouseUp -= new System.Windows.Forms.MouseEventHandler(treeView2_MouseUp);
		}
		#endregion
		#region drag-drop menu
		private void onToolStripMenuItem_Click(object sender, System.EventArgs e) {
			// The On item saves its own checked state and the Off item saves the inverse of its
			// own, so "Split Pane" holds true for on either way. SetUpTree then applies the
			// choice.
			hshCFGItems["Split Pane"] = onToolStripMenuItem.Checked.ToString();
			offToolStripMenuItem.Checked = false;
			SetUpTree();
		}
		private void offToolStripMenuItem_Click(object sender, System.EventArgs e) {
			hshCFGItems["Split Pane"] = (!offToolStripMenuItem.Checked).ToString();
			onToolStripMenuItem.Checked = false;
			SetUpTree();
		}
		#endregion
		//REGISTRATION
		private void toolStripEnterRegCode_Click(object sender, System.EventArgs e) {
			string sX = InputBox("Enter registration code for " + sProgramName + " " + sVersion, "");
            if (sX == null || sX == "") { return; }
			// The typed code must equal REGCODE exactly, with case counted. A match writes the
			// registration file before setting bRegister.
			if (sX == REGCODE) {
				SaveRegFile();
				bRegister = true;
				System.Windows.Forms.MessageBox.Show("Thank you for purchasing " + '"' + sProgramName + '"', "REGISTERED COPY ACTIVATED", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
			}
			else {
				System.Windows.Forms.MessageBox.Show("Invalid registration code!", "WARNING",System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
				bRegister = false;
			}
		}
		//open help file
		private void contentsToolStripMenuItem_Click(object sender, System.EventArgs e) {
			Process p = new Process();
			// The help file name has no folder, so it is looked up relative to the working
			// directory that WinHLP32 is started in.
			p.StartInfo.FileName = "WinHLP32.exe";
			p.StartInfo.Arguments = "TurboBrowser.HLP";
			p.EnableRaisingEvents = true;
			try {p.Start();}
			catch (System.Exception oException) {
				System.Windows.Forms.MessageBox.Show(oException.Message, "ERROR LAUNCHING TurboBrowser.HLP", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
			}
		}
		private void SaveRegFile() {
			//create new file
			using (FileStream oFile = new FileStream(sRegFile, System.IO.FileMode.Create)) {
				StreamWriter oSW = new StreamWriter(oFile);
				oSW.WriteLine(sFirstRun);
				oSW.WriteLine(DateTime.Now.ToString());
				oSW.Flush();
				// Closing the writer also closes oFile, so the later Close and Dispose calls on
				// oFile have no further effect.
				oSW.Close();
				oSW.Dispose();
				oFile.Close();
				oFile.Dispose();
			}
		}
        //==========
		#endregion
	}
}
