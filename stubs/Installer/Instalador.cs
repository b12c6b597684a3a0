// STAND-IN for BioSign's installer (InstallClienteBioSign.exe), which is not part of this project;
// the update package of the server replacement carries it. It does not install: it records that
// it ran and its arguments (the unzipped package folder, the program, the version) in
// InstallClienteBioSign.log beside itself.
using System;
using System.IO;

static class Instalador
{
    static void Main(string[] args)
    {
        string registro = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "InstallClienteBioSign.log");
        File.AppendAllText(registro, DateTime.Now.ToString("s") + " " + string.Join(" ", args) + Environment.NewLine);
    }
}
