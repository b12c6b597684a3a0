/*
 * Declares a dual COM interface that a COM object implements and managed code calls into. Most
 * members pass values as VARIANTs (object with UnmanagedType.Struct); a few pass BSTRs, ints, a
 * bool or IDispatch pointers. A call reaches a member in one of two ways: through the vtable,
 * where the slot follows declaration order, or through IDispatch, where the member is found by its
 * DispId. Both the member order and the ids must therefore stay as written. Properties use ids 0
 * to 22 and methods use 0x64 to 0x7b. DefaultMember names Version, which holds DispId 0, the id
 * IDispatch treats as the default value.
 */
namespace ZalveNor
{
    using System;
    using System.Reflection;
    using System.Runtime.InteropServices;

    /// <summary>
    /// A ComImport interface with no InterfaceType attribute is treated as dual, matching FDual.
    /// Its vtable slots follow those of IUnknown and IDispatch, in the order the members and
    /// accessors below are written.
    /// </summary>
    [ComImport, Guid("2D3055A7-0BC4-47E9-B62B-DEBED98358BA"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), DefaultMember("Version")]
    public interface IVeldelin
    {
        [DispId(0)]
        object Version { [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(1)]
        object Cliente { [return: MarshalAs(UnmanagedType.IDispatch)] get; }
        /// <summary>
        /// DispId 2 is unused between Cliente and Dedos. Renumbering to close the gap would change
        /// what every late-bound call to the later ids reaches.
        /// </summary>
        [DispId(3)]
        object Dedos { [return: MarshalAs(UnmanagedType.Struct)] get; }
        [DispId(4)]
        object Operador { [return: MarshalAs(UnmanagedType.Struct)] get; }
        [DispId(5)]
        object DetalleResultado { [return: MarshalAs(UnmanagedType.Struct)] get; }
        [DispId(6)]
        object Pais { [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(7)]
        object MaxIntentos { [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(8)]
        object SecurityLevel { [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(9)]
        object Score { [return: MarshalAs(UnmanagedType.Struct)] get; }
        [DispId(10)]
        object Aceptar { [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(11)]
        object MaxIdle { [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(12)]
        object nDedosEnrolar { [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(14)]
        int Width { get; [param: In] set; }
        [DispId(15)]
        int Height { get; [param: In] set; }
        /// <summary>
        /// In a COM interface a bool marshals by default as VARIANT_BOOL, so true crosses as -1,
        /// not 1.
        /// </summary>
        [DispId(16)]
        bool MostrarFormRechazo { get; [param: In] set; }
        [DispId(17)]
        object idDedos { [return: MarshalAs(UnmanagedType.Struct)] get; }
        [DispId(18)]
        object Enrolador { [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(19)]
        object Clase { [return: MarshalAs(UnmanagedType.Struct)] get; [param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(20)]
        object RespTime { [return: MarshalAs(UnmanagedType.Struct)] get; }
        [DispId(21)]
        object nRuts { [return: MarshalAs(UnmanagedType.Struct)] get; }
        [DispId(22)]
        object nHuellas { [return: MarshalAs(UnmanagedType.Struct)] get; }
        /// <summary>
        /// Operador's write is a separate method that shares DispId 4 because the value is passed
        /// by reference with [In, Out]. Callers write set_Operador(ref v), and v is marshalled back
        /// on return. FNonBrowsable hides it from type browsers. Its vtable slot sits after
        /// nHuellas, so moving it shifts every later call.
        /// </summary>
        [DispId(4), TypeLibFunc(TypeLibFuncFlags.FNonBrowsable)]
        void set_Operador([In, Out, MarshalAs(UnmanagedType.Struct)] ref object pVal);
        [DispId(0x64)]
        object Verificar([MarshalAs(UnmanagedType.Struct), In] object fEnrolar);
        [DispId(0x65)]
        object Enrolar();
        /// <summary>
        /// VerificarRut is 0x6d (109) but is declared right after Enrolar (0x65). Dispatch calls
        /// use the id and vtable calls use this position, so neither can be reordered to tidy the
        /// sequence.
        /// </summary>
        [DispId(0x6d)]
        object VerificarRut([MarshalAs(UnmanagedType.Struct), In] object Rut, [MarshalAs(UnmanagedType.Struct), In] object fEnrolar);
        [DispId(0x6f)]
        object EnrolarRut([MarshalAs(UnmanagedType.Struct), In] object Cliente);
        [DispId(0x66)]
        object GetOperador([MarshalAs(UnmanagedType.IDispatch), In] object pDisp);
        [DispId(0x67)]
        object SetOperador([MarshalAs(UnmanagedType.IDispatch), In] object pDisp);
        [DispId(0x68)]
        object GetCliente([MarshalAs(UnmanagedType.IDispatch), In] object pDisp);
        [DispId(0x69)]
        object GetDedoUsado([MarshalAs(UnmanagedType.IDispatch), In] object pDisp);
        [DispId(0x6a)]
        object GetDedoEnrolado([MarshalAs(UnmanagedType.Struct), In] object inx, [MarshalAs(UnmanagedType.IDispatch), In] object pDisp);
        [DispId(0x6b)]
        object WritePatron([In] int iDedo, [MarshalAs(UnmanagedType.BStr), In] string idFile);
        [DispId(0x6c)]
        object WriteWSQ([In] int iDedo, [MarshalAs(UnmanagedType.BStr), In] string idFile);
        [DispId(0x6e)]
        object DigVer([MarshalAs(UnmanagedType.Struct), In] object Rut);
        [DispId(0x70)]
        object LoadRuts([MarshalAs(UnmanagedType.Struct), In] object Clase);
        [DispId(0x71)]
        object Autentica([MarshalAs(UnmanagedType.Struct), In] object Clase);
        [DispId(0x72)]
        object FreeRuts();
        [DispId(0x73)]
        object WriteBMP([In] int iDedo, [MarshalAs(UnmanagedType.BStr), In] string idFile);
        [DispId(0x74)]
        object IniciarSesion([MarshalAs(UnmanagedType.Struct), In] object Rut, [MarshalAs(UnmanagedType.Struct), In] object fNueva);
        [DispId(0x75)]
        object TerminarSesion();
        [DispId(0x76)]
        object Transaccion([MarshalAs(UnmanagedType.Struct), In] object idTran, [MarshalAs(UnmanagedType.Struct), In] object Params);
        [DispId(0x77)]
        object Transaccion2([MarshalAs(UnmanagedType.Struct), In] object idTran);
        [DispId(0x78)]
        object ParamsInit([MarshalAs(UnmanagedType.Struct), In] object Nombres);
        /// <summary>
        /// ParamsSet and ParamsClear return void, so the only failure signal is the HRESULT.
        /// Because PreserveSig is not set, the runtime throws that HRESULT as a COMException.
        /// </summary>
        [DispId(0x79)]
        void ParamsSet([MarshalAs(UnmanagedType.Struct), In] object inx, [MarshalAs(UnmanagedType.Struct), In] object val);
        [DispId(0x7a)]
        object ParamsGet([MarshalAs(UnmanagedType.Struct), In] object inx);
        [DispId(0x7b)]
        void ParamsClear();
    }
}
