// Stand-in for the Windows Script Host shell object (ProgId "WScript.Shell"); there is no COM here.
// Only what ManageMetaXShortcuts calls. Save writes a small text file (target path, window style),
// not a real .lnk, and makes its folder when it is missing.
using System.IO;
using System.Runtime.InteropServices;

namespace IWshRuntimeLibrary
{
    [ProgId("WScript.Shell")]
    public class WshShell
    {
        public WshShortcut CreateShortcut(string pathLink)
        {
            return new WshShortcut(pathLink);
        }
    }

    public class WshShortcut
    {
        private readonly string pathLink;

        internal WshShortcut(string pathLink)
        {
            this.pathLink = pathLink;
        }

        public string TargetPath { get; set; }
        public int WindowStyle { get; set; }

        public void Save()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(pathLink));
            File.WriteAllText(pathLink, "TargetPath=" + TargetPath + "\nWindowStyle=" + WindowStyle + "\n");
        }
    }
}
