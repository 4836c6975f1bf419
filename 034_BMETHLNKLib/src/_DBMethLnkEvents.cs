/*
 * Defines one delegate type for each method of _DBMethLnkEvents, each with the same name stem and
 * an identical parameter list, including the BSTR marshalling and the by-ref parameters. Any
 * method with a matching signature can therefore act as a handler for the corresponding interface
 * callback, and the ref parameters keep their write-back meaning. ComVisible(false) on every
 * delegate keeps these managed types from being exposed to COM themselves.
 */
namespace BMETHLNKLib
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The MarshalAs attributes on delegate parameters take effect only if the delegate is
    /// marshalled to unmanaged code; within managed code the string passes as an ordinary
    /// reference.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_APointEventHandler(
        int Time_ms,
        int RefPtInx,
        int CrvId,
        int TimeExt_ms,
        int IcptTime_ms,
        double Offset,
        [MarshalAs(UnmanagedType.BStr)] string Id);

    /// <summary>
    /// Parameterless, like AdjustReady itself; HideMessage, RunStart and TraceListClear have the
    /// same shape.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_AdjustReadyEventHandler();

    /// <summary>
    /// When several handlers are combined into one multicast delegate, all of them share the ref
    /// arguments, so each handler sees ReplyBtn and GotoLabelId as the previous one left them, and
    /// the caller receives the last handler's values.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_AlertEventHandler(
        [MarshalAs(UnmanagedType.BStr)] string Template,
        ref int ReplyBtn,
        ref int GotoLabelId);

    /// <summary>
    /// Lines is by reference, so a handler can replace the whole text, and the new string is what
    /// the caller reads after the call.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_AppendLinesEventHandler([MarshalAs(UnmanagedType.BStr)] ref string Lines);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_ChartTitleEventHandler(
        int Cycle,
        int WndId,
        [MarshalAs(UnmanagedType.BStr)] string Title);

    /// <summary>
    /// With several subscribers, one handler that sets Cancel to true can be overridden by a later
    /// handler that sets it to false, since they all write the same variable.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_CleanWorkSpaceEventHandler(ref bool Cancel);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_CustCmdExitEventHandler(
        int nId,
        bool bPremature,
        int nExitcode);

    /// <summary>
    /// nExitAction starts as whatever the caller passed; a handler that never assigns it leaves
    /// that value unchanged.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_CustCmdStartEventHandler(
        int nId,
        [MarshalAs(UnmanagedType.BStr)] string szCmdLine,
        ref int nExitAction);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_CycleEndEventHandler(
        int Cycle,
        int SaveFlags);

    /// <summary>
    /// Follows the same ref-string pattern as Prepare4Dip and AppendLines: the caller sees any
    /// replacement string after the call.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_CycleStartEventHandler(
        int Cycle,
        [MarshalAs(UnmanagedType.BStr)] ref string CrvClientId);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_CycleStartReadyEventHandler(int Cycle);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_ErrorBoxEventHandler(
        [MarshalAs(UnmanagedType.BStr)] string Msg,
        int Style,
        ref int ReplyBtn);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_ExecEventHandler(
        [MarshalAs(UnmanagedType.BStr)] string CommandLine,
        int Style,
        int Flags);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_FileTagEventHandler([MarshalAs(UnmanagedType.BStr)] string Tag);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_HideMessageEventHandler();

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_IdleEndEventHandler(
        int nExitcode,
        [MarshalAs(UnmanagedType.BStr)] string szSect,
        [MarshalAs(UnmanagedType.BStr)] string szProc);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_IdleStartEventHandler(
        [MarshalAs(UnmanagedType.BStr)] string szSect,
        [MarshalAs(UnmanagedType.BStr)] string szProc);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_KeywordEventHandler(
        int Cycle,
        bool bSysInfo,
        [MarshalAs(UnmanagedType.BStr)] string Keyword,
        [MarshalAs(UnmanagedType.BStr)] string Value);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_NewWindowEventHandler(
        int Cycle,
        int WndId,
        [MarshalAs(UnmanagedType.BStr)] string Title);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_OS9ErrorBoxEventHandler(
        int ErrorCode,
        ref int ReplyBtn);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_PlaySoundEventHandler(
        [MarshalAs(UnmanagedType.BStr)] string szSound,
        int dwFlags);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_Prepare4DipEventHandler([MarshalAs(UnmanagedType.BStr)] ref string DipClientId);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_PrerunReadyEventHandler(
        bool bError,
        int ErrorLine,
        int SaveFlags,
        int NoCycles,
        int EstTime);

    /// <summary>
    /// RefMode and Cancel are both by reference, so a single handler call can return both a mode
    /// string and a cancel decision.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_QueryFlowcellEventHandler(
        [MarshalAs(UnmanagedType.BStr)] ref string RefMode,
        ref bool Cancel);

    /// <summary>
    /// The three lists arrive by value; only Cancel flows back.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_QueryRackEventHandler(
        [MarshalAs(UnmanagedType.BStr)] string Rack1List,
        [MarshalAs(UnmanagedType.BStr)] string Rack2List,
        [MarshalAs(UnmanagedType.BStr)] string RackSList,
        ref bool Cancel);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_RPointEventHandler(
        int Time_ms,
        int RefPtInx,
        int CrvId,
        int Window_ms,
        bool bBaseline,
        [MarshalAs(UnmanagedType.BStr)] string Id,
        int UniqueId,
        bool bWait);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_RefPtEventHandler(
        int RefPtInx,
        int Time_ms);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_ReferenceModeEventHandler([MarshalAs(UnmanagedType.BStr)] string szSetting);

    /// <summary>
    /// Unlike PrerunReady and TestReady, this carries a string where those carry the cycle count
    /// and estimated time.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_RunReadyEventHandler(
        bool bError,
        int ErrorLine,
        int SaveFlags,
        [MarshalAs(UnmanagedType.BStr)] string LinkMeth);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_RunStartEventHandler();

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_SeqErrorBoxEventHandler(
        int ErrorCode,
        int ErrorLine,
        bool bReport,
        ref int ReplyBtn);

    /// <summary>
    /// All nine parameters are by value, so a handler cannot send adjusted scale values back
    /// through this delegate.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_SetScaleEventHandler(
        int Cycle,
        int WndId,
        int AxisId,
        bool bAuto,
        double rMin,
        double rMax,
        bool bAutoTick,
        double rTick,
        [MarshalAs(UnmanagedType.BStr)] string AxisLabel);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_ShowMessageEventHandler([MarshalAs(UnmanagedType.BStr)] string Template);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_SubSeqReadyEventHandler(
        [MarshalAs(UnmanagedType.BStr)] string szFile,
        int nSSErrorCode);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_TestReadyEventHandler(
        bool bError,
        int ErrorLine,
        int SaveFlags,
        int NoCycles,
        int EstTime);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_TraceEventHandler([MarshalAs(UnmanagedType.BStr)] string TraceStr);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_TraceListAddEventHandler(
        [MarshalAs(UnmanagedType.BStr)] string TraceStr,
        int MarkType);

    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_TraceListClearEventHandler();

    /// <summary>
    /// Both values are by value, so nothing is returned to the caller.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DBMethLnkEvents_TraceListMarkEventHandler(
        int MarkLine,
        int MarkType);
}
