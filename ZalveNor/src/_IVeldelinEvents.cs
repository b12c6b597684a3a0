/*
 * Declares a dispatch-only COM event interface with four parameterless notifications. Calls reach
 * each member by its DispId, so the ids matter but the declaration order does not.
 */
namespace ZalveNor
{
    using System;
    using System.Runtime.InteropServices;

    [ComImport, Guid("354C8478-1726-449F-96CF-3041D4954611"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface _IVeldelinEvents
    {
        [DispId(4), PreserveSig]
        void PosVerificar();
        [DispId(3), PreserveSig]
        void PreVerificar();
        [DispId(2), PreserveSig]
        void SensorConectado();
        [DispId(1), PreserveSig]
        void SensorDesconectado();
    }
}
