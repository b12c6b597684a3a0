/*
 * Has the same fields and Pack=8 layout as TDedo, without a Guid: BSTRs, VARIANTs, two arrays and
 * a StdPicture interface pointer.
 */
namespace ZalveNor
{
    using System;
    using System.Runtime.InteropServices;
    using stdole;

    [StructLayout(LayoutKind.Sequential, Pack=8)]
    public struct _tagDedo
    {
        [MarshalAs(UnmanagedType.BStr)]
        public string Dedo;
        /// <summary>
        /// Enrolador and Score are VARIANTs, so their runtime type depends on what the other side
        /// stores.
        /// </summary>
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
