/*
 * Numbers ten named values from 0 to 9. The AD_Izquierdo members take 0–4 and the AD_Derecho
 * members take 5–9, and they are listed by name rather than by value.
 */
namespace ZalveNor
{
    public enum _tagVELDELINDEDOS
    {
        AD_Derecho_Anular = 8,
        AD_Derecho_Indice = 6,
        AD_Derecho_Medio = 7,
        AD_Derecho_Menique = 9,
        AD_Derecho_Pulgar = 5,
        AD_Izquierdo_Anular = 1,
        AD_Izquierdo_Indice = 3,
        AD_Izquierdo_Medio = 2,
        AD_Izquierdo_Menique = 0,
        AD_Izquierdo_Pulgar = 4
    }
}
