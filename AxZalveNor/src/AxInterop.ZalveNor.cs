/*
 * Hosts a COM ActiveX control, identified by one class ID, as a Windows Forms control by deriving
 * from AxHost, and turns its COM events into .NET events. After the base class creates the COM
 * instance, AttachInterfaces casts it to ZalveNor.IVeldelin and stores it in ocx. CreateSink then
 * links an AxVeldelinEventMulticaster to the control's event interface through a connection point
 * cookie, which DetachSink later disconnects. Every property and method checks ocx first and
 * throws InvalidActiveXStateException while it is null; otherwise it passes the call straight to
 * the COM object. COM event calls land on the multicaster, which calls back into the wrapper's
 * Raise methods to fire the matching .NET events.
 */
namespace AxZalveNor {
    using System;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// DefaultProperty and DefaultEvent only steer the Windows Forms designer: Version is
    /// preselected in the Properties window, and double-clicking the control creates a
    /// SensorDesconectado handler. The class ID here must equal the string passed to the base
    /// constructor.
    /// </summary>
    [DefaultProperty("Version")]
    [DefaultEvent("SensorDesconectado")]
    [ClsidAttribute("{592b9d7e-51c9-401f-a03c-4de61ff7008d}")]
    [DesignTimeVisible(true)]
    public class AxVeldelin : AxHost {
        
        /// <summary>
        /// Stays null until AttachInterfaces casts the created COM object successfully. Every
        /// member below tests it before touching the COM side.
        /// </summary>
        private ZalveNor.IVeldelin ocx;
        
        /// <summary>
        /// Holds the sink object that receives COM event calls, so it stays referenced for as long
        /// as the connection is live.
        /// </summary>
        private AxVeldelinEventMulticaster eventMulticaster;
        
        /// <summary>
        /// Represents the event connection made in CreateSink and ended in DetachSink. It stays
        /// null if CreateSink failed before it was assigned.
        /// </summary>
        private AxHost.ConnectionPointCookie cookie;
        
        /// <summary>
        /// AxHost creates the COM object from this class ID string. Keep it identical to the
        /// ClsidAttribute value above.
        /// </summary>
        public AxVeldelin() : 
                base("592b9d7e-51c9-401f-a03c-4de61ff7008d") {
        }
        
        /// <summary>
        /// Control already defines Width, so the COM object's own Width is exposed under this name.
        /// Setting it changes the COM property, not the size of the host window. Hidden
        /// serialization keeps the designer from writing its value into form code.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(14)]
        public virtual int CtlWidth {
            get {
                // Before the base class has created and attached the COM object, ocx is null.
                // Throwing with the member name and access kind gives a specific error instead of
                // a NullReferenceException. Every member below repeats this guard.
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CtlWidth", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Width;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CtlWidth", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Width = value;
            }
        }
        
        /// <summary>
        /// Same pattern as CtlWidth, for the COM object's Height property, which would otherwise
        /// clash with Control.Height.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(15)]
        public virtual int CtlHeight {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CtlHeight", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Height;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("CtlHeight", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Height = value;
            }
        }

        /// <summary>
        /// DispId 0 is the COM automation default member. The value travels as a VARIANT, so
        /// callers must cast the returned object themselves.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(0)]
        public virtual object Version {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Version", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Version;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Version", AxHost.ActiveXInvokeKind.PropertySet);
                }
                // Any object is accepted here. Conversion or rejection of the value happens only
                // inside the COM object.
                this.ocx.Version = value;
            }
        }
        
        /// <summary>
        /// Read-only: only a getter is forwarded. Browsable(false) hides it from the Properties
        /// window, and every read makes a fresh COM call because nothing is cached.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(1)]
        [BrowsableAttribute(false)]
        public virtual object Cliente {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Cliente", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Cliente;
            }
        }
        
        /// <summary>
        /// Read-only VARIANT from the COM object, fetched anew on each access and hidden from the
        /// Properties window.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(5)]
        [BrowsableAttribute(false)]
        public virtual object DetalleResultado {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("DetalleResultado", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.DetalleResultado;
            }
        }
        
        /// <summary>
        /// Read-only and hidden from the Properties window. The returned object is whatever the COM
        /// side puts in the VARIANT.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(3)]
        [BrowsableAttribute(false)]
        public virtual object Dedos {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Dedos", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Dedos;
            }
        }
        
        /// <summary>
        /// Read/write and still listed in the Properties window, because there is no
        /// Browsable(false). Hidden serialization means a value set in the designer is not written
        /// into form code, so it must be set at run time.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(6)]
        public virtual object Pais {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Pais", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Pais;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Pais", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Pais = value;
            }
        }
        
        /// <summary>
        /// Read/write VARIANT with no range check on this side. Whatever value is assigned goes to
        /// the COM object unchanged.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(7)]
        public virtual object MaxIntentos {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MaxIntentos", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MaxIntentos;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MaxIntentos", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MaxIntentos = value;
            }
        }
        
        /// <summary>
        /// Like MaxIntentos: visible in the Properties window, not serialized, and passed through
        /// without validation.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(11)]
        public virtual object MaxIdle {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MaxIdle", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MaxIdle;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MaxIdle", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MaxIdle = value;
            }
        }
        
        /// <summary>
        /// Read/write but hidden from the Properties window, so it can only be set from code.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(8)]
        [BrowsableAttribute(false)]
        public virtual object SecurityLevel {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SecurityLevel", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.SecurityLevel;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("SecurityLevel", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.SecurityLevel = value;
            }
        }
        
        /// <summary>
        /// SCORE DE LA VERIFICACION
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(9)]
        [BrowsableAttribute(false)]
        public virtual object Score {
            // Getter only. Each read asks the COM object for its current value.
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Score", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Score;
            }
        }
        
        /// <summary>
        /// Read/write and hidden from the Properties window. Both directions pass the VARIANT
        /// through untouched.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(10)]
        [BrowsableAttribute(false)]
        public virtual object Aceptar {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Aceptar", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Aceptar;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Aceptar", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Aceptar = value;
            }
        }
        
        /// <summary>
        /// Read/write and visible in the Properties window. The object value goes to the COM side
        /// without any check here.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(12)]
        public virtual object nDedosEnrolar {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("nDedosEnrolar", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.nDedosEnrolar;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("nDedosEnrolar", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.nDedosEnrolar = value;
            }
        }
        
        /// <summary>
        /// Unlike most members, this one is typed bool rather than object, so the value is
        /// marshaled as a COM boolean instead of a VARIANT.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(16)]
        public virtual bool MostrarFormRechazo {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MostrarFormRechazo", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.MostrarFormRechazo;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("MostrarFormRechazo", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.MostrarFormRechazo = value;
            }
        }
        
        /// <summary>
        /// Read-only and hidden from the Properties window. Each access goes to the COM object.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(17)]
        [BrowsableAttribute(false)]
        public virtual object idDedos {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("idDedos", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.idDedos;
            }
        }
        
        /// <summary>
        /// Read/write and hidden from the Properties window. It works the same way as Clase below.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(18)]
        [BrowsableAttribute(false)]
        public virtual object Enrolador {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Enrolador", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Enrolador;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Enrolador", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Enrolador = value;
            }
        }
        
        /// <summary>
        /// Read/write VARIANT, hidden from the Properties window and not serialized by the
        /// designer.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(19)]
        [BrowsableAttribute(false)]
        public virtual object Clase {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Clase", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Clase;
            }
            set {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("Clase", AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Clase = value;
            }
        }
        
        /// <summary>
        /// Read-only. The value comes from the COM object at the moment it is read.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(20)]
        [BrowsableAttribute(false)]
        public virtual object RespTime {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("RespTime", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.RespTime;
            }
        }
        
        /// <summary>
        /// Read-only count-style property hidden from the Properties window. Its value is whatever
        /// the COM object reports on each read.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(21)]
        [BrowsableAttribute(false)]
        public virtual object nRuts {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("nRuts", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.nRuts;
            }
        }
        
        /// <summary>
        /// Read-only and hidden, and it works the same way as nRuts.
        /// </summary>
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        [DispId(22)]
        [BrowsableAttribute(false)]
        public virtual object nHuellas {
            get {
                if ((this.ocx == null)) {
                    throw new AxHost.InvalidActiveXStateException("nHuellas", AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.nHuellas;
            }
        }
        
        /// <summary>
        /// These four events are raised only through the internal Raise methods below, which the
        /// multicaster calls when the COM control fires the matching event.
        /// </summary>
        public event System.EventHandler PosVerificar;
        
        public event System.EventHandler PreVerificar;
        
        public event System.EventHandler SensorConectado;
        
        public event System.EventHandler SensorDesconectado;
        
        /// <summary>
        /// Limpia parámetros previos
        /// </summary>
        public virtual void ParamsClear() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("ParamsClear", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            // Passes the call straight to the COM object and returns nothing. Any COM error
            // surfaces as an exception from this call.
            this.ocx.ParamsClear();
        }
        
        /// <summary>
        /// inx is passed as an object, so its type and range are checked only by the COM object.
        /// </summary>
        public virtual object ParamsGet(object inx) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("ParamsGet", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.ParamsGet(inx);
        }
        
        /// <summary>
        /// Both the key and the value go through as VARIANTs with no conversion on this side.
        /// </summary>
        public virtual void ParamsSet(object inx, object val) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("ParamsSet", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.ParamsSet(inx, val);
        }
        
        /// <summary>
        /// The result is returned as an untyped object for the caller to cast.
        /// </summary>
        public virtual object ParamsInit(object nombres) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("ParamsInit", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.ParamsInit(nombres);
        }
        
        /// <summary>
        /// Single-argument variant of Transaccion below. Both return the COM result unchanged.
        /// </summary>
        public virtual object Transaccion2(object idTran) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("Transaccion2", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.Transaccion2(idTran);
        }
        
        public virtual object Transaccion(object idTran, object @params) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("Transaccion", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.Transaccion(idTran, @params);
        }
        
        /// <summary>
        /// Returns the COM object's result as-is. The wrapper does not track whether IniciarSesion
        /// was called first.
        /// </summary>
        public virtual object TerminarSesion() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("TerminarSesion", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.TerminarSesion();
        }
        
        /// <summary>
        /// Both arguments are passed through untyped, and the COM result comes back as an object.
        /// </summary>
        public virtual object IniciarSesion(object rut, object fNueva) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("IniciarSesion", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.IniciarSesion(rut, fNueva);
        }
        
        /// <summary>
        ///Función que permite escribir el BMP a un archivo.
        /// </summary>
        public virtual object WriteBMP(int iDedo, string idFile) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("WriteBMP", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.WriteBMP(iDedo, idFile);
        }
        
        /// <summary>
        /// Returns whatever the COM method yields. No state is kept in the wrapper between this and
        /// LoadRuts.
        /// </summary>
        public virtual object FreeRuts() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("FreeRuts", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.FreeRuts();
        }
        
        /// <summary>
        /// clase is forwarded as-is, and the result is returned untyped.
        /// </summary>
        public virtual object Autentica(object clase) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("Autentica", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.Autentica(clase);
        }
        
        /// <summary>
        /// Forwards clase to the COM object and returns its result as an object.
        /// </summary>
        public virtual object LoadRuts(object clase) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("LoadRuts", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.LoadRuts(clase);
        }
        
        /// <summary>
        /// Función que entrega el dígito verificador de un Rut
        /// </summary>
        public virtual object DigVer(object rut) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("DigVer", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.DigVer(rut);
        }
        
        /// <summary>
        /// Same argument shape as WriteBMP: an int index and a string file name passed through
        /// directly.
        /// </summary>
        public virtual object WriteWSQ(int iDedo, string idFile) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("WriteWSQ", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.WriteWSQ(iDedo, idFile);
        }
        
        /// <summary>
        /// Same argument shape as WriteBMP and WriteWSQ.
        /// </summary>
        public virtual object WritePatron(int iDedo, string idFile) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("WritePatron", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.WritePatron(iDedo, idFile);
        }
        
        /// <summary>
        /// Both arguments pass through unchanged, including pDisp, whatever object the caller
        /// supplies.
        /// </summary>
        public virtual object GetDedoEnrolado(object inx, object pDisp) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("GetDedoEnrolado", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetDedoEnrolado(inx, pDisp);
        }
        
        /// <summary>
        /// pDisp goes through unchanged, and the result is returned as an object.
        /// </summary>
        public virtual object GetDedoUsado(object pDisp) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("GetDedoUsado", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetDedoUsado(pDisp);
        }
        
        /// <summary>
        /// Forwards pDisp and returns the COM result untyped.
        /// </summary>
        public virtual object GetCliente(object pDisp) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("GetCliente", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetCliente(pDisp);
        }
        
        /// <summary>
        /// Passes pDisp to the COM object. The wrapper keeps no copy of it.
        /// </summary>
        public virtual object SetOperador(object pDisp) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("SetOperador", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.SetOperador(pDisp);
        }
        
        /// <summary>
        /// Forwards pDisp and returns the COM result as an object.
        /// </summary>
        public virtual object GetOperador(object pDisp) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("GetOperador", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.GetOperador(pDisp);
        }
        
        /// <summary>
        /// cliente is passed through as a VARIANT, and the COM result is returned unchanged.
        /// </summary>
        public virtual object EnrolarRut(object cliente) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("EnrolarRut", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.EnrolarRut(cliente);
        }
        
        /// <summary>
        /// Forwards both arguments unchanged and returns the COM result.
        /// </summary>
        public virtual object VerificarRut(object rut, object fEnrolar) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("VerificarRut", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.VerificarRut(rut, fEnrolar);
        }
        
        /// <summary>
        /// No arguments. Returns the COM object's result as an untyped object.
        /// </summary>
        public virtual object Enrolar() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("Enrolar", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.Enrolar();
        }
        
        /// <summary>
        /// fEnrolar passes through untyped, and the result comes back as an object.
        /// </summary>
        public virtual object Verificar(object fEnrolar) {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("Verificar", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.Verificar(fEnrolar);
        }
        
        /// <summary>
        /// The COM interface has an Operador property, but this wrapper exposes only its getter, as
        /// a method. There is no matching setter here.
        /// </summary>
        public virtual object get_Operador() {
            if ((this.ocx == null)) {
                throw new AxHost.InvalidActiveXStateException("get_Operador", AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            return this.ocx.Operador;
        }
        
        /// <summary>
        /// Runs after AttachInterfaces, because it needs ocx as the event source. If ocx is null or
        /// the control has no matching connection point, the exception is swallowed, no cookie is
        /// stored, and the four events never fire.
        /// </summary>
        protected override void CreateSink() {
            try {
                // The multicaster is created first, so the connection point has a live sink object
                // to call into.
                this.eventMulticaster = new AxVeldelinEventMulticaster(this);
                // Subscribes the multicaster to the control's _IVeldelinEvents interface. The
                // returned cookie is kept so the subscription can be ended later.
                this.cookie = new AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(ZalveNor._IVeldelinEvents));
            }
            catch (System.Exception ) {
            }
        }
        
        /// <summary>
        /// Any exception from disconnecting is caught and ignored, including the case where
        /// CreateSink never stored a cookie.
        /// </summary>
        protected override void DetachSink() {
            try {
                this.cookie.Disconnect();
            }
            catch (System.Exception ) {
            }
        }
        
        /// <summary>
        /// The AxHost base calls this after creating the COM instance. Every other member depends
        /// on the ocx it sets.
        /// </summary>
        protected override void AttachInterfaces() {
            try {
                // The explicit cast throws if the object does not implement IVeldelin. That
                // exception is caught, ocx stays null, and every member then throws
                // InvalidActiveXStateException.
                this.ocx = ((ZalveNor.IVeldelin)(this.GetOcx()));
            }
            catch (System.Exception ) {
            }
        }
        
        /// <summary>
        /// The null check skips the call when no handler is subscribed. Each of these four methods
        /// follows the same pattern for its own event.
        /// </summary>
        internal void RaiseOnPosVerificar(object sender, System.EventArgs e) {
            if ((this.PosVerificar != null)) {
                this.PosVerificar(sender, e);
            }
        }
        
        internal void RaiseOnPreVerificar(object sender, System.EventArgs e) {
            if ((this.PreVerificar != null)) {
                this.PreVerificar(sender, e);
            }
        }
        
        internal void RaiseOnSensorConectado(object sender, System.EventArgs e) {
            if ((this.SensorConectado != null)) {
                this.SensorConectado(sender, e);
            }
        }
        
        internal void RaiseOnSensorDesconectado(object sender, System.EventArgs e) {
            if ((this.SensorDesconectado != null)) {
                this.SensorDesconectado(sender, e);
            }
        }
    }
    
    /// <summary>
    /// Receives the COM control's event calls through the connection point made in CreateSink. It
    /// forwards each one to the owning wrapper.
    /// </summary>
    public class AxVeldelinEventMulticaster : ZalveNor._IVeldelinEvents {
        /// <summary>
        /// The owning wrapper. It is set once in the constructor and used as the sender for every
        /// event.
        /// </summary>
        private AxVeldelin parent;
        
        public AxVeldelinEventMulticaster(AxVeldelin parent) {
            this.parent = parent;
        }
        
        /// <summary>
        /// A new, empty EventArgs is made for each call. The sender is the wrapper, not the
        /// multicaster, so handlers see the control they subscribed on.
        /// </summary>
        public virtual void PosVerificar() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnPosVerificar(parent, e);
        }
        
        /// <summary>
        /// Same forwarding as PosVerificar, for the PreVerificar event.
        /// </summary>
        public virtual void PreVerificar() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnPreVerificar(parent, e);
        }
        
        /// <summary>
        /// Forwards the COM SensorConectado call to the wrapper's event, with the wrapper as
        /// sender.
        /// </summary>
        public virtual void SensorConectado() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnSensorConectado(parent, e);
        }
        
        /// <summary>
        /// Forwards the COM SensorDesconectado call. This is the designer's default event for the
        /// control.
        /// </summary>
        public virtual void SensorDesconectado() {
            System.EventArgs e = new System.EventArgs();
            this.parent.RaiseOnSensorDesconectado(parent, e);
        }
    }
}
