// Stand-in for ShellLib.ShellExecute, which asks the Windows shell to carry out a verb ("find",
// "open", ...) on a path. There is no Windows shell here: Execute records the verb and the path in
// stand-ins.log in the working directory.
using System;
using System.IO;

namespace ShellLib
{
    public class ShellExecute
    {
        public string Verb;
        public string Path;
        public IntPtr OwnerHandle;

        public void Execute()
        {
            File.AppendAllText("stand-ins.log", "ShellExecute " + Verb + " " + Path + Environment.NewLine);
        }
    }
}
