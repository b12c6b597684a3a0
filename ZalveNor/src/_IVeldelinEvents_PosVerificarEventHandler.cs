/*
 * Matches _IVeldelinEvents.PosVerificar, with no arguments or result; hidden from COM.
 */
namespace ZalveNor
{
    using System.Runtime.InteropServices;

    [ComVisible(false)]
    public delegate void _IVeldelinEvents_PosVerificarEventHandler();
}
