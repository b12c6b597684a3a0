/*
 * Pairs a BSTR id with a VARIANT value in a sequential Pack=8 struct for COM. _tagTranParam is the
 * same pair.
 */
namespace ZalveNor
{
    using System;
    using System.Runtime.InteropServices;

    [StructLayout(LayoutKind.Sequential, Pack=8), Guid("F1503B1A-5D9C-48FF-8E12-33EDBB2154F8")]
    public struct TTranParam
    {
        [MarshalAs(UnmanagedType.BStr)]
        public string id;
        [MarshalAs(UnmanagedType.Struct)]
        public object val;
    }
}
