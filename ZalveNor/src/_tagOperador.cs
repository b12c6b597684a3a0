/*
 * Holds four BSTR strings in sequential order, matching TOperador but without a Guid. Every field
 * is a pointer, so Pack=4 adds no padding on 32-bit.
 */
namespace ZalveNor
{
    using System.Runtime.InteropServices;

    [StructLayout(LayoutKind.Sequential, Pack=4)]
    public struct _tagOperador
    {
        [MarshalAs(UnmanagedType.BStr)]
        public string Institucion;
        [MarshalAs(UnmanagedType.BStr)]
        public string Estacion;
        [MarshalAs(UnmanagedType.BStr)]
        public string RutOperador;
        [MarshalAs(UnmanagedType.BStr)]
        public string Tecnologia;
    }
}
