/*
 * Shows a folder's image files as thumbnails in a list view, at one of eight square sizes picked
 * from a drop-down. Load applies the incoming folder, pattern, size index and bounds. Each size
 * change rebuilds the whole list. On closing, the window's place and size are written back into
 * the public fields.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace TurboBrowser
{
    /// <summary>
    /// Thumbnails of the images in sImageFolder matching sFileSpec. The thumbnail size
    /// (nTbnImgSizeIdx) and the window's place and size come in and go back out.
    /// </summary>
    public class frmDisplayThumbnails : Form
    {
        public string sImageFolder, sFileSpec;
        public int nTbnImgSizeIdx, nLeft, nTop, nWidth, nHeight;

        private static readonly int[] nSizes = { 32, 48, 64, 96, 128, 160, 192, 256 };
        private ComboBox cboSize = new ComboBox { Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList };
        private ListView lvwImages = new ListView { Dock = DockStyle.Fill };

        public frmDisplayThumbnails()
        {
            cboSize.Items.AddRange(nSizes.Select(n => (object)(n + " x " + n)).ToArray());
            Controls.Add(lvwImages);
            Controls.Add(cboSize);
            StartPosition = FormStartPosition.Manual;
            Load += delegate
            {
                Text = "Image Browser - " + sImageFolder;
                SetBounds(nLeft, nTop, nWidth, nHeight);
                // Clamps the index to 0..7 so a bad stored value cannot overrun nSizes, e.g. 12
                // becomes 7 (256 px). Setting it raises SelectedIndexChanged, which draws the
                // first thumbnails.
                cboSize.SelectedIndex = Math.Max(0, Math.Min(nTbnImgSizeIdx, nSizes.Length - 1));
            };
            cboSize.SelectedIndexChanged += delegate { nTbnImgSizeIdx = cboSize.SelectedIndex; ShowThumbnails(); };
            FormClosing += delegate { nLeft = Left; nTop = Top; nWidth = Width; nHeight = Height; };
        }

        private void ShowThumbnails()
        {
            int nSize = nSizes[nTbnImgSizeIdx];
            // A fresh list each time, so thumbnails at the old size are not mixed in.
            ImageList images = new ImageList { ImageSize = new Size(nSize, nSize), ColorDepth = ColorDepth.Depth32Bit };
            lvwImages.Items.Clear();
            lvwImages.LargeImageList = images;
            string[] sExtensions = { ".jpg", ".jpeg", ".bmp", ".gif", ".png" };
            // The wildcard pattern filters first, then only five image extensions pass, compared
            // lower-case so .JPG counts.
            foreach (string sFile in Directory.GetFiles(sImageFolder, sFileSpec).Where(f => sExtensions.Contains(Path.GetExtension(f).ToLower())).OrderBy(f => f))
            {
                try
                {
                    using (Image image = Image.FromFile(sFile))
                    {
                        images.Images.Add(image.GetThumbnailImage(nSize, nSize, null, IntPtr.Zero));
                    }
                    // The image index is the last one added; items and images stay paired because
                    // a failed file adds neither.
                    lvwImages.Items.Add(Path.GetFileName(sFile), images.Images.Count - 1);
                }
                catch (OutOfMemoryException)
                {
                    // Not an image GDI+ can read.
                }
            }
        }
    }
}
