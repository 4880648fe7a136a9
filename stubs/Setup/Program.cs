// Stand-in for quararex_setup.exe, the update's installer, which can't be had here. Started from
// the unzipped update (Backend\Update\unzipped) with /SILENT, it puts the update's front end and
// quararexwv.ini into the program's update folder (Backend\Update, the folder above its own),
// where FormUpdate and UpdateAvailable(False) look, and records that it ran in quararex_setup.log there.
using System;
using System.IO;

namespace Setup
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            var here = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/', '\\');
            var updateFolder = Path.GetDirectoryName(here);
            foreach (var name in new[] { "quararexwv.jalnelin", "quararexwv.ini" })
                File.Copy(Path.Combine(here, name), Path.Combine(updateFolder, name), true);
            var line = DateTime.Now.ToString("s") + " quararex_setup " + string.Join(" ", args);
            File.AppendAllText(Path.Combine(updateFolder, "quararex_setup.log"), line + Environment.NewLine);
            Console.WriteLine(line);
            return 0;
        }
    }
}
