/*
 * Declares a sequential struct of BSTR strings, VARIANT values, two arrays and a StdPicture
 * interface pointer for COM, with a Guid. _tagDedo matches it field for field.
 */
namespace ZalveNor
{
    using System;
    using System.Runtime.InteropServices;
    using stdole;

    /// <summary>
    /// Pack=8 rather than 4 lets the VARIANT fields keep 8-byte alignment.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack=8), Guid("A09903CB-CB4D-4804-893B-E8B0580F3AB9")]
    public struct TDedo
    {
        [MarshalAs(UnmanagedType.BStr)]
        public string Dedo;
        [MarshalAs(UnmanagedType.Struct)]
        public object Enrolador;
        [MarshalAs(UnmanagedType.BStr)]
        public string TipoEnrola;
        [MarshalAs(UnmanagedType.BStr)]
        public string Fecha;
        public Array Patron;
        public Array wsq;
        [MarshalAs(UnmanagedType.Struct)]
        public object Score;
        [MarshalAs(UnmanagedType.Interface)]
        public StdPicture Huella;
    }
}
