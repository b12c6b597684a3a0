/*
 * Lays out eight BSTR strings then two ints sequentially with Pack=4. The fields are the same as
 * TCliente's, but there is no Guid.
 */
namespace ZalveNor
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// On 32-bit, eight 4-byte pointers plus two 4-byte ints make 40 bytes, with no padding.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack=4)]
    public struct _tagCliente
    {
        [MarshalAs(UnmanagedType.BStr)]
        public string Pais;
        [MarshalAs(UnmanagedType.BStr)]
        public string Rut;
        [MarshalAs(UnmanagedType.BStr)]
        public string Nombre;
        [MarshalAs(UnmanagedType.BStr)]
        public string FechaNacimiento;
        [MarshalAs(UnmanagedType.BStr)]
        public string Sexo;
        [MarshalAs(UnmanagedType.BStr)]
        public string Institucion;
        [MarshalAs(UnmanagedType.BStr)]
        public string Origen;
        [MarshalAs(UnmanagedType.BStr)]
        public string Vigente;
        public int iDedoUsado;
        public int nDedosEnrolados;
    }
}
