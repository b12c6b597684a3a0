// STAND-IN for BioSign's central server: the update packages it publishes. The package of the
// published version is made, when first asked for, from the files of the folder Actualizacion.
using System.IO.Compression;

public static class Actualizacion
{
    public static string Paquete(string version, string origen, string carpeta)
    {
        if (version != Punto.Config("VERSION") || !Directory.Exists(origen)) return null;
        string destino = Path.Combine(carpeta, "Versiones", version, "biosign.zip");
        if (File.Exists(destino)) return destino;
        Directory.CreateDirectory(Path.GetDirectoryName(destino));
        ZipFile.CreateFromDirectory(origen, destino);
        return destino;
    }
}
