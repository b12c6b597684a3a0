// STAND-IN for BioSign's central server, which cannot be had: ASP.NET Core with SoapCore,
// answering the .asmx paths and SOAP actions the client proxies call (paths without regard to
// case), plus the plain downloads. Usage: BioSignServer <port> [data folder]
// It listens on 127.0.0.1 only and keeps its data in <data folder>/servidor.db (made from the
// client schema and Semilla.sql on the first start).
using SoapCore;

public static class Program
{
    public static void Main(string[] args)
    {
        int puerto = args.Length > 0 ? int.Parse(args[0]) : 8080;
        string carpeta = Path.GetFullPath(args.Length > 1 ? args[1] : "datos");
        string raiz = AppContext.BaseDirectory;
        Restaurador.EsquemaCliente = Path.Combine(raiz, "MxBiox_Cliente.sql");
        Datos.Iniciar(carpeta, Restaurador.EsquemaCliente, Path.Combine(raiz, "Semilla.sql"));

        var builder = WebApplication.CreateBuilder();
        builder.Logging.ClearProviders();
        builder.WebHost.UseUrls("http://127.0.0.1:" + puerto);
        builder.Services.AddSoapCore();
        builder.Services.AddSingleton<IVersionador, Versionador>();
        builder.Services.AddSingleton<IValidadoresFecha, ValidadoresFecha>();
        builder.Services.AddSingleton<ILimpiezaBD, LimpiezaBD>();
        builder.Services.AddSingleton<ILogFile, LogFile>();
        builder.Services.AddSingleton<IBorraRegistros, BorraRegistros>();
        builder.Services.AddSingleton<IPersonal, Personal>();
        builder.Services.AddSingleton<IBiox40, Biox40>();
        builder.Services.AddSingleton<IBiox30, Biox30>();
        builder.Services.AddSingleton<IBiox20, Biox20>();
        builder.Services.AddSingleton<IRestaurador, Restaurador>();
        var app = builder.Build();

        Publicar<IVersionador>(app, "/WebService/MxWs_Versionador_20.asmx");
        Publicar<IValidadoresFecha>(app, "/WebService/MxWs_ValidadoresFecha.asmx");
        Publicar<ILimpiezaBD>(app, "/webservice/MxWs_LimpiezaBD.asmx");
        Publicar<ILogFile>(app, "/WebService/MxWs_LogFile.asmx");
        Publicar<IBorraRegistros>(app, "/WebService/MxWs_BorraRegistros.asmx");
        Publicar<IPersonal>(app, "/webservice/MxWs_Personal.asmx");
        Publicar<IBiox40>(app, "/webservice/wsMxBiox_40.asmx");
        Publicar<IBiox30>(app, "/webservice/wsMxBiox_30.asmx");
        Publicar<IBiox20>(app, "/WebService/wsMxBiox_20.asmx");
        Publicar<IRestaurador>(app, "/Webservice/MXWs_RestauradorBaseCliente.asmx");

        app.MapGet("/DescargasClientesAU/{punto}/MxBiox_Cliente.zip", (string punto) =>
        {
            string zip = Path.Combine(carpeta, "DescargasClientesAU", punto, "MxBiox_Cliente.zip");
            return File.Exists(zip) ? Results.File(zip, "application/zip") : Results.NotFound();
        });
        app.MapGet("/Versiones/{version}/biosign.zip", (string version) =>
        {
            var paquete = Actualizacion.Paquete(version, Path.Combine(raiz, "Actualizacion"), carpeta);
            return paquete == null ? Results.NotFound() : Results.File(paquete, "application/zip");
        });
        app.Run();
    }

    static void Publicar<TContrato>(WebApplication app, string ruta)
    {
        ((IApplicationBuilder)app).UseSoapEndpoint<TContrato>(opt =>
        {
            opt.Path = ruta;
            opt.EncoderOptions = new[] { new SoapEncoderOptions { MessageVersion = System.ServiceModel.Channels.MessageVersion.Soap11 } };
            opt.SoapSerializer = SoapSerializer.XmlSerializer;
            opt.CaseInsensitivePath = true;
        });
    }
}
