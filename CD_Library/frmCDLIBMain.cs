using System;
using System.Collections;
using System.IO;
using System.Windows.Forms;

namespace CD_Library
{
    public class frmCDLIBMain : Form
    {
        // Reads or writes a settings file of "key=value" lines. "write" stores every key and value of
        // the table (the value's ToString); "read" adds each line's key and value to the table.
        public static void CFGFile_IO(string sFileName, Hashtable hshItems, string sMode)
        {
            if (sMode == "read")
            {
                foreach (string sLine in File.ReadAllLines(sFileName))
                {
                    int nPos = sLine.IndexOf('=');
                    if (nPos > 0)
                    {
                        hshItems[sLine.Substring(0, nPos)] = sLine.Substring(nPos + 1);
                    }
                }
            }
            else if (sMode == "write")
            {
                string sFolder = Path.GetDirectoryName(sFileName);
                if (sFolder != "")
                {
                    Directory.CreateDirectory(sFolder);
                }
                using (StreamWriter sw = new StreamWriter(sFileName, false))
                {
                    foreach (DictionaryEntry de in hshItems)
                    {
                        sw.WriteLine(de.Key + "=" + de.Value);
                    }
                }
            }
        }
    }
}
