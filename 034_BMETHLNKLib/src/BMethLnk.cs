namespace BMETHLNKLib {
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Resources;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;
    
    
    /// <summary>
    /// Defines values for various step exit actions
    /// </summary>
    public enum MethodCustCmdExitActions {
        /// <summary>
        /// These values are sent as a plain int through CustCmdKill's nExitAction, so the numbers
        /// themselves are the contract with the native controller and must not be renumbered.
        /// </summary>
        mcceaExitCmd = 0,
        mcceaExitAProg = 1,
        mcceaExitMeth = 2,
        mcceaKeepRunning = 3,
        mcceaErrorExit = 4,
    }
    
    /// <summary>
    /// Exec styles for launching processes
    /// </summary>
    public enum MethodExecStyles {
        /// <summary>
        /// Negative value, so this enum needs a signed underlying type; -1 selects a minimised
        /// window, and the values are passed across COM unchanged.
        /// </summary>
        mesIconic = - 1,
        mesNormal = 0,
        mesMaximized = 1,
    }
    
    public enum MethodFlags {
        /// <summary>
        /// Each member is a distinct power of two (1, 2, 4, 8, 16) so flags can be OR-ed; for
        /// example mfSaveRes | mfSaveDump gives 9. Keep new members to unused bits.
        /// </summary>
        mfSaveRes = 1,
        mfSaveRPoint = 2,
        mfSaveAPoint = 4,
        mfSaveDump = 8,
        mfPause = 16,
    }
    
    /// <summary>
    /// Defines the different states for the idle task state machine
    /// </summary>
    public enum MethodIdleStates {
        /// <summary>
        /// IdleState and IdleGetInfo return short, not this enum, so callers cast the result; any
        /// value sent by the native side outside this list still reaches the caller unchecked.
        /// </summary>
        msisNone = 0,
        msisStart = 1,
        msisRun = 2,
        msisSwitch = 3,
        msisTerm = 4,
        msisTerm4Meth = 5,
        msisTerm4Seq = 6,
        msisEnd = 7,
        msisEnd4Meth = 8,
        msisEnd4Seq = 9,
        msisSeq = 10,
        /// <summary>
        /// Kept apart from the normal states (0 to 10) so an error is easy to tell from any running
        /// or ending state; callers comparing ranges must not treat 20 as a later stage.
        /// </summary>
        msisErr = 20,
    }
    
    /// <summary>
    /// Defines differenct ID types for sensorgramms
    /// </summary>
    public enum MethodSensIdTypes {
        /// <summary>
        /// SensorgramIdType returns this enum directly, so a value the native side adds beyond 2
        /// arrives here without a matching name.
        /// </summary>
        mSensId_FlowCell = 0,
        mSensId_DiodeRow2FcSpot = 1,
        mSensId_DiodeRow2Fc = 2,
    }
    
    /// <summary>
    /// Zero means success; the nonzero members mark the stage at which a sub-sequence failed.
    /// </summary>
    public enum MethodSubSeqErrs {
        msseOk = 0,
        msseCompile = 1,
        msseRun = 2,
        msseInitCmdSet = 3,
    }
    
    /// <summary>
    /// Types of sub-sequence programs 
    /// </summary>
    public enum MethodSubSeqTypes {
        /// <summary>
        /// RunSubSeq takes this as a plain int eSeqType, so the numeric value, not the name, is
        /// what crosses COM.
        /// </summary>
        msstSProg = 0,
        msstAProg = 1,
    }
    
    /// <summary>
    /// Defines the different method states
    /// </summary>
    public enum MethodTraceStatus {
        /// <summary>
        /// The numbers must stay aligned with the status codes reported by the native method
        /// controller.
        /// </summary>
        mtsReady = 0,
        mtsGo = 1,
        mtsStart = 2,
        mtsIdle = 3,
    }
    
    /// <summary>
    /// Dispatch-only interface, so calls are resolved by DispId rather than vtable order; the
    /// DispId values, not the declaration order, must match the native component.
    /// </summary>
    [ComImport(), Guid("FD1BFE81-6C5C-11D4-9EE1-00A024A67738"), InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch), TypeLibTypeAttribute(((short)(4240)))]
    public interface _DBMethLnk {
        
        /// <summary>
        /// Prepare the start/run of the method
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        void Prerun();
        
        /// <summary>
        /// Testfunction
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        void Test();
        
        /// <summary>
        /// Start the method
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        void Run();
        
        /// <summary>
        /// Test-Link
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(22)]
        void LinkRun();
        
        /// <summary>
        /// Start the Adjust
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(23)]
        void Adjust();
        
        /// <summary>
        /// Abort the method
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(24)]
        void Abort();
        
        /// <summary>
        /// Stop the currently executed method 
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(25)]
        void Stop();
        
        /// <summary>
        /// Check if a method is running
        /// </summary>

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(26)]
        bool IsMethBusy();
            
        /// <summary>
        /// Goto on a specific label. The label is unique over all sequences.
        /// </summary>
        /// <param name="lLabelId"> 0 is exit,
        /// <para>-1 for deinit sequence</para>
        /// <para>-2 for emergency sequence</para>
        /// </param>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(27)]
        void GotoLabelId(int lLabelId);
        
        /// <summary>
        /// locks the current analysis program to prohibite reload. This function is called by external tools.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(28)]
        void LockAProg(bool bLock);
        
        /// <summary>
        /// This method is used by any tools to tell the Method controller that 
        /// the currently active customcommand has really finished the exec process
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(29)]
        void FireExecReady(int Exitcode);
        
        /// <summary>
        /// This method is used to kill the executing tool pro grammatically... 
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(30)]
        void CustCmdKill(int nId, int nExitcode, int nExitAction);
        
        /// <summary>
        /// Runs a subsequence config pro file. The sub-seq-pro-file is copied from the 
        /// specified directory to the method exec dir. The file is given WITHOUT any 
        /// directory and must be placed in the method exec sub dir 'proc'.
        /// The sub-seq-pro-file is a method prog file that is created by the MethodCmd tool, 
        /// It contains the method commands WITHOUT a preceding label. The sub-seq-pro-file
        /// is executed at current position. It stops at the end and starts running the old config pro. 
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(31)]
        void RunSubSeq([In, MarshalAs(UnmanagedType.BStr)] string szFile, int eSeqType);
        
        /// <summary>
        /// Returns the current selected SensId type 
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(32)]
        MethodSensIdTypes SensorgramIdType();
        
        /// <summary>
        /// Starts the method idle task
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(33)]
        bool IdleStart([In, MarshalAs(UnmanagedType.BStr)] string pszSect, [In, MarshalAs(UnmanagedType.BStr)] string pszProc);
        
        /// <summary>
        /// Stops the method idle task. If the running task
        /// was loaded with the END command it will continue
        /// otherwise it will be stopped.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(34)]
        void IdleStop();
        
        /// <summary>
        /// Stops the running idle task and starts the specified os9 process. 
        /// After the os9 process finishes the idle task will 
        /// @continue if previously loaded with @end
        /// </summary>

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(35)]
        void IdleStopAndStartOS9Cmd([In, MarshalAs(UnmanagedType.BStr)] string szCmd);
        
        /// <summary>
        /// Returns the idle state
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(36)]
        short IdleState();
        
        /// <summary>
        /// Returns the idle state
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(37)]
        short IdleGetInfo([In, Out, MarshalAs(UnmanagedType.BStr)] ref string szSect, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string szProc, ref int lExitCode);
        
        /// <summary>
        /// Remove readpoint
        /// </summary>

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(38)]
        void FinishRPoint(int UniqueId);
        
        [DispId(1)]
        string MethodFile { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        
        [DispId(2)]
        string ResultFile { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        
        [DispId(3)]
        int DefaultNoCrvPts { get; set; }
        
        [DispId(4)]
        int DefaultCrvDX { get; set; }
        
        [DispId(5)]
        bool DefaultCrvMean { get; set; }
        
        [DispId(6)]
        bool Trace { get; set; }
        
        [DispId(7)]
        string Rack1 { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        
        [DispId(8)]
        string Rack2 { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        
        [DispId(9)]
        bool DebugMethodText { get; set; }
        
        [DispId(10)]
        string InstrumentType { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        
        [DispId(11)]
        string SearchPath { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        
        [DispId(12)]
        string SystemDirectory { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        
        [DispId(13)]
        bool AppBusy { get; set; }
        
        [DispId(14)]
        string RackS { [return: MarshalAs(UnmanagedType.BStr)] get; [param: MarshalAs(UnmanagedType.BStr)] set; }
        
        [DispId(15)]
        short ComPort { get; set; }
        
        [DispId(16)]
        short AdjustMode { get; set; }
        
        [DispId(17)]
        int Pause { get; set; }
        
        [DispId(18)]
        short RackMode { get; set; }
        
        /// <summary>
        /// About boc 
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-552)]
        void AboutBox();
    }
    
    /// <summary>
    /// The GUID, DispIds and TypeLib flags must match the registered COM type library exactly;
    /// changing any of them breaks binding to the native component. The event source name is
    /// NUL-separated as COM interop requires.
    /// </summary>
    [ComImport(), Guid("FD1BFE83-6C5C-11D4-9EE1-00A024A67738"), ComSourceInterfacesAttribute("BMETHLNKLib._DBMethLnkEvents\0\0"), ClassInterfaceAttribute(ClassInterfaceType.None), TypeLibTypeAttribute(((short)(38)))]
    public class BMethLnkClass : _DBMethLnk, BMethLnk, _DBMethLnkEvents_Event {

        /// <summary>
        /// Prepare the start/run of the method
        /// </summary>

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(19)]
        public virtual extern void Prerun();
        
        /// <summary>
        /// Testfunction
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(20)]
        public virtual extern void Test();
        
        /// <summary>
        /// Start the method
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(21)]
        public virtual extern void Run();
        
        /// <summary>
        /// Test-Link
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(22)]
        public virtual extern void LinkRun();
        
        /// <summary>
        /// Start the Adjust
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(23)]
        public virtual extern void Adjust();
        
        /// <summary>
        /// Abort the method
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern void Abort();
        
        /// <summary>
        /// Stop the currently executed method 
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(25)]
        public virtual extern void Stop();
        
        /// <summary>
        /// Check if a method is running
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(26)]
        public virtual extern bool IsMethBusy();
        
        /// <summary>
        /// Goto on a specific label. The label is unique over all sequences.
        /// </summary>
        /// <param name="lLabelId"> 0 is exit,
        /// <para>-1 for deinit sequence</para>
        /// <para>-2 for emergency sequence</para>
        /// </param>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(27)]
        public virtual extern void GotoLabelId(int lLabelId);
        
        /// <summary>
        /// locks the current analysis program to prohibite reload. This function is called by external tools.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(28)]
        public virtual extern void LockAProg(bool bLock);
        
        /// <summary>
        /// This method is used by any tools to tell the Method controller that 
        /// the currently active customcommand has really finished the exec process
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(29)]
        public virtual extern void FireExecReady(int Exitcode);
        
        /// <summary>
        /// This method is used to kill the executing tool pro grammatically... 
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(30)]
        public virtual extern void CustCmdKill(int nId, int nExitcode, int nExitAction);
        
        /// <summary>
        /// Runs a subsequence config pro file. The sub-seq-pro-file is copied from the 
        /// specified directory to the method exec dir. The file is given WITHOUT any 
        /// directory and must be placed in the method exec sub dir 'proc'.
        /// The sub-seq-pro-file is a method prog file that is created by the MethodCmd tool, 
        /// It contains the method commands WITHOUT a preceding label. The sub-seq-pro-file
        /// is executed at current position. It stops at the end and starts running the old config pro. 
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(31)]
        public virtual extern void RunSubSeq([In, MarshalAs(UnmanagedType.BStr)] string szFile, int eSeqType);
        
        /// <summary>
        /// Returns the current selected SensId type 
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(32)]
        public virtual extern MethodSensIdTypes SensorgramIdType();
        
        /// <summary>
        /// Starts the method idle task
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(33)]
        public virtual extern bool IdleStart([In, MarshalAs(UnmanagedType.BStr)] string pszSect, [In, MarshalAs(UnmanagedType.BStr)] string pszProc);
        
        /// <summary>
        /// Stops the method idle task. If the running task
        /// was loaded with the END command it will continue
        /// otherwise it will be stopped.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(34)]
        public virtual extern void IdleStop();
        
        /// <summary>
        /// Stops the running idle task and starts the specified os9 process. 
        /// After the os9 process finishes the idle task will 
        /// @continue if previously loaded with @end
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(35)]
        public virtual extern void IdleStopAndStartOS9Cmd([In, MarshalAs(UnmanagedType.BStr)] string szCmd);
        
        /// <summary>
        /// Returns the idle state
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(36)]
        public virtual extern short IdleState();
        
        /// <summary>
        /// Returns the idle state
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(37)]
        public virtual extern short IdleGetInfo([In, Out, MarshalAs(UnmanagedType.BStr)] ref string szSect, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string szProc, ref int lExitCode);
        
        /// <summary>
        /// Remove readpoint
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(38)]
        public virtual extern void FinishRPoint(int UniqueId);
        
        [DispId(1)]
        public virtual extern string MethodFile { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(2)]
        public virtual extern string ResultFile { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(3)]
        public virtual extern int DefaultNoCrvPts { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(4)]
        public virtual extern int DefaultCrvDX { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(5)]
        public virtual extern bool DefaultCrvMean { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(6)]
        public virtual extern bool Trace { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(7)]
        public virtual extern string Rack1 { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(8)]
        public virtual extern string Rack2 { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(9)]
        public virtual extern bool DebugMethodText { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(10)]
        public virtual extern string InstrumentType { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(11)]
        public virtual extern string SearchPath { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(12)]
        public virtual extern string SystemDirectory { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(13)]
        public virtual extern bool AppBusy { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(14)]
        public virtual extern string RackS { [return: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [param: MarshalAs(UnmanagedType.BStr)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(15)]
        public virtual extern short ComPort { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(16)]
        public virtual extern short AdjustMode { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(17)]
        public virtual extern int Pause { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        [DispId(18)]
        public virtual extern short RackMode { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)] set; }
        
        /// <summary>
        /// About boc 
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [DispId(-552)]
        public virtual extern void AboutBox();
    }
    
    /// <summary>
    /// Library for implementing control methods.
    /// </summary>
    [ComImport()]
    [Guid("FD1BFE81-6C5C-11D4-9EE1-00A024A67738")]
    [CoClassAttribute(typeof(BMethLnkClass))]
    [TypeLibTypeAttribute(((short)(4240)))]
    public interface BMethLnk : _DBMethLnk {
    }
    
    /// <summary>
    /// Event interface of the coclass. The host connects to the events through the
    /// _DBMethLnkEvents connection point, so no member is declared here.
    /// </summary>
    [ComVisible(false)]
    public interface _DBMethLnkEvents_Event {
    }
}
