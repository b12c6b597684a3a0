// STAND-IN for the identity/fingerprint component (its COM class AutentiaClass) and the
// identity service behind it: a fingerprint device and a sign-in service, neither of which can
// be had here (no COM, no device). It keeps the named parameters of ParamsInit (1-based) and
// answers Transaccion2("verifica") from its input: the RUT's check digit right gives Erc 0,
// otherwise AR_Datos_Incorrectos. It shows no window and never throws from the called members.
namespace ZalveNor
{
    using System;
    using System.Collections.Generic;

    public class AutentiaClass : Autentia
    {
        private readonly List<string> nombres = new List<string>();
        private readonly Dictionary<int, object> valores = new Dictionary<int, object>();

        public object ParamsInit(object Nombres)
        {
            nombres.Clear();
            valores.Clear();
            foreach (var n in Convert.ToString(Nombres).Split(','))
                nombres.Add(n.Trim());
            return 0;
        }

        public void ParamsSet(object inx, object val)
        {
            try { valores[Convert.ToInt32(inx)] = val; } catch (Exception) { }
        }

        public object ParamsGet(object inx)
        {
            try { return valores.TryGetValue(Convert.ToInt32(inx), out var v) ? v : ""; }
            catch (Exception) { return ""; }
        }

        public void ParamsClear()
        {
            valores.Clear();
        }

        private void Poner(string nombre, object valor)
        {
            int i = nombres.FindIndex(n => string.Equals(n, nombre, StringComparison.OrdinalIgnoreCase));
            if (i >= 0) valores[i + 1] = valor;
        }

        private string Leer(string nombre)
        {
            int i = nombres.FindIndex(n => string.Equals(n, nombre, StringComparison.OrdinalIgnoreCase));
            return i >= 0 ? Convert.ToString(ParamsGet(i + 1)).Trim() : "";
        }

        public object Transaccion2(object idTran)
        {
            try
            {
                if (!string.Equals(Convert.ToString(idTran), "verifica", StringComparison.OrdinalIgnoreCase))
                    return Resultado(_tagVELDELINRESULTADOS.AR_Datos_Incorrectos, "Transaccion desconocida");
                string rut = Leer("Rut"), dv = Leer("DV").ToUpperInvariant();
                if (DigitoVerificador(rut) != dv)
                    return Resultado(_tagVELDELINRESULTADOS.AR_Datos_Incorrectos, "Rut o digito verificador incorrecto");
                Poner("NroAudit", DateTime.Now.ToString("yyyyMMddHHmmss") + rut);
                Poner("oRut", rut);
                Poner("oDV", dv);
                Poner("oNombres", "RUT " + rut + "-" + dv);
                Poner("oApPaterno", "");
                Poner("oApMaterno", "");
                return Resultado(_tagVELDELINRESULTADOS.AR_OK, "Verificado");
            }
            catch (Exception)
            {
                return Resultado(_tagVELDELINRESULTADOS.AR_Datos_Incorrectos, "Datos incorrectos");
            }
        }

        private int Resultado(_tagVELDELINRESULTADOS erc, string descripcion)
        {
            Poner("Erc", ((int)erc).ToString());
            Poner("ErcDesc", descripcion);
            return (int)erc;
        }

        private static string DigitoVerificador(string rut)
        {
            if (!long.TryParse(rut, out long numero) || numero <= 0) return null;
            long suma = 0, factor = 2;
            for (; numero > 0; numero /= 10)
            {
                suma += (numero % 10) * factor;
                factor = factor == 7 ? 2 : factor + 1;
            }
            long d = 11 - suma % 11;
            return d == 11 ? "0" : d == 10 ? "K" : d.ToString();
        }

        // The component's other members need its device or its service.
        public object Version { get => "stand-in"; set { } }
        public object Cliente => null;
        public object Dedos => null;
        public object Operador => null;
        public object DetalleResultado => "";
        public object Pais { get; set; }
        public object MaxIntentos { get; set; }
        public object SecurityLevel { get; set; }
        public object Score => 0;
        public object Aceptar { get; set; }
        public object MaxIdle { get; set; }
        public object nDedosEnrolar { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public bool MostrarFormRechazo { get; set; }
        public object idDedos => null;
        public object Enrolador { get; set; }
        public object Clase { get; set; }
        public object RespTime => 0;
        public object nRuts => 0;
        public object nHuellas => 0;
        public void set_Operador(ref object pVal) => throw new NotSupportedException();
        public object Verificar(object fEnrolar) => throw new NotSupportedException();
        public object Enrolar() => throw new NotSupportedException();
        public object VerificarRut(object Rut, object fEnrolar) => throw new NotSupportedException();
        public object EnrolarRut(object Cliente) => throw new NotSupportedException();
        public object GetOperador(object pDisp) => throw new NotSupportedException();
        public object SetOperador(object pDisp) => throw new NotSupportedException();
        public object GetCliente(object pDisp) => throw new NotSupportedException();
        public object GetDedoUsado(object pDisp) => throw new NotSupportedException();
        public object GetDedoEnrolado(object inx, object pDisp) => throw new NotSupportedException();
        public object WritePatron(int iDedo, string idFile) => throw new NotSupportedException();
        public object WriteWSQ(int iDedo, string idFile) => throw new NotSupportedException();
        public object DigVer(object Rut) => throw new NotSupportedException();
        public object LoadRuts(object Clase) => throw new NotSupportedException();
        public object Autentica(object Clase) => throw new NotSupportedException();
        public object FreeRuts() => throw new NotSupportedException();
        public object WriteBMP(int iDedo, string idFile) => throw new NotSupportedException();
        public object IniciarSesion(object Rut, object fNueva) => throw new NotSupportedException();
        public object TerminarSesion() => throw new NotSupportedException();
        public object Transaccion(object idTran, object Params) => throw new NotSupportedException();
    }
}
