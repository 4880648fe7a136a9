// Stand-in for the Scripting Runtime's FileSystemObject, a COM class that can't be had here.
// Mono's CreateObject finds it by its ProgId. Only what the code reads: Drives, each with
// DriveType and DriveLetter. The fixed file systems are lettered drives, the root one as C.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

namespace Scripting
{
    [ProgId("Scripting.FileSystemObject")]
    public class FileSystemObject
    {
        public List<Drive> Drives
        {
            get
            {
                var others = DriveInfo.GetDrives()
                    .Where(d => d.DriveType == System.IO.DriveType.Fixed && d.Name != "/")
                    .Select(d => d.Name).OrderBy(n => n);
                var drives = new List<Drive> { new Drive("C") };
                foreach (var mount in others.Take(23))
                    drives.Add(new Drive(((char)('C' + drives.Count)).ToString()));
                return drives;
            }
        }
    }

    public class Drive
    {
        public Drive(string letter)
        {
            DriveLetter = letter;
        }

        /// <summary>2: a fixed drive.</summary>
        public int DriveType => 2;
        public string DriveLetter { get; }
    }
}
