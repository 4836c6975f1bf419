/*
 * Turns callbacks arriving through the BMETHLNKLib._DBMethLnkEvents interface into calls on an
 * AxBMethLnk control. AxBMethLnkEventMulticaster implements each interface method the same way. It
 * packs the parameters into the matching argument class declared here, or into a new
 * System.EventArgs when there are none, and passes that object to the parent's RaiseOn method with
 * the parent as sender. For ref parameters, the argument object starts with the caller's value,
 * and its field is copied back into the ref parameter after the RaiseOn call returns. So whatever
 * that field holds at that moment is what the caller receives.
 */
namespace AxBMETHLNKLib 
{
    using System;
    using System.Drawing.Design;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using System.Windows.Forms.Design;
    
    // Event argument classes
    
    public class _DBMethLnkEvents_PrerunReadyEvent
    {
        /// <summary>
        /// Arguments of PrerunReady, set by one constructor call; PrerunReady reads none of these
        /// fields back after raising, so changing them does not reach its caller.
        /// </summary>
        public bool bError;
        public int errorLine;
        public int saveFlags;
        public int noCycles;
        public int estTime;
        
        /// <summary>
        /// Copies each argument into the field of the same name with no checks, so null, negative
        /// or zero values are kept exactly as given.
        /// </summary>
        public _DBMethLnkEvents_PrerunReadyEvent(bool bError, int errorLine, int saveFlags, int noCycles, int estTime)
        {
            this.bError = bError; this.errorLine = errorLine; this.saveFlags = saveFlags; this.noCycles = noCycles; this.estTime = estTime;
        }
    }
    
    /// <summary>
    /// Same five fields as the PrerunReady arguments but used by TestReady; also one-way, as
    /// TestReady copies nothing back.
    /// </summary>
    public class _DBMethLnkEvents_TestReadyEvent
    {
        public bool bError;
        public int errorLine;
        public int saveFlags;
        public int noCycles;
        public int estTime;
        
        public _DBMethLnkEvents_TestReadyEvent(bool bError, int errorLine, int saveFlags, int noCycles, int estTime)
        {
            this.bError = bError; this.errorLine = errorLine; this.saveFlags = saveFlags; this.noCycles = noCycles; this.estTime = estTime;
        }
    }
    
    /// <summary>
    /// Arguments of RunReady; linkMeth may be null because the constructor stores it unchecked, and
    /// RunReady copies nothing back.
    /// </summary>
    public class _DBMethLnkEvents_RunReadyEvent
    {
        public bool bError;
        public int errorLine;
        public int saveFlags;
        public string linkMeth;
        
        public _DBMethLnkEvents_RunReadyEvent(bool bError, int errorLine, int saveFlags, string linkMeth)
        {
            this.bError = bError; this.errorLine = errorLine; this.saveFlags = saveFlags; this.linkMeth = linkMeth;
        }
    }
    
    /// <summary>
    /// Arguments of CycleStart; cycle is input only, while crvClientId is a two-way value.
    /// </summary>
    public class _DBMethLnkEvents_CycleStartEvent
    {
        public int cycle;
        /// <summary>
        /// Starts as the caller's ref value, and CycleStart writes this field back into its ref
        /// parameter after RaiseOnCycleStart returns; for example, an incoming null replaced here
        /// with a string reaches the caller as that string.
        /// </summary>
        public string crvClientId;
        
        public _DBMethLnkEvents_CycleStartEvent(int cycle, string crvClientId)
        {
            this.cycle = cycle; this.crvClientId = crvClientId;
        }
    }
    
    /// <summary>
    /// Wraps the single ref string of Prepare4Dip.
    /// </summary>
    public class _DBMethLnkEvents_Prepare4DipEvent
    {
        /// <summary>
        /// Read back by Prepare4Dip after raising; if it is left untouched, the caller gets its own
        /// value back unchanged.
        /// </summary>
        public string dipClientId;
        
        public _DBMethLnkEvents_Prepare4DipEvent(string dipClientId)
        {
            this.dipClientId = dipClientId;
        }
    }
    
    /// <summary>
    /// Arguments of NewWindow, one-way, because NewWindow copies nothing back.
    /// </summary>
    public class _DBMethLnkEvents_NewWindowEvent
    {
        public int cycle;
        public int wndId;
        public string title;
        
        public _DBMethLnkEvents_NewWindowEvent(int cycle, int wndId, string title)
        {
            this.cycle = cycle; this.wndId = wndId; this.title = title;
        }
    }
    
    /// <summary>
    /// Same shape as the NewWindow arguments but raised by ChartTitle; also one-way.
    /// </summary>
    public class _DBMethLnkEvents_ChartTitleEvent
    {
        public int cycle;
        public int wndId;
        public string title;
        
        public _DBMethLnkEvents_ChartTitleEvent(int cycle, int wndId, string title)
        {
            this.cycle = cycle; this.wndId = wndId; this.title = title;
        }
    }
    
    /// <summary>
    /// Arguments of SetScale; the nine fields keep the interface's parameter order, and none of
    /// them is read back.
    /// </summary>
    public class _DBMethLnkEvents_SetScaleEvent
    {
        public int cycle;
        public int wndId;
        public int axisId;
        public bool bAuto;
        public double rMin;
        public double rMax;
        public bool bAutoTick;
        public double rTick;
        public string axisLabel;
        
        /// <summary>
        /// The parameter order must match the call in SetScale, which passes all nine arguments by
        /// position; swapping the two bool or the three double parameters here would still compile
        /// but would mix up the values.
        /// </summary>
        public _DBMethLnkEvents_SetScaleEvent(int cycle, int wndId, int axisId, bool bAuto, double rMin, double rMax, bool bAutoTick, double rTick, string axisLabel)
        {
            this.cycle = cycle; this.wndId = wndId; this.axisId = axisId; this.bAuto = bAuto; this.rMin = rMin; this.rMax = rMax; this.bAutoTick = bAutoTick; this.rTick = rTick; this.axisLabel = axisLabel;
        }
    }
    
    /// <summary>
    /// Arguments of Keyword; one-way, as Keyword copies nothing back.
    /// </summary>
    public class _DBMethLnkEvents_KeywordEvent
    {
        public int cycle;
        public bool bSysInfo;
        public string keyword;
        public string value;
        
        public _DBMethLnkEvents_KeywordEvent(int cycle, bool bSysInfo, string keyword, string value)
        {
            this.cycle = cycle; this.bSysInfo = bSysInfo; this.keyword = keyword; this.value = value;
        }
    }
    
    /// <summary>
    /// Arguments of RPoint, in the interface's parameter order; one-way.
    /// </summary>
    public class _DBMethLnkEvents_RPointEvent
    {
        public int time_ms;
        public int refPtInx;
        public int crvId;
        public int window_ms;
        public bool bBaseline;
        public string id;
        public int uniqueId;
        public bool bWait;
        
        public _DBMethLnkEvents_RPointEvent(int time_ms, int refPtInx, int crvId, int window_ms, bool bBaseline, string id, int uniqueId, bool bWait)
        {
            this.time_ms = time_ms; this.refPtInx = refPtInx; this.crvId = crvId; this.window_ms = window_ms; this.bBaseline = bBaseline; this.id = id; this.uniqueId = uniqueId; this.bWait = bWait;
        }
    }
    
    /// <summary>
    /// Arguments of APoint; offset is the only double and the rest are int or string, and none of
    /// them is read back.
    /// </summary>
    public class _DBMethLnkEvents_APointEvent
    {
        public int time_ms;
        public int refPtInx;
        public int crvId;
        public int timeExt_ms;
        public int icptTime_ms;
        public double offset;
        public string id;
        
        public _DBMethLnkEvents_APointEvent(int time_ms, int refPtInx, int crvId, int timeExt_ms, int icptTime_ms, double offset, string id)
        {
            this.time_ms = time_ms; this.refPtInx = refPtInx; this.crvId = crvId; this.timeExt_ms = timeExt_ms; this.icptTime_ms = icptTime_ms; this.offset = offset; this.id = id;
        }
    }
    
    /// <summary>
    /// Holds only the cycle number passed to CycleStartReady.
    /// </summary>
    public class _DBMethLnkEvents_CycleStartReadyEvent
    {
        public int cycle;
        
        public _DBMethLnkEvents_CycleStartReadyEvent(int cycle)
        {
            this.cycle = cycle;
        }
    }
    
    /// <summary>
    /// Arguments of CycleEnd; one-way.
    /// </summary>
    public class _DBMethLnkEvents_CycleEndEvent
    {
        public int cycle;
        public int saveFlags;
        
        public _DBMethLnkEvents_CycleEndEvent(int cycle, int saveFlags)
        {
            this.cycle = cycle; this.saveFlags = saveFlags;
        }
    }
    
    /// <summary>
    /// Arguments of Alert; template is input only, while replyBtn and gotoLabelId are two-way.
    /// </summary>
    public class _DBMethLnkEvents_AlertEvent
    {
        public string template;
        /// <summary>
        /// This field and gotoLabelId start as the caller's ref values, and Alert copies them back
        /// in that order after RaiseOnAlert returns.
        /// </summary>
        public int replyBtn;
        public int gotoLabelId;
        
        public _DBMethLnkEvents_AlertEvent(string template, int replyBtn, int gotoLabelId)
        {
            this.template = template; this.replyBtn = replyBtn; this.gotoLabelId = gotoLabelId;
        }
    }
    
    /// <summary>
    /// Arguments of ErrorBox; msg and style are input only.
    /// </summary>
    public class _DBMethLnkEvents_ErrorBoxEvent
    {
        public string msg;
        public int style;
        /// <summary>
        /// Copied back into ErrorBox's ref replyBtn after raising; if unchanged, it returns the
        /// caller's own value.
        /// </summary>
        public int replyBtn;
        
        public _DBMethLnkEvents_ErrorBoxEvent(string msg, int style, int replyBtn)
        {
            this.msg = msg; this.style = style; this.replyBtn = replyBtn;
        }
    }
    
    /// <summary>
    /// Arguments of OS9ErrorBox; errorCode is input only.
    /// </summary>
    public class _DBMethLnkEvents_OS9ErrorBoxEvent
    {
        public int errorCode;
        /// <summary>
        /// Two-way like the ErrorBox reply, because OS9ErrorBox copies it back after raising.
        /// </summary>
        public int replyBtn;
        
        public _DBMethLnkEvents_OS9ErrorBoxEvent(int errorCode, int replyBtn)
        {
            this.errorCode = errorCode; this.replyBtn = replyBtn;
        }
    }
    
    /// <summary>
    /// Arguments of SeqErrorBox; of these four fields, only replyBtn is read back.
    /// </summary>
    public class _DBMethLnkEvents_SeqErrorBoxEvent
    {
        public int errorCode;
        public int errorLine;
        public bool bReport;
        public int replyBtn;
        
        public _DBMethLnkEvents_SeqErrorBoxEvent(int errorCode, int errorLine, bool bReport, int replyBtn)
        {
            this.errorCode = errorCode; this.errorLine = errorLine; this.bReport = bReport; this.replyBtn = replyBtn;
        }
    }
    
    /// <summary>
    /// Holds the template string passed to ShowMessage; one-way.
    /// </summary>
    public class _DBMethLnkEvents_ShowMessageEvent
    {
        public string template;
        
        public _DBMethLnkEvents_ShowMessageEvent(string template)
        {
            this.template = template;
        }
    }
    
    /// <summary>
    /// Holds the string passed to Trace, which raises it through RaiseOnTraceEvent.
    /// </summary>
    public class _DBMethLnkEvents_TraceEvent
    {
        public string traceStr;
        
        public _DBMethLnkEvents_TraceEvent(string traceStr)
        {
            this.traceStr = traceStr;
        }
    }
    
    /// <summary>
    /// Arguments of TraceListAdd; one-way.
    /// </summary>
    public class _DBMethLnkEvents_TraceListAddEvent
    {
        public string traceStr;
        public int markType;
        
        public _DBMethLnkEvents_TraceListAddEvent(string traceStr, int markType)
        {
            this.traceStr = traceStr; this.markType = markType;
        }
    }
    
    /// <summary>
    /// Arguments of TraceListMark; one-way.
    /// </summary>
    public class _DBMethLnkEvents_TraceListMarkEvent
    {
        public int markLine;
        public int markType;
        
        public _DBMethLnkEvents_TraceListMarkEvent(int markLine, int markType)
        {
            this.markLine = markLine; this.markType = markType;
        }
    }
    
    /// <summary>
    /// Wraps the single ref bool of CleanWorkSpace.
    /// </summary>
    public class _DBMethLnkEvents_CleanWorkSpaceEvent
    {
        /// <summary>
        /// Starts as the caller's value and is copied back after raising; for example, if the call
        /// comes in with false and this field is true when RaiseOnCleanWorkSpace returns, the
        /// caller's cancel becomes true.
        /// </summary>
        public bool cancel;
        
        public _DBMethLnkEvents_CleanWorkSpaceEvent(bool cancel)
        {
            this.cancel = cancel;
        }
    }
    
    /// <summary>
    /// Arguments of RefPt; one-way.
    /// </summary>
    public class _DBMethLnkEvents_RefPtEvent
    {
        public int refPtInx;
        public int time_ms;
        
        public _DBMethLnkEvents_RefPtEvent(int refPtInx, int time_ms)
        {
            this.refPtInx = refPtInx; this.time_ms = time_ms;
        }
    }
    
    /// <summary>
    /// Holds the tag passed to FileTag; one-way.
    /// </summary>
    public class _DBMethLnkEvents_FileTagEvent
    {
        public string tag;
        
        public _DBMethLnkEvents_FileTagEvent(string tag)
        {
            this.tag = tag;
        }
    }
    
    /// <summary>
    /// Arguments of Exec; they are only carried to RaiseOnExec, and nothing in this file runs
    /// commandLine.
    /// </summary>
    public class _DBMethLnkEvents_ExecEvent
    {
        public string commandLine;
        public int style;
        public int flags;
        
        public _DBMethLnkEvents_ExecEvent(string commandLine, int style, int flags)
        {
            this.commandLine = commandLine; this.style = style; this.flags = flags;
        }
    }
    
    /// <summary>
    /// Wraps the single ref string of AppendLines.
    /// </summary>
    public class _DBMethLnkEvents_AppendLinesEvent
    {
        /// <summary>
        /// Read back by AppendLines after raising, so this field, not the incoming string, is what
        /// its caller ends up with.
        /// </summary>
        public string lines;
        
        public _DBMethLnkEvents_AppendLinesEvent(string lines)
        {
            this.lines = lines;
        }
    }
    
    /// <summary>
    /// Holds the setting string passed to ReferenceMode; one-way.
    /// </summary>
    public class _DBMethLnkEvents_ReferenceModeEvent
    {
        public string szSetting;
        
        public _DBMethLnkEvents_ReferenceModeEvent(string szSetting)
        {
            this.szSetting = szSetting;
        }
    }
    
    /// <summary>
    /// Arguments of PlaySound; one-way, only carried to RaiseOnPlaySound.
    /// </summary>
    public class _DBMethLnkEvents_PlaySoundEvent
    {
        public string szSound;
        public int dwFlags;
        
        public _DBMethLnkEvents_PlaySoundEvent(string szSound, int dwFlags)
        {
            this.szSound = szSound; this.dwFlags = dwFlags;
        }
    }
    
    /// <summary>
    /// Arguments of QueryRack; the three list strings are input only.
    /// </summary>
    public class _DBMethLnkEvents_QueryRackEvent
    {
        public string rack1List;
        public string rack2List;
        public string rackSList;
        /// <summary>
        /// The only field that QueryRack copies back, after RaiseOnQueryRack returns.
        /// </summary>
        public bool cancel;
        
        public _DBMethLnkEvents_QueryRackEvent(string rack1List, string rack2List, string rackSList, bool cancel)
        {
            this.rack1List = rack1List; this.rack2List = rack2List; this.rackSList = rackSList; this.cancel = cancel;
        }
    }
    
    /// <summary>
    /// Arguments of QueryFlowcell, whose two ref parameters are both two-way.
    /// </summary>
    public class _DBMethLnkEvents_QueryFlowcellEvent
    {
        /// <summary>
        /// QueryFlowcell copies refMode back before cancel, and both copies happen after raising.
        /// </summary>
        public string refMode;
        public bool cancel;
        
        public _DBMethLnkEvents_QueryFlowcellEvent(string refMode, bool cancel)
        {
            this.refMode = refMode; this.cancel = cancel;
        }
    }
    
    /// <summary>
    /// Arguments of CustCmdExit; one-way.
    /// </summary>
    public class _DBMethLnkEvents_CustCmdExitEvent
    {
        public int nId;
        public bool bPremature;
        public int nExitcode;
        
        public _DBMethLnkEvents_CustCmdExitEvent(int nId, bool bPremature, int nExitcode)
        {
            this.nId = nId; this.bPremature = bPremature; this.nExitcode = nExitcode;
        }
    }
    
    /// <summary>
    /// Arguments of CustCmdStart; nId and szCmdLine are input only.
    /// </summary>
    public class _DBMethLnkEvents_CustCmdStartEvent
    {
        public int nId;
        public string szCmdLine;
        /// <summary>
        /// Copied back into CustCmdStart's ref nExitAction after raising.
        /// </summary>
        public int nExitAction;
        
        public _DBMethLnkEvents_CustCmdStartEvent(int nId, string szCmdLine, int nExitAction)
        {
            this.nId = nId; this.szCmdLine = szCmdLine; this.nExitAction = nExitAction;
        }
    }
    
    /// <summary>
    /// Arguments of SubSeqReady; one-way.
    /// </summary>
    public class _DBMethLnkEvents_SubSeqReadyEvent
    {
        public string szFile;
        public int nSSErrorCode;
        
        public _DBMethLnkEvents_SubSeqReadyEvent(string szFile, int nSSErrorCode)
        {
            this.szFile = szFile; this.nSSErrorCode = nSSErrorCode;
        }
    }
    
    /// <summary>
    /// Arguments of IdleStart, raised through RaiseOnIdleStartEvent; one-way.
    /// </summary>
    public class _DBMethLnkEvents_IdleStartEvent
    {
        public string szSect;
        public string szProc;
        
        public _DBMethLnkEvents_IdleStartEvent(string szSect, string szProc)
        {
            this.szSect = szSect; this.szProc = szProc;
        }
    }
    
    /// <summary>
    /// Arguments of IdleEnd; one-way.
    /// </summary>
    public class _DBMethLnkEvents_IdleEndEvent
    {
        public int nExitcode;
        public string szSect;
        public string szProc;
        
        public _DBMethLnkEvents_IdleEndEvent(int nExitcode, string szSect, string szProc)
        {
            this.nExitcode = nExitcode; this.szSect = szSect; this.szProc = szProc;
        }
    }
    
    /// <summary>
    /// ClassInterfaceType.None exposes no class interface to COM, so COM callers reach this object
    /// only through the event interface it implements.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    public class AxBMethLnkEventMulticaster : BMETHLNKLib._DBMethLnkEvents
    {
        
        /// <summary>
        /// Set once in the constructor and used in every method, both as the RaiseOn target and as
        /// the sender; a null parent makes the first incoming event throw NullReferenceException.
        /// </summary>
        private AxBMethLnk parent;
        
        /// <summary>
        /// Keeps only the parent reference; nothing else is set up here.
        /// </summary>
        public AxBMethLnkEventMulticaster(AxBMethLnk parent)
        {
            this.parent = parent;
        }
        
        /// <summary>
        /// Events with no data get a fresh System.EventArgs on each call; AdjustReady, RunStart,
        /// HideMessage and TraceListClear all take this path.
        /// </summary>
        public virtual void AdjustReady()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnAdjustReady(parent, e);
        }
        
        /// <summary>
        /// Each one-way method follows this pattern: build the argument object from the parameters,
        /// pass it to the matching RaiseOn method, and return nothing to the caller.
        /// </summary>
        public virtual void PrerunReady(bool bError, int errorLine, int saveFlags, int noCycles, int estTime)
        {
            _DBMethLnkEvents_PrerunReadyEvent e = new _DBMethLnkEvents_PrerunReadyEvent(bError, errorLine, saveFlags, noCycles, estTime);
            parent.RaiseOnPrerunReady(parent, e);
        }
        
        public virtual void TestReady(bool bError, int errorLine, int saveFlags, int noCycles, int estTime)
        {
            _DBMethLnkEvents_TestReadyEvent e = new _DBMethLnkEvents_TestReadyEvent(bError, errorLine, saveFlags, noCycles, estTime);
            parent.RaiseOnTestReady(parent, e);
        }
        
        /// <summary>
        /// linkMeth is passed through exactly as received, null included.
        /// </summary>
        public virtual void RunReady(bool bError, int errorLine, int saveFlags, string linkMeth)
        {
            _DBMethLnkEvents_RunReadyEvent e = new _DBMethLnkEvents_RunReadyEvent(bError, errorLine, saveFlags, linkMeth);
            parent.RaiseOnRunReady(parent, e);
        }
        
        public virtual void RunStart()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnRunStart(parent, e);
        }
        
        /// <summary>
        /// Builds the event, raises it, then copies e.crvClientId back; the copy has to follow the
        /// RaiseOn call, or the caller would get the value from before raising, which is its own.
        /// </summary>
        public virtual void CycleStart(int cycle, ref string crvClientId)
        {
            _DBMethLnkEvents_CycleStartEvent e = new _DBMethLnkEvents_CycleStartEvent(cycle, crvClientId);
            parent.RaiseOnCycleStart(parent, e);
            crvClientId = e.crvClientId;
        }
        
        /// <summary>
        /// Same round trip as CycleStart, here for dipClientId.
        /// </summary>
        public virtual void Prepare4Dip(ref string dipClientId)
        {
            _DBMethLnkEvents_Prepare4DipEvent e = new _DBMethLnkEvents_Prepare4DipEvent(dipClientId);
            parent.RaiseOnPrepare4Dip(parent, e);
            dipClientId = e.dipClientId;
        }
        
        public virtual void NewWindow(int cycle, int wndId, string title)
        {
            _DBMethLnkEvents_NewWindowEvent e = new _DBMethLnkEvents_NewWindowEvent(cycle, wndId, title);
            parent.RaiseOnNewWindow(parent, e);
        }
        
        public virtual void ChartTitle(int cycle, int wndId, string title)
        {
            _DBMethLnkEvents_ChartTitleEvent e = new _DBMethLnkEvents_ChartTitleEvent(cycle, wndId, title);
            parent.RaiseOnChartTitle(parent, e);
        }
        
        /// <summary>
        /// All nine scale parameters go to the argument constructor by position, in interface
        /// order.
        /// </summary>
        public virtual void SetScale(int cycle, int wndId, int axisId, bool bAuto, double rMin, double rMax, bool bAutoTick, double rTick, string axisLabel)
        {
            _DBMethLnkEvents_SetScaleEvent e = new _DBMethLnkEvents_SetScaleEvent(cycle, wndId, axisId, bAuto, rMin, rMax, bAutoTick, rTick, axisLabel);
            parent.RaiseOnSetScale(parent, e);
        }
        
        public virtual void Keyword(int cycle, bool bSysInfo, string keyword, string value)
        {
            _DBMethLnkEvents_KeywordEvent e = new _DBMethLnkEvents_KeywordEvent(cycle, bSysInfo, keyword, value);
            parent.RaiseOnKeyword(parent, e);
        }
        
        /// <summary>
        /// Forwards all eight RPoint parameters unchanged; none is validated or read back.
        /// </summary>
        public virtual void RPoint(int time_ms, int refPtInx, int crvId, int window_ms, bool bBaseline, string id, int uniqueId, bool bWait)
        {
            _DBMethLnkEvents_RPointEvent e = new _DBMethLnkEvents_RPointEvent(time_ms, refPtInx, crvId, window_ms, bBaseline, id, uniqueId, bWait);
            parent.RaiseOnRPoint(parent, e);
        }
        
        public virtual void APoint(int time_ms, int refPtInx, int crvId, int timeExt_ms, int icptTime_ms, double offset, string id)
        {
            _DBMethLnkEvents_APointEvent e = new _DBMethLnkEvents_APointEvent(time_ms, refPtInx, crvId, timeExt_ms, icptTime_ms, offset, id);
            parent.RaiseOnAPoint(parent, e);
        }
        
        public virtual void CycleStartReady(int cycle)
        {
            _DBMethLnkEvents_CycleStartReadyEvent e = new _DBMethLnkEvents_CycleStartReadyEvent(cycle);
            parent.RaiseOnCycleStartReady(parent, e);
        }
        
        public virtual void CycleEnd(int cycle, int saveFlags)
        {
            _DBMethLnkEvents_CycleEndEvent e = new _DBMethLnkEvents_CycleEndEvent(cycle, saveFlags);
            parent.RaiseOnCycleEnd(parent, e);
        }
        
        /// <summary>
        /// Two ref values come back from one argument object, replyBtn first and then gotoLabelId,
        /// both read after RaiseOnAlert returns. For example, if replyBtn comes in as 0 and
        /// e.replyBtn is set to 2 during raising, the caller gets 2, while an untouched gotoLabelId
        /// returns as it came.
        /// </summary>
        public virtual void Alert(string template, ref int replyBtn, ref int gotoLabelId)
        {
            _DBMethLnkEvents_AlertEvent e = new _DBMethLnkEvents_AlertEvent(template, replyBtn, gotoLabelId);
            parent.RaiseOnAlert(parent, e);
            replyBtn = e.replyBtn;
            gotoLabelId = e.gotoLabelId;
        }
        
        /// <summary>
        /// Only replyBtn returns to the caller; msg and style go one way.
        /// </summary>
        public virtual void ErrorBox(string msg, int style, ref int replyBtn)
        {
            _DBMethLnkEvents_ErrorBoxEvent e = new _DBMethLnkEvents_ErrorBoxEvent(msg, style, replyBtn);
            parent.RaiseOnErrorBox(parent, e);
            replyBtn = e.replyBtn;
        }
        
        /// <summary>
        /// Same reply round trip as ErrorBox, but keyed by an error code instead of message text.
        /// </summary>
        public virtual void OS9ErrorBox(int errorCode, ref int replyBtn)
        {
            _DBMethLnkEvents_OS9ErrorBoxEvent e = new _DBMethLnkEvents_OS9ErrorBoxEvent(errorCode, replyBtn);
            parent.RaiseOnOS9ErrorBox(parent, e);
            replyBtn = e.replyBtn;
        }
        
        /// <summary>
        /// Reply round trip as in ErrorBox; errorCode, errorLine and bReport are one-way.
        /// </summary>
        public virtual void SeqErrorBox(int errorCode, int errorLine, bool bReport, ref int replyBtn)
        {
            _DBMethLnkEvents_SeqErrorBoxEvent e = new _DBMethLnkEvents_SeqErrorBoxEvent(errorCode, errorLine, bReport, replyBtn);
            parent.RaiseOnSeqErrorBox(parent, e);
            replyBtn = e.replyBtn;
        }
        
        public virtual void HideMessage()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnHideMessage(parent, e);
        }
        
        public virtual void ShowMessage(string template)
        {
            _DBMethLnkEvents_ShowMessageEvent e = new _DBMethLnkEvents_ShowMessageEvent(template);
            parent.RaiseOnShowMessage(parent, e);
        }
        
        /// <summary>
        /// Forwards through RaiseOnTraceEvent; the parent's method name carries the Event suffix
        /// here, as it does for IdleStart.
        /// </summary>
        public virtual void Trace(string traceStr)
        {
            _DBMethLnkEvents_TraceEvent e = new _DBMethLnkEvents_TraceEvent(traceStr);
            parent.RaiseOnTraceEvent(parent, e);
        }
        
        public virtual void TraceListClear()
        {
            System.EventArgs e = new System.EventArgs();
            parent.RaiseOnTraceListClear(parent, e);
        }
        
        public virtual void TraceListAdd(string traceStr, int markType)
        {
            _DBMethLnkEvents_TraceListAddEvent e = new _DBMethLnkEvents_TraceListAddEvent(traceStr, markType);
            parent.RaiseOnTraceListAdd(parent, e);
        }
        
        public virtual void TraceListMark(int markLine, int markType)
        {
            _DBMethLnkEvents_TraceListMarkEvent e = new _DBMethLnkEvents_TraceListMarkEvent(markLine, markType);
            parent.RaiseOnTraceListMark(parent, e);
        }
        
        /// <summary>
        /// The incoming bool seeds e.cancel, and whatever e.cancel holds after
        /// RaiseOnCleanWorkSpace returns is written back to the caller.
        /// </summary>
        public virtual void CleanWorkSpace(ref bool cancel)
        {
            _DBMethLnkEvents_CleanWorkSpaceEvent e = new _DBMethLnkEvents_CleanWorkSpaceEvent(cancel);
            parent.RaiseOnCleanWorkSpace(parent, e);
            cancel = e.cancel;
        }
        
        public virtual void RefPt(int refPtInx, int time_ms)
        {
            _DBMethLnkEvents_RefPtEvent e = new _DBMethLnkEvents_RefPtEvent(refPtInx, time_ms);
            parent.RaiseOnRefPt(parent, e);
        }
        
        public virtual void FileTag(string tag)
        {
            _DBMethLnkEvents_FileTagEvent e = new _DBMethLnkEvents_FileTagEvent(tag);
            parent.RaiseOnFileTag(parent, e);
        }
        
        /// <summary>
        /// commandLine, style and flags are only forwarded; this method runs nothing itself.
        /// </summary>
        public virtual void Exec(string commandLine, int style, int flags)
        {
            _DBMethLnkEvents_ExecEvent e = new _DBMethLnkEvents_ExecEvent(commandLine, style, flags);
            parent.RaiseOnExec(parent, e);
        }
        
        /// <summary>
        /// lines is both input and output; the value in e.lines after raising replaces the caller's
        /// string.
        /// </summary>
        public virtual void AppendLines(ref string lines)
        {
            _DBMethLnkEvents_AppendLinesEvent e = new _DBMethLnkEvents_AppendLinesEvent(lines);
            parent.RaiseOnAppendLines(parent, e);
            lines = e.lines;
        }
        
        public virtual void ReferenceMode(string szSetting)
        {
            _DBMethLnkEvents_ReferenceModeEvent e = new _DBMethLnkEvents_ReferenceModeEvent(szSetting);
            parent.RaiseOnReferenceMode(parent, e);
        }
        
        public virtual void PlaySound(string szSound, int dwFlags)
        {
            _DBMethLnkEvents_PlaySoundEvent e = new _DBMethLnkEvents_PlaySoundEvent(szSound, dwFlags);
            parent.RaiseOnPlaySound(parent, e);
        }
        
        /// <summary>
        /// Only cancel is written back; the three rack list strings are passed in, but any change
        /// made to them on the argument object is dropped.
        /// </summary>
        public virtual void QueryRack(string rack1List, string rack2List, string rackSList, ref bool cancel)
        {
            _DBMethLnkEvents_QueryRackEvent e = new _DBMethLnkEvents_QueryRackEvent(rack1List, rack2List, rackSList, cancel);
            parent.RaiseOnQueryRack(parent, e);
            cancel = e.cancel;
        }
        
        /// <summary>
        /// Copies refMode back and then cancel, both after raising, so each ref parameter ends with
        /// its field's final value.
        /// </summary>
        public virtual void QueryFlowcell(ref string refMode, ref bool cancel)
        {
            _DBMethLnkEvents_QueryFlowcellEvent e = new _DBMethLnkEvents_QueryFlowcellEvent(refMode, cancel);
            parent.RaiseOnQueryFlowcell(parent, e);
            refMode = e.refMode;
            cancel = e.cancel;
        }
        
        /// <summary>
        /// One-way; bPremature and nExitcode are forwarded exactly as received.
        /// </summary>
        public virtual void CustCmdExit(int nId, bool bPremature, int nExitcode)
        {
            _DBMethLnkEvents_CustCmdExitEvent e = new _DBMethLnkEvents_CustCmdExitEvent(nId, bPremature, nExitcode);
            parent.RaiseOnCustCmdExit(parent, e);
        }
        
        /// <summary>
        /// nExitAction is seeded from the caller and copied back after RaiseOnCustCmdStart; nId and
        /// szCmdLine are one-way.
        /// </summary>
        public virtual void CustCmdStart(int nId, string szCmdLine, ref int nExitAction)
        {
            _DBMethLnkEvents_CustCmdStartEvent e = new _DBMethLnkEvents_CustCmdStartEvent(nId, szCmdLine, nExitAction);
            parent.RaiseOnCustCmdStart(parent, e);
            nExitAction = e.nExitAction;
        }
        
        /// <summary>
        /// One-way; nSSErrorCode is forwarded without being interpreted.
        /// </summary>
        public virtual void SubSeqReady(string szFile, int nSSErrorCode)
        {
            _DBMethLnkEvents_SubSeqReadyEvent e = new _DBMethLnkEvents_SubSeqReadyEvent(szFile, nSSErrorCode);
            parent.RaiseOnSubSeqReady(parent, e);
        }
        
        /// <summary>
        /// Forwards through RaiseOnIdleStartEvent with both strings unchanged.
        /// </summary>
        public virtual void IdleStart(string szSect, string szProc)
        {
            _DBMethLnkEvents_IdleStartEvent e = new _DBMethLnkEvents_IdleStartEvent(szSect, szProc);
            parent.RaiseOnIdleStartEvent(parent, e);
        }
        
        /// <summary>
        /// One-way; forwards the exit code and both strings to RaiseOnIdleEnd.
        /// </summary>
        public virtual void IdleEnd(int nExitcode, string szSect, string szProc)
        {
            _DBMethLnkEvents_IdleEndEvent e = new _DBMethLnkEvents_IdleEndEvent(nExitcode, szSect, szProc);
            parent.RaiseOnIdleEnd(parent, e);
        }
    }
    
}
