/*
 * Wraps a COM ActiveX control so it can be hosted on a Windows Forms surface, forwarding typed
 * properties and methods to it and turning its COM callbacks into .NET events. AxHost creates the
 * control from its class id, then AttachInterfaces casts the live instance into the ocx field,
 * which every property and method checks before forwarding; while ocx is null, each one throws
 * InvalidActiveXStateException instead. CreateSink connects an AxBComLnkEventMulticaster to the
 * control's event interface. Each callback the sink receives is packed into an event-argument
 * object and handed to the matching RaiseOn method, which fires the wrapper's public event with
 * the wrapper as sender. For Error only, the values handlers write to description and
 * cancelDisplay are copied back into the control's by-reference parameters.
 */
namespace AxBCOMLNKLib {
    
    
    /// <summary>
    /// DesignTimeVisible lets the designer offer the control. DefaultProperty names _Spawn, which
    /// carries dispatch id 0, the COM default member. DefaultEvent makes Connection the event the
    /// designer wires when the control is double-clicked.
    /// </summary>
    [System.ComponentModel.DesignTimeVisibleAttribute(true)]
    [System.ComponentModel.DefaultPropertyAttribute("_Spawn")]
    [System.ComponentModel.DefaultEventAttribute("Connection")]
    [System.Windows.Forms.AxHost.ClsidAttribute("{bd1dccec-5b28-11cf-b8c9-00608cc191e2}")]
    public class AxBComLnk : AxHost {
        
        /// <summary>
        /// Typed view of the live ActiveX instance. It stays null until AttachInterfaces succeeds,
        /// and every forwarding member tests it first, so a call made before creation or after a
        /// failed cast raises InvalidActiveXStateException rather than a NullReferenceException.
        /// </summary>
        private BCOMLNKLib._DBComLnk ocx;
        
        /// <summary>
        /// Receives the COM event callbacks and relays them to this wrapper; it is built in
        /// CreateSink.
        /// </summary>
        private AxBComLnkEventMulticaster eventMulticaster;
        
        /// <summary>
        /// Connection-point registration of eventMulticaster with the control; DetachSink calls
        /// Disconnect on it so the control stops calling into the sink.
        /// </summary>
        private AxHost.ConnectionPointCookie cookie;
        
        /// <summary>
        /// Passes the control's class id to AxHost, which uses it to create the ActiveX instance;
        /// it names the same class as the ClsidAttribute above.
        /// </summary>
        public AxBComLnk() : 
                base("bd1dccec-5b28-11cf-b8c9-00608cc191e2") {
            // Routes the host's About box request to AboutBox, which itself needs a created
            // control and throws otherwise.
            SetAboutBoxDelegate(new AxHost.AboutBoxDelegate(this.AboutBox));
        }
        
        /// <summary>
        /// Every property below follows one pattern. DispId matches the member's dispatch id on the
        /// control. Hidden keeps the designer from writing the value into form code, so it must be
        /// set at run time. Both accessors throw InvalidActiveXStateException while ocx is null;
        /// otherwise they forward the value unchanged in either direction.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual short ComPort {
            get {
                // The exception carries the property name and PropertyGet, so a caller can tell
                // which access ran before the control existed.
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ComPort", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ComPort;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ComPort", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ComPort = value;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual string Spawn {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Spawn", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Spawn;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Spawn", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Spawn = value;
            }
        }
        
        /// <summary>
        /// Dispatch id 0 marks the control's default member, the one COM clients reach without
        /// naming a member; it forwards to the control's _Spawn, which is a distinct member from
        /// Spawn at id 4.
        /// </summary>
        [System.Runtime.InteropServices.DispIdAttribute(0)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual string _Spawn {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("_Spawn", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx._Spawn;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("_Spawn", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx._Spawn = value;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual string OS9Spawn {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("OS9Spawn", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.OS9Spawn;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("OS9Spawn", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.OS9Spawn = value;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual bool Busy {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Busy", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Busy;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Busy", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Busy = value;
            }
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual short ConnectionState {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ConnectionState", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ConnectionState;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ConnectionState", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ConnectionState = value;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        public virtual bool Killed {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Killed", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Killed;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Killed", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Killed = value;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.DispIdAttribute(1)]
        public virtual bool Priority {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Priority", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Priority;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Priority", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Priority = value;
            }
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual string ClientId {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClientId", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ClientId;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ClientId", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ClientId = value;
            }
        }
        
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual bool ProcessingEvent {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ProcessingEvent", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.ProcessingEvent;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ProcessingEvent", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.ProcessingEvent = value;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.DispIdAttribute(2)]
        public virtual string AppRootDir {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AppRootDir", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.AppRootDir;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AppRootDir", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.AppRootDir = value;
            }
        }

        [System.Runtime.InteropServices.DispIdAttribute(11)]
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        public virtual string QueueSpawn {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("QueueSpawn", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.QueueSpawn;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("QueueSpawn", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.QueueSpawn = value;
            }
        }
        
        /// <summary>
        /// Exposed as CtlCapture but forwarded to the control's Capture member, because Control
        /// already defines a Capture property that a same-named member here would hide; the
        /// exception messages use the CtlCapture name.
        /// </summary>
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        public virtual bool CtlCapture {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlCapture", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.Capture;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CtlCapture", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.Capture = value;
            }
        }
        
        [System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)]
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        public virtual string CapturedStdout {
            get {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CapturedStdout", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertyGet);
                }
                return this.ocx.CapturedStdout;
            }
            set {
                if ((this.ocx == null)) {
                    throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CapturedStdout", System.Windows.Forms.AxHost.ActiveXInvokeKind.PropertySet);
                }
                this.ocx.CapturedStdout = value;
            }
        }
        
        /// <summary>
        /// These events are raised only through the RaiseOn methods below, which the multicaster
        /// calls from COM callbacks; each stays null until a handler subscribes.
        /// </summary>
        public event _DBComLnkEvents_ConnectionEventHandler Connection;
        
        public event _DBComLnkEvents_ExitcodeEventHandler Exitcode;
        
        public event _DBComLnkEvents_StdoutEventHandler Stdout;
        
        public event _DBComLnkEvents_ProgressEventHandler Progress;
        
        public event _DBComLnkEvents_LoadMsgEventHandler LoadMsg;
        
        public event _DBComLnkEvents_ErrorEventHandler Error;
        
        /// <summary>
        /// Each method forwards its arguments unchanged and returns the control's result as is.
        /// Like the properties, each throws InvalidActiveXStateException, with MethodInvoke, while
        /// ocx is null.
        /// </summary>
        public virtual void Kill() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Kill", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Kill();
        }
        
        public virtual void Unlock() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Unlock", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Unlock();
        }
        
        /// <summary>
        /// Returns the control's bool untouched; the wrapper does no checking of nComPort and adds
        /// no retry.
        /// </summary>
        public virtual bool ConnectIfUnoccupied(short nComPort) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("ConnectIfUnoccupied", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            bool returnValue = this.ocx.ConnectIfUnoccupied(nComPort);
            return returnValue;
        }
        
        public virtual void Signal(int lSignal) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Signal", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Signal(lSignal);
        }
        
        /// <summary>
        /// Download methods take the PC path first and the OS9 path second, while the Upload
        /// methods take them in the opposite order, so moving a call from one family to the other
        /// means swapping its arguments too.
        /// </summary>
        public virtual void DownloadText(string pszPCFile, string pszOS9File, bool bAppend) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DownloadText", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.DownloadText(pszPCFile, pszOS9File, bAppend);
        }
        
        public virtual void DownloadBinary(string pszPCFile, string pszOS9File, bool bAppend) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("DownloadBinary", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.DownloadBinary(pszPCFile, pszOS9File, bAppend);
        }
        
        public virtual void UploadText(string pszOS9File, string pszPCFile, bool bAppend) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("UploadText", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.UploadText(pszOS9File, pszPCFile, bAppend);
        }
        
        public virtual void UploadBinary(string pszOS9File, string pszPCFile, bool bAppend) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("UploadBinary", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.UploadBinary(pszOS9File, pszPCFile, bAppend);
        }
        
        /// <summary>
        /// Takes a short, and C# has no implicit conversion from char to short, so passing a char
        /// needs an explicit cast.
        /// </summary>
        public virtual void Xmit(short iChar) {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("Xmit", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.Xmit(iChar);
        }
        
        public virtual void CtrlC() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("CtrlC", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.CtrlC();
        }
        
        /// <summary>
        /// Returns the control's int unchanged; the wrapper stores nothing, so each call asks the
        /// control again.
        /// </summary>
        public virtual int LastExitcode() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("LastExitcode", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            int returnValue = this.ocx.LastExitcode();
            return returnValue;
        }
        
        /// <summary>
        /// Also reached through the delegate registered in the constructor, so the host's About
        /// request throws too if it arrives before the control exists.
        /// </summary>
        public virtual void AboutBox() {
            if ((this.ocx == null)) {
                throw new System.Windows.Forms.AxHost.InvalidActiveXStateException("AboutBox", System.Windows.Forms.AxHost.ActiveXInvokeKind.MethodInvoke);
            }
            this.ocx.AboutBox();
        }

        /// <summary>
        /// AxHost calls this to hook up events once the control exists. The multicaster must be
        /// built before the cookie, because ConnectionPointCookie registers that object with the
        /// control's connection point for _DBComLnkEvents. Any failure is swallowed, which leaves
        /// the events silent while properties and methods still work.
        /// </summary>
        protected override void CreateSink() {
            try {
                this.eventMulticaster = new AxBComLnkEventMulticaster(this);
                this.cookie = new AxHost.ConnectionPointCookie(this.ocx, this.eventMulticaster, typeof(BCOMLNKLib._DBComLnkEvents));
            }
            catch (System.Exception) {
            }
        }
        
        /// <summary>
        /// Unregisters the sink. A failure here is swallowed, including a null cookie when
        /// CreateSink did not complete, so teardown goes on.
        /// </summary>
        protected override void DetachSink() {
            try {
                this.cookie.Disconnect();
            }
            catch (System.Exception) {
            }
        }

        /// <summary>
        /// GetOcx returns the underlying instance. If the cast to _DBComLnk fails, the exception is
        /// swallowed and ocx stays null, so every later member access throws
        /// InvalidActiveXStateException.
        /// </summary>
        protected override void AttachInterfaces() {
            try {
                this.ocx = ((BCOMLNKLib._DBComLnk)(this.GetOcx()));
            }
            catch (System.Exception) {
            }
        }

        /// <summary>
        /// Called by the multicaster. The null check skips raising when no handler is subscribed,
        /// and sender is the wrapper that the multicaster passes in.
        /// </summary>
        internal void RaiseOnConnection(object sender, _DBComLnkEvents_ConnectionEvent e) {
            if ((this.Connection != null)) {
                this.Connection(sender, e);
            }
        }
        
        internal void RaiseOnExitcode(object sender, _DBComLnkEvents_ExitcodeEvent e) {
            if ((this.Exitcode != null)) {
                this.Exitcode(sender, e);
            }
        }
        
        internal void RaiseOnStdout(object sender, _DBComLnkEvents_StdoutEvent e) {
            if ((this.Stdout != null)) {
                this.Stdout(sender, e);
            }
        }
        
        internal void RaiseOnProgress(object sender, _DBComLnkEvents_ProgressEvent e) {
            if ((this.Progress != null)) {
                this.Progress(sender, e);
            }
        }
        
        internal void RaiseOnLoadMsg(object sender, _DBComLnkEvents_LoadMsgEvent e) {
            if ((this.LoadMsg != null)) {
                this.LoadMsg(sender, e);
            }
        }
        
        /// <summary>
        /// Handlers receive the same ErrorEvent object that the multicaster reads afterwards, so
        /// what they assign to description or cancelDisplay flows back to the control.
        /// </summary>
        internal void RaiseOnError(object sender, _DBComLnkEvents_ErrorEvent e) {
            if ((this.Error != null)) {
                this.Error(sender, e);
            }
        }
    }
    
    /// <summary>
    /// Event-argument classes hold a callback's parameters in public fields. Apart from the Error
    /// one, none is read back after handlers run, so changing a field only affects later handlers
    /// of the same event, which share the object.
    /// </summary>
    public class _DBComLnkEvents_ConnectionEvent {
        
        public short connection;
        
        public _DBComLnkEvents_ConnectionEvent(short connection) {
            this.connection = connection;
        }
    }
    
    public class _DBComLnkEvents_ExitcodeEvent {
        
        public int exitcode;
        
        public bool bShutdown;
        
        public _DBComLnkEvents_ExitcodeEvent(int exitcode, bool bShutdown) {
            this.exitcode = exitcode;
            this.bShutdown = bShutdown;
        }
    }
    
    public class _DBComLnkEvents_StdoutEvent {
        
        public string szLine;
        
        public _DBComLnkEvents_StdoutEvent(string szLine) {
            this.szLine = szLine;
        }
    }
    
    public class _DBComLnkEvents_ProgressEvent {
        
        public int percent;
        
        public _DBComLnkEvents_ProgressEvent(int percent) {
            this.percent = percent;
        }
    }
    
    public class _DBComLnkEvents_LoadMsgEvent {
        
        public string szMsg;
        
        public _DBComLnkEvents_LoadMsgEvent(string szMsg) {
            this.szMsg = szMsg;
        }
    }
    
    /// <summary>
    /// Mirrors the control's Error callback. Only description and cancelDisplay are copied back
    /// after handlers run, so the control never sees edits to number, scode, source, helpFile or
    /// helpContext.
    /// </summary>
    public class _DBComLnkEvents_ErrorEvent {
        
        public short number;
        
        public string description;
        
        public int scode;
        
        public string source;
        
        public string helpFile;
        
        public int helpContext;
        
        /// <summary>
        /// Starts as the value the control passed in. Whatever a handler leaves here is written
        /// into the control's ref parameter once RaiseOnError returns.
        /// </summary>
        public bool cancelDisplay;
        
        public _DBComLnkEvents_ErrorEvent(short number, string description, int scode, string source, string helpFile, int helpContext, bool cancelDisplay) {
            this.number = number;
            this.description = description;
            this.scode = scode;
            this.source = source;
            this.helpFile = helpFile;
            this.helpContext = helpContext;
            this.cancelDisplay = cancelDisplay;
        }
    }
    
    /// <summary>
    /// ClassInterfaceType.None stops COM interop from generating a class interface, so the control
    /// reaches this object only through _DBComLnkEvents, the interface the connection point asks
    /// for.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class AxBComLnkEventMulticaster : BCOMLNKLib._DBComLnkEvents {
        
        /// <summary>
        /// The wrapper whose events get raised. It is also passed as sender, so handlers see the
        /// AxBComLnk and not this sink.
        /// </summary>
        private AxBComLnk parent;
        
        public AxBComLnkEventMulticaster(AxBComLnk parent) {
            this.parent = parent;
        }
        
        /// <summary>
        /// Each callback wraps its arguments in a new event object for every call and forwards
        /// synchronously, so all handlers finish before the control's call returns.
        /// </summary>
        public virtual void Connection(short connection) {
            _DBComLnkEvents_ConnectionEvent e = new _DBComLnkEvents_ConnectionEvent(connection);
            this.parent.RaiseOnConnection(this.parent, e);
        }
        
        public virtual void Exitcode(int exitcode, bool bShutdown) {
            _DBComLnkEvents_ExitcodeEvent e = new _DBComLnkEvents_ExitcodeEvent(exitcode, bShutdown);
            this.parent.RaiseOnExitcode(this.parent, e);
        }
        
        public virtual void Stdout(string szLine) {
            _DBComLnkEvents_StdoutEvent e = new _DBComLnkEvents_StdoutEvent(szLine);
            this.parent.RaiseOnStdout(this.parent, e);
        }
        
        public virtual void Progress(int percent) {
            _DBComLnkEvents_ProgressEvent e = new _DBComLnkEvents_ProgressEvent(percent);
            this.parent.RaiseOnProgress(this.parent, e);
        }
        
        public virtual void LoadMsg(string szMsg) {
            _DBComLnkEvents_LoadMsgEvent e = new _DBComLnkEvents_LoadMsgEvent(szMsg);
            this.parent.RaiseOnLoadMsg(this.parent, e);
        }
        
        /// <summary>
        /// The two ref parameters are copied in, exposed to handlers through e, and written back
        /// after RaiseOnError returns. Example: the control sends description "x" and cancelDisplay
        /// false; a handler sets e.description to "y" and e.cancelDisplay to true; on return the
        /// control sees "y" and true. With no handlers, both come back unchanged.
        /// </summary>
        public virtual void Error(short number, ref string description, int scode, string source, string helpFile, int helpContext, ref bool cancelDisplay) {
            _DBComLnkEvents_ErrorEvent e = new _DBComLnkEvents_ErrorEvent(number, description, scode, source, helpFile, helpContext, cancelDisplay);
            this.parent.RaiseOnError(this.parent, e);
            // The write-back has to follow RaiseOnError; done any earlier, it would return the
            // values before handlers had a chance to change them.
            description = e.description;
            cancelDisplay = e.cancelDisplay;
        }
    }
    
    /// <summary>
    /// Each delegate takes the wrapper as sender plus the matching event-argument object; only
    /// changes made to the Error argument reach the control.
    /// </summary>
    public delegate void _DBComLnkEvents_ConnectionEventHandler(object sender, _DBComLnkEvents_ConnectionEvent e);
    
    public delegate void _DBComLnkEvents_ErrorEventHandler(object sender, _DBComLnkEvents_ErrorEvent e);
    
    public delegate void _DBComLnkEvents_ExitcodeEventHandler(object sender, _DBComLnkEvents_ExitcodeEvent e);
    
    public delegate void _DBComLnkEvents_LoadMsgEventHandler(object sender, _DBComLnkEvents_LoadMsgEvent e);
    
    public delegate void _DBComLnkEvents_ProgressEventHandler(object sender, _DBComLnkEvents_ProgressEvent e);
    
    public delegate void _DBComLnkEvents_StdoutEventHandler(object sender, _DBComLnkEvents_StdoutEvent e);
}
