// STAND-IN for BioSign's central server: the SOAP services the terminal's proxies call (SOAP 1.1,
// document/literal, namespace http://tempuri.org/MxBioSign/<Service>), only the methods called.
// Every answer is computed from the server's data (Datos) and what the client sends.
using System.Data;
using System.Globalization;
using System.ServiceModel;
using System.Xml.Serialization;
using Microsoft.Data.Sqlite;

public static class Ns
{
    public const string Base = "http://tempuri.org/MxBioSign/";
    public const string Versionador = Base + "MxWs_Versionador_20";
    public const string Fechas = Base + "MxWs_ValidadoresFecha";
    public const string Limpieza = Base + "MxWs_LimpiezaBD";
    public const string LogFile = Base + "MxWs_LogFile";
    public const string BorraReg = Base + "MxWs_BorraRegistros";
    public const string Personal = Base + "MxWs_Personal";
    public const string Biox40 = Base + "wsMxBiox_40";
    public const string Biox30 = Base + "wsMxBiox_30";
    public const string Biox20 = Base + "wsMxBiox_20";
    public const string Restaurador = Base + "MXWs_RestauradorBaseCliente";
}

/// <summary>Point and key checks, shared by the services.</summary>
public static class Punto
{
    public static long Cliente(string idPunto, string clave)
    {
        if (!long.TryParse(idPunto, out var id)) return 0;
        var v = Datos.Escalar("SELECT MX00_IDCLIENTE FROM SRV_PUNTO WHERE MX05_ID=@p0 AND CLAVE=@p1", id, clave ?? "");
        return v == null ? 0 : Convert.ToInt64(v);
    }

    public static long Validar(string idPunto, string clave)
    {
        long cliente = Cliente(idPunto, clave);
        if (cliente == 0) throw new FaultException("Punto o clave no validos");
        return cliente;
    }

    public static void ValidarProceso(long punto, string clave, long cliente)
    {
        if (!Equals(Datos.Escalar("SELECT VALOR FROM SRV_CONFIG WHERE CLAVE='CLAVE_PROCESO'"), clave)
            || Datos.Escalar("SELECT MX05_ID FROM SRV_PUNTO WHERE MX05_ID=@p0 AND MX00_IDCLIENTE=@p1", punto, cliente) == null)
            throw new FaultException("Proceso no autorizado");
    }

    public static string Config(string clave) => Convert.ToString(Datos.Escalar("SELECT VALOR FROM SRV_CONFIG WHERE CLAVE=@p0", clave));
}

[ServiceContract(Namespace = Ns.Versionador)]
public interface IVersionador
{
    [OperationContract(Action = Ns.Versionador + "/Nueva_Fecha_Servidor")] string Nueva_Fecha_Servidor(string Idpunto, string Pass);
    [OperationContract(Action = Ns.Versionador + "/TraeVersion")] string TraeVersion(string Idpunto, string Pass);
    [OperationContract(Action = Ns.Versionador + "/valida_Version17")] string valida_Version17(string IdPunto, string Pass, string version, double TMBD, string idCliente);
}

public class Versionador : IVersionador
{
    public string Nueva_Fecha_Servidor(string Idpunto, string Pass)
    {
        Punto.Validar(Idpunto, Pass);
        return Datos.FechaXml(DateTime.Now);
    }

    public string TraeVersion(string Idpunto, string Pass)
    {
        Punto.Validar(Idpunto, Pass);
        return Punto.Config("VERSION");
    }

    public string valida_Version17(string IdPunto, string Pass, string version, double TMBD, string idCliente)
    {
        Punto.Validar(IdPunto, Pass);
        Datos.Ejecutar("UPDATE SRV_PUNTO SET VERSION=@p0, TAMANOBD=@p1 WHERE MX05_ID=@p2", version, TMBD, long.Parse(IdPunto));
        return version == Punto.Config("VERSION") ? "1" : "0";
    }
}

[ServiceContract(Namespace = Ns.Fechas)]
public interface IValidadoresFecha
{
    [OperationContract(Action = Ns.Fechas + "/TraerFecha")] string TraerFecha();
    [OperationContract(Action = Ns.Fechas + "/TraerInstanciaPunto")] long TraerInstanciaPunto(string idPunto, string passPunto);
    [OperationContract(Action = Ns.Fechas + "/GrabarInstanciaPunto")] bool GrabarInstanciaPunto(string idPunto, string passPunto, long idInstancia);
    [OperationContract(Action = Ns.Fechas + "/NotificaCierreInstanciaPunto")] bool NotificaCierreInstanciaPunto(string idPunto, string passPunto, long idInstancia);
    [OperationContract(Action = Ns.Fechas + "/ActualizaFechaHorasTablaPunto")] void ActualizaFechaHorasTablaPunto(double Opcion, string AuxFechaHoraPunto, string idPunto, string passPunto);
    [OperationContract(Action = Ns.Fechas + "/SetFHSubidaBajada")] void SetFHSubidaBajada(string FHINIBajada, string FHFINBajada, string FHINISubida, string FHFINSubida, string idPunto, string passPunto);
    [OperationContract(Action = Ns.Fechas + "/DameFechaHoraReinicio")] string DameFechaHoraReinicio(string idPunto, string passPunto);
    [OperationContract(Action = Ns.Fechas + "/GetFozarActualizar")] bool GetFozarActualizar(string VersionSW, string VersionSWNEW, string idPunto, string passPunto);
}

public class ValidadoresFecha : IValidadoresFecha
{
    public string TraerFecha() => Datos.FechaXml(DateTime.Now);

    public long TraerInstanciaPunto(string idPunto, string passPunto)
    {
        Punto.Validar(idPunto, passPunto);
        return Convert.ToInt64(Datos.Escalar("SELECT INSTANCIA FROM SRV_PUNTO WHERE MX05_ID=@p0", long.Parse(idPunto)) ?? 0L);
    }

    public bool GrabarInstanciaPunto(string idPunto, string passPunto, long idInstancia)
    {
        Punto.Validar(idPunto, passPunto);
        return Datos.Ejecutar("UPDATE SRV_PUNTO SET INSTANCIA=@p0 WHERE MX05_ID=@p1", idInstancia, long.Parse(idPunto)) > 0;
    }

    public bool NotificaCierreInstanciaPunto(string idPunto, string passPunto, long idInstancia)
    {
        Punto.Validar(idPunto, passPunto);
        Datos.Ejecutar("INSERT INTO SRV_IDENTIFICA (MX05_ID, NOMBRE, VALOR, FECHA) VALUES (@p0, 'CIERRE INSTANCIA', @p1, @p2)", long.Parse(idPunto), idInstancia, DateTime.Now);
        return true;
    }

    public void ActualizaFechaHorasTablaPunto(double Opcion, string AuxFechaHoraPunto, string idPunto, string passPunto)
    {
        Punto.Validar(idPunto, passPunto);
        Datos.Ejecutar("UPDATE SRV_PUNTO SET ESTATUS=@p0, FECHAHORAPUNTO=@p1 WHERE MX05_ID=@p2", (int)Opcion, Datos.LeerFechaXml(AuxFechaHoraPunto), long.Parse(idPunto));
    }

    public void SetFHSubidaBajada(string FHINIBajada, string FHFINBajada, string FHINISubida, string FHFINSubida, string idPunto, string passPunto)
    {
        Punto.Validar(idPunto, passPunto);
        Datos.Ejecutar("UPDATE SRV_PUNTO SET FHINIBAJADA=@p0, FHFINBAJADA=@p1, FHINISUBIDA=@p2, FHFINSUBIDA=@p3 WHERE MX05_ID=@p4",
            Datos.LeerFechaXml(FHINIBajada), Datos.LeerFechaXml(FHFINBajada), Datos.LeerFechaXml(FHINISubida), Datos.LeerFechaXml(FHFINSubida), long.Parse(idPunto));
    }

    /// <summary>"" or the restart date set for the point, when it is still ahead.</summary>
    public string DameFechaHoraReinicio(string idPunto, string passPunto)
    {
        Punto.Validar(idPunto, passPunto);
        var v = Datos.Escalar("SELECT FHREINICIO FROM SRV_PUNTO WHERE MX05_ID=@p0", long.Parse(idPunto));
        if (v == null || !DateTime.TryParse(Convert.ToString(v), CultureInfo.InvariantCulture, DateTimeStyles.None, out var f) || f <= DateTime.Now) return "";
        return Datos.FechaXml(f);
    }

    public bool GetFozarActualizar(string VersionSW, string VersionSWNEW, string idPunto, string passPunto)
    {
        Punto.Validar(idPunto, passPunto);
        return Convert.ToInt64(Datos.Escalar("SELECT FORZARACTUALIZAR FROM SRV_PUNTO WHERE MX05_ID=@p0", long.Parse(idPunto)) ?? 0L) != 0
            && VersionSW != Punto.Config("VERSION");
    }
}

[ServiceContract(Namespace = Ns.Limpieza)]
public interface ILimpiezaBD
{
    [OperationContract(Action = Ns.Limpieza + "/Flag_BorradoBD")] bool Flag_BorradoBD(long Id_Cliente, long Id_Punto);
    [OperationContract(Action = Ns.Limpieza + "/Cambiar_BorradoBD")] bool Cambiar_BorradoBD(long Id_Cliente, long Id_Punto, bool Estado);
}

public class LimpiezaBD : ILimpiezaBD
{
    public bool Flag_BorradoBD(long Id_Cliente, long Id_Punto) =>
        Convert.ToInt64(Datos.Escalar("SELECT BORRADOBD FROM SRV_PUNTO WHERE MX05_ID=@p0 AND MX00_IDCLIENTE=@p1", Id_Punto, Id_Cliente) ?? 0L) != 0;

    public bool Cambiar_BorradoBD(long Id_Cliente, long Id_Punto, bool Estado) =>
        Datos.Ejecutar("UPDATE SRV_PUNTO SET BORRADOBD=@p0 WHERE MX05_ID=@p1 AND MX00_IDCLIENTE=@p2", Estado, Id_Punto, Id_Cliente) > 0;
}

[ServiceContract(Namespace = Ns.LogFile)]
public interface ILogFile
{
    [OperationContract(Action = Ns.LogFile + "/Lectura_EstadoLog")] string Lectura_EstadoLog(string idPunto, string passPunto);
    [OperationContract(Action = Ns.LogFile + "/Grabacion_ArchivoLog")] void Grabacion_ArchivoLog(string idPunto, string passPunto, byte[] arrFile);
    [OperationContract(Action = Ns.LogFile + "/Escritura_DesactivoLog")] string Escritura_DesactivoLog(string idPunto, string passPunto);
}

public class LogFile : ILogFile
{
    public string Lectura_EstadoLog(string idPunto, string passPunto)
    {
        Punto.Validar(idPunto, passPunto);
        return (Convert.ToInt64(Datos.Escalar("SELECT LOGARCHIVO FROM SRV_PUNTO WHERE MX05_ID=@p0", long.Parse(idPunto)) ?? 0L) != 0).ToString();
    }

    public void Grabacion_ArchivoLog(string idPunto, string passPunto, byte[] arrFile)
    {
        Punto.Validar(idPunto, passPunto);
        Datos.Ejecutar("INSERT INTO SRV_LOGARCHIVO (MX05_ID, FECHA, ZIP) VALUES (@p0, @p1, @p2)", long.Parse(idPunto), DateTime.Now, arrFile);
    }

    public string Escritura_DesactivoLog(string idPunto, string passPunto)
    {
        Punto.Validar(idPunto, passPunto);
        return (Datos.Ejecutar("UPDATE SRV_PUNTO SET LOGARCHIVO=0 WHERE MX05_ID=@p0", long.Parse(idPunto)) > 0).ToString();
    }
}

[ServiceContract(Namespace = Ns.BorraReg)]
public interface IBorraRegistros
{
    [OperationContract(Action = Ns.BorraReg + "/Lectura_Estado_BorraRegistros")] string Lectura_Estado_BorraRegistros(string idPunto, string passPunto);
    [OperationContract(Action = Ns.BorraReg + "/Escritura_Desactivo_BorraRegistros")] string Escritura_Desactivo_BorraRegistros(string idPunto, string passPunto);
}

public class BorraRegistros : IBorraRegistros
{
    public string Lectura_Estado_BorraRegistros(string idPunto, string passPunto)
    {
        Punto.Validar(idPunto, passPunto);
        return (Convert.ToInt64(Datos.Escalar("SELECT BORRAREGISTROS FROM SRV_PUNTO WHERE MX05_ID=@p0", long.Parse(idPunto)) ?? 0L) != 0).ToString();
    }

    public string Escritura_Desactivo_BorraRegistros(string idPunto, string passPunto)
    {
        Punto.Validar(idPunto, passPunto);
        return (Datos.Ejecutar("UPDATE SRV_PUNTO SET BORRAREGISTROS=0 WHERE MX05_ID=@p0", long.Parse(idPunto)) > 0).ToString();
    }
}

[ServiceContract(Namespace = Ns.Personal)]
public interface IPersonal
{
    [OperationContract(Action = Ns.Personal + "/Existe_Punto")] long Existe_Punto(string idPunto, string passPunto);
    [OperationContract(Action = Ns.Personal + "/MxSucursalPunto")] long MxSucursalPunto(long Id_Punto, string Clave_Punto);
}

public class Personal : IPersonal
{
    public long Existe_Punto(string idPunto, string passPunto) => Punto.Cliente(idPunto, passPunto);

    public long MxSucursalPunto(long Id_Punto, string Clave_Punto)
    {
        Punto.Validar(Id_Punto.ToString(), Clave_Punto);
        return Convert.ToInt64(Datos.Escalar("SELECT MX07_ID FROM SRV_PUNTO WHERE MX05_ID=@p0", Id_Punto) ?? 0L);
    }
}

[XmlType(Namespace = Ns.Biox40)]
public enum Operaciones40 { Inicio, Fragmentacion, Consulta }

[XmlType(Namespace = Ns.Biox30)]
public enum Operaciones30 { Inicio, Transaccion, Consulta }

/// <summary>Sync down and up: the tables, their rows for the point's client, the sent events.</summary>
public static class Sincronizacion
{
    const int FilasPorFragmento = 200;

    public static byte[] Tablas()
    {
        var ds = new DataSet("TABLAS");
        var t = ds.Tables.Add("TABLA");
        t.Columns.Add("NAME", typeof(string)).ColumnMapping = MappingType.Attribute;
        using (var cn = Datos.Abrir())
        using (var cm = new SqliteCommand("SELECT NOMBRE FROM SRV_TABLAS_SYNC ORDER BY ORDEN", cn))
        using (var dr = cm.ExecuteReader())
            while (dr.Read()) t.Rows.Add(dr.GetString(0));
        return Datos.Comprimir(ds);
    }

    static string TablaSync(string nombre)
    {
        var v = Datos.Escalar("SELECT NOMBRE FROM SRV_TABLAS_SYNC WHERE NOMBRE=@p0 COLLATE NOCASE", nombre ?? "");
        if (v == null) throw new FaultException("Tabla desconocida: " + nombre);
        return (string)v;
    }

    static string Llave(SqliteConnection cn, string tabla)
    {
        using var cm = new SqliteCommand("SELECT name FROM pragma_table_info(@t) WHERE pk > 0", cn);
        cm.Parameters.AddWithValue("@t", tabla);
        return Convert.ToString(cm.ExecuteScalar());
    }

    /// <summary>The client's rows of a table changed since a date (all when none), from a position.</summary>
    public static DataTable Filas(string tabla, long cliente, DateTime? desde, int posicion, int cantidad)
    {
        using var cn = Datos.Abrir();
        string llave = Llave(cn, tabla);
        string sql = "SELECT * FROM [" + tabla + "] WHERE MX00_IDCLIENTE=@p0"
            + (desde.HasValue ? " AND FECHAACTUALIZACION >= @p1" : " AND @p1 IS NULL")
            + " ORDER BY [" + llave + "] LIMIT @p2 OFFSET @p3";
        var dt = Datos.Consultar(cn, tabla, sql, cliente, desde, cantidad, posicion);
        dt.PrimaryKey = new[] { dt.Columns[llave] };
        return dt;
    }

    public static byte[] Empaquetar(DataTable dt)
    {
        var ds = new DataSet("NewDataSet");
        ds.Tables.Add(dt);
        return Datos.Comprimir(ds);
    }

    public static byte[] Fragmentos(string tabla, long cliente, long punto, string fechaXml)
    {
        tabla = TablaSync(tabla);
        var desde = Datos.LeerFechaXml(fechaXml);
        int total = Filas(tabla, cliente, desde, 0, int.MaxValue).Rows.Count;
        var ds = new DataSet("NewDataSet");
        var t = ds.Tables.Add("ARCHIVOS");
        t.Columns.Add("ARCHIVO_ENVIOS", typeof(string));
        for (int i = 0; i < total; i += FilasPorFragmento)
        {
            string nombre = punto + "_" + tabla + "_" + (i / FilasPorFragmento) + "_" + DateTime.Now.Ticks + ".xml";
            Datos.Ejecutar("INSERT OR REPLACE INTO SRV_FRAGMENTO VALUES (@p0, @p1, @p2, @p3, @p4, @p5)", nombre, punto, tabla, desde, i, FilasPorFragmento);
            t.Rows.Add(nombre);
        }
        return Datos.Comprimir(ds);
    }

    public static byte[] Fragmento(long cliente, long punto, string nombre)
    {
        using var cn = Datos.Abrir();
        var f = Datos.Consultar(cn, "SRV_FRAGMENTO", "SELECT * FROM SRV_FRAGMENTO WHERE NOMBRE=@p0 AND MX05_ID=@p1", nombre ?? "", punto);
        if (f.Rows.Count == 0) throw new FaultException("Fragmento desconocido: " + nombre);
        var r = f.Rows[0];
        DateTime? desde = r["DESDE"] is DBNull ? null : DateTime.Parse((string)r["DESDE"], CultureInfo.InvariantCulture);
        return Empaquetar(Filas((string)r["TABLA"], cliente, desde, Convert.ToInt32(r["POSICION"]), Convert.ToInt32(r["CANTIDAD"])));
    }

    /// <summary>The next server id of a table (names without regard to case).</summary>
    public static long Reservar(string tabla)
    {
        tabla = (tabla ?? "").Trim().ToUpperInvariant();
        if (!new[] { "MX13_REG_EVENTO", "MX12_EVNT_FALLIDO", "MX21_EVNT_NOASIGN" }.Contains(tabla)) return 0;
        lock (typeof(Sincronizacion))
        {
            Datos.Ejecutar("INSERT OR IGNORE INTO SRV_SECUENCIA VALUES (@p0, 0)", tabla);
            Datos.Ejecutar("UPDATE SRV_SECUENCIA SET ULTIMO=ULTIMO+1 WHERE TABLA=@p0", tabla);
            return Convert.ToInt64(Datos.Escalar("SELECT ULTIMO FROM SRV_SECUENCIA WHERE TABLA=@p0", tabla));
        }
    }

    /// <summary>Stores the sent event rows by ID_SERVIDOR (the server keeps them under that id).</summary>
    public static bool Recibir(byte[] datos, long punto)
    {
        var ds = Datos.Descomprimir(datos);
        using var cn = Datos.Abrir();
        var esquemas = new Dictionary<string, (List<string> Columnas, string Llave)>();
        foreach (DataTable t in ds.Tables)
        {
            string tabla = t.TableName.ToUpperInvariant();
            if (!new[] { "MX13_REG_EVENTO", "MX12_EVNT_FALLIDO", "MX21_EVNT_NOASIGN" }.Contains(tabla)) return false;
            esquemas[tabla] = (Datos.Columnas(cn, tabla), Llave(cn, tabla));
        }
        using var tr = cn.BeginTransaction();
        foreach (DataTable t in ds.Tables)
        {
            string tabla = t.TableName.ToUpperInvariant();
            var (columnas, llave) = esquemas[tabla];
            foreach (DataRow r in t.Rows)
            {
                if (!t.Columns.Contains("ID_SERVIDOR") || r["ID_SERVIDOR"] is DBNull) continue;
                var usadas = columnas.Where(c => t.Columns.Contains(c) && c != llave).ToList();
                string sql = "INSERT OR REPLACE INTO [" + tabla + "] ([" + llave + "], " + string.Join(", ", usadas.Select(c => "[" + c + "]"))
                    + ") VALUES (@k, " + string.Join(", ", usadas.Select((c, i) => "@c" + i)) + ")";
                using var cm = new SqliteCommand(sql, cn, tr);
                cm.Parameters.AddWithValue("@k", Convert.ToInt64(r["ID_SERVIDOR"]));
                for (int i = 0; i < usadas.Count; i++)
                    cm.Parameters.AddWithValue("@c" + i, Datos.Valor(r[usadas[i]] is DBNull ? null : r[usadas[i]]));
                cm.ExecuteNonQuery();
            }
        }
        tr.Commit();
        return true;
    }

    /// <summary>A person's MX13 rows, with every client column, the server id in ID_SERVIDOR.</summary>
    public static byte[] EventosPersona(long persona, long cliente)
    {
        var dt = Datos.Consultar("MX13_REG_EVENTO", "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=@p0 AND MX00_IDCLIENTE=@p1 ORDER BY MX13_ID", persona, cliente);
        return Empaquetar(dt);
    }
}

[ServiceContract(Namespace = Ns.Biox40)]
public interface IBiox40
{
    [OperationContract(Action = Ns.Biox40 + "/MxBioSign_VaciarCarpeta")] bool MxBioSign_VaciarCarpeta(long Id_Punto, string Clave_Punto, long Id_Cliente);
    [OperationContract(Action = Ns.Biox40 + "/MxBioSign_LimpiaArchivo")] bool MxBioSign_LimpiaArchivo(long Id_Punto, string Clave_Punto, long Id_Cliente, string Nombre_Archivo);
    [OperationContract(Action = Ns.Biox40 + "/MxBioSign_SalidaCliente")]
    byte[] MxBioSign_SalidaCliente(Operaciones40 Accion, string nombre_objeto, string AuxFechaHoraStr_Filtro, string Usuario, string Password, string Id_Cliente, string Idpunto, string Pass, string Nombre_Archivo);
}

public class Biox40 : IBiox40
{
    public bool MxBioSign_VaciarCarpeta(long Id_Punto, string Clave_Punto, long Id_Cliente)
    {
        if (Punto.Validar(Id_Punto.ToString(), Clave_Punto) != Id_Cliente) return false;
        Datos.Ejecutar("DELETE FROM SRV_FRAGMENTO WHERE MX05_ID=@p0", Id_Punto);
        return true;
    }

    public bool MxBioSign_LimpiaArchivo(long Id_Punto, string Clave_Punto, long Id_Cliente, string Nombre_Archivo)
    {
        Punto.Validar(Id_Punto.ToString(), Clave_Punto);
        return Datos.Ejecutar("DELETE FROM SRV_FRAGMENTO WHERE MX05_ID=@p0 AND NOMBRE=@p1", Id_Punto, Nombre_Archivo ?? "") > 0;
    }

    public byte[] MxBioSign_SalidaCliente(Operaciones40 Accion, string nombre_objeto, string AuxFechaHoraStr_Filtro, string Usuario, string Password, string Id_Cliente, string Idpunto, string Pass, string Nombre_Archivo)
    {
        long cliente = Punto.Validar(Idpunto, Pass);
        long punto = long.Parse(Idpunto);
        return Accion switch
        {
            Operaciones40.Inicio => Sincronizacion.Tablas(),
            Operaciones40.Fragmentacion => Sincronizacion.Fragmentos(nombre_objeto, cliente, punto, AuxFechaHoraStr_Filtro),
            _ => Sincronizacion.Fragmento(cliente, punto, Nombre_Archivo)
        };
    }
}

[ServiceContract(Namespace = Ns.Biox30)]
public interface IBiox30
{
    [OperationContract(Action = Ns.Biox30 + "/MxBiox_Registros")] long MxBiox_Registros(string Tabla_Objeto, string Idpunto, string Pass);
    [OperationContract(Action = Ns.Biox30 + "/MxBioSign_EntradaCliente")] bool MxBioSign_EntradaCliente(byte[] DsBytes, long Id_Punto, string Password, string Idpunto, string Pass);
    [OperationContract(Action = Ns.Biox30 + "/MxBioSign_BajaRegistro")] byte[] MxBioSign_BajaRegistro(string Id_Usuario, string Id_SucursalPersona, string Id_Cliente, string Id_punto, string Pass_punto);
    [OperationContract(Action = Ns.Biox30 + "/MxBioSign_SalidaCliente")]
    byte[] MxBioSign_SalidaCliente(Operaciones30 Accion, string nombre_objeto, string AuxFechaHoraStr_Filtro, string Usuario, string Password, string Id_Cliente, string Idpunto, string Pass);
    [OperationContract(Action = Ns.Biox30 + "/MxBiox_ValidarUsuario")]
    MxBiox_ValidarUsuarioResult MxBiox_ValidarUsuario(long Id_Cliente, string Usuario, string Clave, string Idpunto, string Pass);
}

public class Biox30 : IBiox30
{
    public long MxBiox_Registros(string Tabla_Objeto, string Idpunto, string Pass)
    {
        Punto.Validar(Idpunto, Pass);
        return Sincronizacion.Reservar(Tabla_Objeto);
    }

    public bool MxBioSign_EntradaCliente(byte[] DsBytes, long Id_Punto, string Password, string Idpunto, string Pass)
    {
        Punto.Validar(Idpunto, Pass);
        return Sincronizacion.Recibir(DsBytes, long.Parse(Idpunto));
    }

    public byte[] MxBioSign_BajaRegistro(string Id_Usuario, string Id_SucursalPersona, string Id_Cliente, string Id_punto, string Pass_punto)
    {
        long cliente = Punto.Validar(Id_punto, Pass_punto);
        return Sincronizacion.EventosPersona(long.Parse(Id_Usuario), cliente);
    }

    /// <summary>Full sync down: Inicio gives the tables, Consulta all of a table's rows for the client.</summary>
    public byte[] MxBioSign_SalidaCliente(Operaciones30 Accion, string nombre_objeto, string AuxFechaHoraStr_Filtro, string Usuario, string Password, string Id_Cliente, string Idpunto, string Pass)
    {
        long cliente = Punto.Validar(Idpunto, Pass);
        if (Accion == Operaciones30.Inicio) return Sincronizacion.Tablas();
        var tabla = Convert.ToString(Datos.Escalar("SELECT NOMBRE FROM SRV_TABLAS_SYNC WHERE NOMBRE=@p0 COLLATE NOCASE", nombre_objeto ?? ""));
        if (tabla == "") throw new FaultException("Tabla desconocida: " + nombre_objeto);
        return Sincronizacion.Empaquetar(Sincronizacion.Filas(tabla, cliente, Datos.LeerFechaXml(AuxFechaHoraStr_Filtro), 0, int.MaxValue));
    }

    /// <summary>The user's MX20_ID and MX11_ID when the MD5 of the password matches.</summary>
    public MxBiox_ValidarUsuarioResult MxBiox_ValidarUsuario(long Id_Cliente, string Usuario, string Clave, string Idpunto, string Pass)
    {
        Punto.Validar(Idpunto, Pass);
        var dt = Datos.Consultar("SRV_USUARIO", "SELECT MX20_ID, MX11_ID FROM SRV_USUARIO WHERE MX00_IDCLIENTE=@p0 AND USUARIO=@p1 AND UPPER(CLAVE_MD5)=UPPER(@p2)",
            Id_Cliente, Usuario ?? "", Clave ?? "");
        dt.TableName = "USUARIO";
        var ds = new DataSet("NewDataSet");
        ds.Tables.Add(dt);
        return new MxBiox_ValidarUsuarioResult { Datos = ds };
    }
}

/// <summary>A DataSet answered under the element name the client's proxy reads.</summary>
[XmlRoot("MxBiox_ValidarUsuarioResult")]
public class MxBiox_ValidarUsuarioResult : IXmlSerializable
{
    public DataSet Datos = new DataSet();
    public System.Xml.Schema.XmlSchema GetSchema() => null;
    public void ReadXml(System.Xml.XmlReader reader) => ((IXmlSerializable)Datos).ReadXml(reader);
    public void WriteXml(System.Xml.XmlWriter writer) => ((IXmlSerializable)Datos).WriteXml(writer);
}

[ServiceContract(Namespace = Ns.Biox20)]
public interface IBiox20
{
    [OperationContract(Action = Ns.Biox20 + "/MxBioSign_Identifica")] bool MxBioSign_Identifica(double IdCliente, string Rut, string Nombre, int Valor, string Idpunto, string Pass);
}

public class Biox20 : IBiox20
{
    public bool MxBioSign_Identifica(double IdCliente, string Rut, string Nombre, int Valor, string Idpunto, string Pass)
    {
        Punto.Validar(Idpunto, Pass);
        Datos.Ejecutar("INSERT INTO SRV_IDENTIFICA (MX00_IDCLIENTE, RUT, NOMBRE, VALOR, MX05_ID, FECHA) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
            (long)IdCliente, Rut, Nombre, Valor, long.Parse(Idpunto), DateTime.Now);
        return true;
    }
}

[ServiceContract(Namespace = Ns.Restaurador)]
public interface IRestaurador
{
    [OperationContract(Action = Ns.Restaurador + "/Proceso_Generacion_AU")] string Proceso_Generacion_AU(long Numero_Punto, string Clave_Proceso, long Id_Cliente);
    [OperationContract(Action = Ns.Restaurador + "/Proceso_Confirmacion")] bool Proceso_Confirmacion(long Numero_Punto, string Clave_Proceso, long Id_Cliente);
}

public class Restaurador : IRestaurador
{
    public static string EsquemaCliente;

    /// <summary>Builds the point's client database from the client schema and the client's rows,
    /// zips it for /DescargasClientesAU/&lt;point&gt;/MxBiox_Cliente.zip, returns the file's CRC32.</summary>
    public string Proceso_Generacion_AU(long Numero_Punto, string Clave_Proceso, long Id_Cliente)
    {
        Punto.ValidarProceso(Numero_Punto, Clave_Proceso, Id_Cliente);
        string carpeta = Path.Combine(Datos.Carpeta, "DescargasClientesAU", Numero_Punto.ToString());
        Directory.CreateDirectory(carpeta);
        // The file is named MxBiox_Cliente.mdb, but it is opened through SqliteConnection and
        // filled from the client schema script. So the file, and the zip made from it, hold an
        // SQLite database under the .mdb name, not the Jet/Access format that extension normally
        // marks.
        string mdb = Path.Combine(carpeta, "MxBiox_Cliente.mdb");
        File.Delete(mdb);
        using (var cn = Datos.Abrir(mdb))
        {
            Datos.EjecutarScript(cn, File.ReadAllText(EsquemaCliente));
            using (var cm = new SqliteCommand("ATTACH DATABASE @s AS srv", cn)) { cm.Parameters.AddWithValue("@s", Datos.Archivo); cm.ExecuteNonQuery(); }
            var tablas = TablasCliente(cn).ToDictionary(t => t, t => string.Join(", ", Datos.Columnas(cn, t).Select(c => "[" + c + "]")));
            using (var tr = cn.BeginTransaction())
            {
                foreach (var (tabla, cols) in tablas)
                {
                    using var cm = new SqliteCommand("INSERT INTO main.[" + tabla + "] (" + cols + ") SELECT " + cols + " FROM srv.[" + tabla + "] WHERE MX00_IDCLIENTE=@c", cn, tr);
                    cm.Parameters.AddWithValue("@c", Id_Cliente);
                    cm.ExecuteNonQuery();
                }
                using (var cm = new SqliteCommand("CREATE TABLE MSysPassword (Clave TEXT); INSERT INTO MSysPassword VALUES (@k)", cn, tr))
                {
                    cm.Parameters.AddWithValue("@k", Punto.Config("CLAVE_BD"));
                    cm.ExecuteNonQuery();
                }
                tr.Commit();
            }
            using (var cm = new SqliteCommand("DETACH DATABASE srv", cn)) cm.ExecuteNonQuery();
        }
        SqliteConnection.ClearAllPools();
        string zip = Path.Combine(carpeta, "MxBiox_Cliente.zip");
        File.Delete(zip);
        using (var z = System.IO.Compression.ZipFile.Open(zip, System.IO.Compression.ZipArchiveMode.Create))
            System.IO.Compression.ZipFileExtensions.CreateEntryFromFile(z, mdb, "MxBiox_Cliente.mdb");
        Datos.Ejecutar("UPDATE SRV_PUNTO SET FECHAGENERACION=@p0 WHERE MX05_ID=@p1", DateTime.Now, Numero_Punto);
        return Datos.Crc32(mdb);
    }

    static List<string> TablasCliente(SqliteConnection cn)
    {
        var tablas = new List<string>();
        using var cm = new SqliteCommand("SELECT m.name FROM sqlite_master m WHERE m.type='table' AND m.name NOT LIKE 'sqlite%' AND EXISTS (SELECT 1 FROM pragma_table_info(m.name) WHERE name='MX00_IDCLIENTE')", cn);
        using var dr = cm.ExecuteReader();
        while (dr.Read()) tablas.Add(dr.GetString(0));
        return tablas;
    }

    public bool Proceso_Confirmacion(long Numero_Punto, string Clave_Proceso, long Id_Cliente)
    {
        Punto.ValidarProceso(Numero_Punto, Clave_Proceso, Id_Cliente);
        return Datos.Ejecutar("UPDATE SRV_PUNTO SET FECHACONFIRMACION=@p0 WHERE MX05_ID=@p1", DateTime.Now, Numero_Punto) > 0;
    }
}
