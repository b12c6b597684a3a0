/*
 * Declares a sequential struct of four BSTR strings for COM marshalling, with a Guid. _tagOperador
 * has the same fields.
 */
namespace ZalveNor
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("C72065C4-641B-499A-AD47-77992492D966"), StructLayout(LayoutKind.Sequential, Pack=4)]
    public struct TOperador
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
