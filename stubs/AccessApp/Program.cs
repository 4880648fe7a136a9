// Stand-in for Microsoft Access, the host program that opens the front end and can't be had
// here. It records the file it was asked to open and how (its command line, into AccessApp.log
// beside it, and on its standard output), and ends.
// "AccessApp.exe --register" registers it in Mono's registry as the program that opens .accdb
// files, for the Access versions the code offers, as QuadeRia's cStart.PfadErmitteln looks it up.
using System;
using System.IO;
using System.Linq;
using Microsoft.Win32;

namespace AccessApp
{
    public static class Program
    {
        static readonly int[] Versions = { 11, 12, 14, 15, 16 };

        public static string LogFile => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AccessApp.log");

        public static int Main(string[] args)
        {
            if (args.Length == 1 && args[0] == "--register")
            {
                Register();
                return 0;
            }
            var line = string.Join(" ", args.Select(a => a.Contains(" ") ? "\"" + a + "\"" : a));
            File.AppendAllText(LogFile, DateTime.Now.ToString("s") + " AccessApp " + line + Environment.NewLine);
            Console.WriteLine("AccessApp opened: " + line);
            return 0;
        }

        public static void Register()
        {
            var command = "mono \"" + typeof(Program).Assembly.Location + "\" /NOSTARTUP \"%1\"";
            using (var key = Registry.ClassesRoot.CreateSubKey(".accdb"))
                key.SetValue("", "Access.Application." + Versions.Last());
            foreach (var version in Versions)
                using (var key = Registry.ClassesRoot.CreateSubKey("Access.Application." + version + "\\shell\\Open\\command"))
                    key.SetValue("", command);
            Console.WriteLine("AccessApp registered: " + command);
        }
    }
}
