/*
 * A COM interface adding no members to IVeldelin; new Autentia() creates an AutentiaClass.
 */
namespace ZalveNor
{
    using System.Runtime.InteropServices;

    [ComImport, Guid("2D3055A7-0BC4-47E9-B62B-DEBED98358BA"), CoClass(typeof(AutentiaClass))]
    public interface Autentia : IVeldelin
    {
    }
}
