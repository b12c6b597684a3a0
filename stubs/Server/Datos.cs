// STAND-IN for BioSign's central server: its data store. One SQLite file made from the client
// schema that ships with FennoFen (the server keeps the same tables) plus the server's own tables,
// seeded from Semilla.sql. Dates are kept as "yyyy-MM-dd HH:mm:ss" text, as the client keeps them.
using System.Data;
using System.Globalization;
using System.IO.Compression;
using System.Text;
using Microsoft.Data.Sqlite;

public static class Datos
{
    public static string Archivo;
    public static string Carpeta;
    static readonly object Cerrojo = new object();

    public static void Iniciar(string carpeta, string esquemaCliente, string semilla)
    {
        Carpeta = carpeta;
        Directory.CreateDirectory(carpeta);
        Archivo = Path.Combine(carpeta, "servidor.db");
        if (File.Exists(Archivo)) return;
        using var cn = Abrir();
        EjecutarScript(cn, File.ReadAllText(esquemaCliente));
        EjecutarScript(cn, File.ReadAllText(semilla));
    }

    public static SqliteConnection Abrir(string archivo = null)
    {
        var cn = new SqliteConnection("Data Source=" + (archivo ?? Archivo) + ";Default Timeout=60;Pooling=False");
        cn.Open();
        return cn;
    }

    public static void EjecutarScript(SqliteConnection cn, string script)
    {
        var sin = string.Join("\n", script.Split('\n').Where(l => !l.TrimStart().StartsWith("--")));
        foreach (var sentencia in sin.Split(';'))
            if (sentencia.Trim() != "")
                using (var cm = new SqliteCommand(sentencia, cn)) cm.ExecuteNonQuery();
    }

    public static int Ejecutar(string sql, params object[] valores)
    {
        lock (Cerrojo)
        {
            using var cn = Abrir();
            using var cm = Comando(cn, sql, valores);
            return cm.ExecuteNonQuery();
        }
    }

    public static object Escalar(string sql, params object[] valores)
    {
        lock (Cerrojo)
        {
            using var cn = Abrir();
            using var cm = Comando(cn, sql, valores);
            var v = cm.ExecuteScalar();
            return v is DBNull ? null : v;
        }
    }

    static SqliteCommand Comando(SqliteConnection cn, string sql, object[] valores)
    {
        var cm = new SqliteCommand(sql, cn);
        for (int i = 0; i < valores.Length; i++)
            cm.Parameters.AddWithValue("@p" + i, Valor(valores[i]));
        return cm;
    }

    public static object Valor(object v) => v switch
    {
        null => DBNull.Value,
        DateTime f => f.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture),
        bool b => b ? 1 : 0,
        _ => v
    };

    /// <summary>Rows of a query as a typed table: column types from the declared types of the table.</summary>
    public static DataTable Consultar(string tablaOrigen, string sql, params object[] valores)
    {
        lock (Cerrojo)
        {
            using var cn = Abrir();
            return Consultar(cn, tablaOrigen, sql, valores);
        }
    }

    public static DataTable Consultar(SqliteConnection cn, string tablaOrigen, string sql, params object[] valores)
    {
        var tipos = TiposColumnas(cn, tablaOrigen);
        var dt = new DataTable(tablaOrigen ?? "Tabla");
        using var cm = Comando(cn, sql, valores);
        using var dr = cm.ExecuteReader();
        for (int i = 0; i < dr.FieldCount; i++)
            dt.Columns.Add(dr.GetName(i), tipos.TryGetValue(dr.GetName(i), out var t) ? t : typeof(string));
        while (dr.Read())
        {
            var fila = dt.NewRow();
            for (int i = 0; i < dr.FieldCount; i++)
                fila[i] = dr.IsDBNull(i) ? DBNull.Value : Convertir(dr.GetValue(i), dt.Columns[i].DataType);
            dt.Rows.Add(fila);
        }
        return dt;
    }

    static object Convertir(object v, Type t)
    {
        if (t == typeof(DateTime)) return DateTime.Parse(Convert.ToString(v, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture);
        if (t == typeof(bool)) return Convert.ToInt64(v) != 0;
        return Convert.ChangeType(v, t, CultureInfo.InvariantCulture);
    }

    public static Dictionary<string, Type> TiposColumnas(SqliteConnection cn, string tabla)
    {
        var tipos = new Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);
        if (tabla == null) return tipos;
        using var cm = new SqliteCommand("PRAGMA table_info([" + tabla + "])", cn);
        using var dr = cm.ExecuteReader();
        while (dr.Read())
        {
            string tipo = dr.GetString(2).ToUpperInvariant();
            tipos[dr.GetString(1)] = tipo.StartsWith("DATE") ? typeof(DateTime)
                : tipo.StartsWith("BIT") ? typeof(bool)
                : tipo.StartsWith("INT") ? typeof(int)
                : tipo.StartsWith("DECIMAL") || tipo.StartsWith("DOUBLE") ? typeof(double)
                : typeof(string);
        }
        return tipos;
    }

    public static List<string> Columnas(SqliteConnection cn, string tabla) => TiposColumnas(cn, tabla).Keys.ToList();

    /// <summary>A DataSet as the client's MxCL_Compresion.DecompressDataSet reads it: one zip entry
    /// DataSet.xml, written with its schema, CRLF line ends.</summary>
    public static byte[] Comprimir(DataSet ds)
    {
        var sw = new StringWriter();
        ds.WriteXml(sw, XmlWriteMode.WriteSchema);
        string xml = sw.ToString().Replace("\r\n", "\n").Replace("\n", "\r\n");
        var ms = new MemoryStream();
        using (var zip = new ZipArchive(ms, ZipArchiveMode.Create, true))
        using (var s = zip.CreateEntry("DataSet.xml").Open())
        {
            var bytes = new UTF8Encoding(false).GetBytes(xml);
            s.Write(bytes, 0, bytes.Length);
        }
        return ms.ToArray();
    }

    /// <summary>What clients send: a zipped DataSet, read with plain ReadXml.</summary>
    public static DataSet Descomprimir(byte[] datos)
    {
        using var zip = new ZipArchive(new MemoryStream(datos), ZipArchiveMode.Read);
        var ds = new DataSet();
        using var s = zip.Entries[0].Open();
        ds.ReadXml(s);
        return ds;
    }

    /// <summary>A date as the client's MxMd_Funciones.Fecha_Str sends it and its
    /// MxCl_ZonaHoraria.DataSet_FechaHora reads it: a DataSet XML string with a table Date.</summary>
    public static string FechaXml(DateTime fecha)
    {
        var ds = new DataSet("NewDataSet");
        var t = ds.Tables.Add("Date");
        t.Columns.Add("Date", typeof(DateTime));
        t.Rows.Add(fecha);
        var sw = new StringWriter();
        ds.WriteXml(sw, XmlWriteMode.WriteSchema);
        return sw.ToString();
    }

    public static DateTime? LeerFechaXml(string xml)
    {
        if (string.IsNullOrWhiteSpace(xml)) return null;
        var ds = new DataSet();
        ds.ReadXml(new StringReader(xml));
        if (ds.Tables.Count == 0 || ds.Tables[0].Rows.Count == 0) return null;
        var v = ds.Tables[0].Rows[0][0];
        return v is DateTime f ? f : DateTime.TryParse(Convert.ToString(v), CultureInfo.InvariantCulture, DateTimeStyles.None, out var g) ? g : null;
    }

    /// <summary>CRC32 of a file, as SharpZipLib's Crc32.Value gives it on the client.</summary>
    public static string Crc32(string archivo)
    {
        uint crc = 0xFFFFFFFF;
        foreach (byte b in File.ReadAllBytes(archivo))
        {
            crc ^= b;
            for (int k = 0; k < 8; k++) crc = (crc & 1) != 0 ? (crc >> 1) ^ 0xEDB88320u : crc >> 1;
        }
        return (~crc).ToString(CultureInfo.InvariantCulture);
    }
}
