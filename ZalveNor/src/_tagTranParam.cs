/*
 * Holds the same BSTR id and VARIANT val pair as TTranParam, without a Guid.
 */
namespace ZalveNor
{
    using System.Runtime.InteropServices;

    [StructLayout(LayoutKind.Sequential, Pack=8)]
    public struct _tagTranParam
    {
        [MarshalAs(UnmanagedType.BStr)]
        public string id;
        [MarshalAs(UnmanagedType.Struct)]
        public object val;
    }
}
