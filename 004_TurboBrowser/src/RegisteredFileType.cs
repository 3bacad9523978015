using System.Collections;
using System.IO;

namespace TurboBrowser
{
    /// <summary>
    /// The file types registered on this machine: hshFType maps an extension (".txt") to its type
    /// name, read from /etc/mime.types.
    /// </summary>
    public class RegisteredFileType
    {
        public Hashtable hshFType = new Hashtable();

        // Fills hshFType; returns the icons registered for the types (none are registered here).
        public Hashtable GetFileTypeAndIcon()
        {
            const string sTypesFile = "/etc/mime.types";
            if (File.Exists(sTypesFile))
            {
                foreach (string sLine in File.ReadAllLines(sTypesFile))
                {
                    string[] sParts = sLine.Split(new[] { ' ', '\t' }, System.StringSplitOptions.RemoveEmptyEntries);
                    if (sParts.Length < 2 || sParts[0].StartsWith("#")) continue;
                    for (int i = 1; i < sParts.Length; i++)
                    {
                        hshFType["." + sParts[i]] = sParts[0];
                    }
                }
            }
            return new Hashtable();
        }
    }
}
