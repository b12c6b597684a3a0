/*
 * Declares a sequential struct of eight BSTR strings and two ints, marked with a Guid for COM
 * marshalling. _tagCliente holds the same fields.
 */
namespace ZalveNor
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Fields sit in declared order: on 64-bit, eight 8-byte BSTR pointers then two ints make 72
    /// bytes.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Pack=4), Guid("246DA7F2-3490-4998-883E-19D1A2A0B394")]
    public struct TCliente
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
