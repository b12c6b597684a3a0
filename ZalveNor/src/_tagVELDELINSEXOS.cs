/*
 * Defines three named values, 0 to 2. AS_Desconocido is 0, so it is the value any unset field of
 * this type holds.
 */
namespace ZalveNor
{
    public enum _tagVELDELINSEXOS
    {
        AS_Desconocido = 0,
        AS_Femenino = 2,
        AS_Masculino = 1
    }
}
