// Build step for stubs/OleDb: writes a copy of a reference System.Data.dll whose
// System.Data.OleDb types are not public, so that the OleDb names bind to the replacement.
using System.IO;
using Mono.Cecil;

class Program
{
    static void Main(string[] args)
    {
        var assembly = AssemblyDefinition.ReadAssembly(args[0]);
        foreach (var type in assembly.MainModule.Types)
            if (type.Namespace == "System.Data.OleDb" && type.IsPublic)
                type.IsPublic = false;
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(args[1])));
        assembly.Write(args[1]);
    }
}
