/*
 * Names seventeen result codes in three numeric bands: 0–7, then 101–102 (AR_Enrolado's 0x66 is
 * 102), then 0xc9–0xcf, which is 201–207. An integer outside these has no name.
 */
namespace ZalveNor
{
    public enum _tagVELDELINRESULTADOS
    {
        AR_BaseDatos_No_Accesable = 2,
        AR_Datos_Incorrectos = 0xc9,
        AR_Demasiados_Intentos = 0xcc,
        AR_Enrolado = 0x66,
        AR_Imagen_Mala_Calidad = 0xcd,
        AR_Operacion_Abandonada = 5,
        AR_OK = 0,
        AR_Rechazado = 1,
        AR_Rechazado_por_Sensor = 0xcf,
        AR_Rut_Ya_Existe = 0xcb,
        AR_Rut_No_Existe = 0xca,
        AR_Rut_sin_Huellas = 0xce,
        AR_Sensor_No_Accesable = 3,
        AR_Sensor_No_Registrado = 7,
        AR_TimeOut = 4,
        AR_Verificado = 101,
        AR_Version_Incompatible = 6
    }
}
