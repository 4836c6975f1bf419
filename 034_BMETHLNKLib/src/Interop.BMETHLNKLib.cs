/*
 * Declares a COM interface that is called only through IDispatch, with each member bound to a
 * fixed DispId, so a COM caller reaches a method by its dispatch number rather than by its place
 * in the declaration. Strings cross as BSTRs. Parameters passed by ref let the implementer write a
 * value back to the caller, which is how the reply, cancel and identifier outputs return.
 */
namespace BMETHLNKLib
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport with this Guid binds the interface to an existing COM definition instead of
    /// creating a new managed one, and InterfaceIsIDispatch routes every call through
    /// IDispatch::Invoke; changing the Guid or any DispId breaks the match with that definition.
    /// </summary>
    [ComImport()]
    [Guid("FD1BFE82-6C5C-11D4-9EE1-00A024A67738")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible)]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _DBMethLnkEvents
    {
        #region Methods

        /// <summary>
        /// The DispIds run from 1 to 39, each used once but not in declaration order, so reordering
        /// members is harmless while renumbering one sends that call to a different method.
        /// </summary>
        [DispId(1)]
        void AdjustReady();

        [DispId(21)]
        void ShowMessage([MarshalAs(UnmanagedType.BStr)] string Template);

        [DispId(20)]
        void HideMessage();

        /// <summary>
        /// ReplyBtn and GotoLabelId are by reference, so whatever the handler assigns is returned
        /// to the caller when the call completes.
        /// </summary>
        [DispId(16)]
        void Alert(
            [MarshalAs(UnmanagedType.BStr)] string Template,
            ref int ReplyBtn,
            ref int GotoLabelId);

        [DispId(17)]
        void ErrorBox(
            [MarshalAs(UnmanagedType.BStr)] string Msg,
            int Style,
            ref int ReplyBtn);

        [DispId(18)]
        void OS9ErrorBox(
            int ErrorCode,
            ref int ReplyBtn);

        [DispId(19)]
        void SeqErrorBox(
            int ErrorCode,
            int ErrorLine,
            bool bReport,
            ref int ReplyBtn);

        /// <summary>
        /// Has the same parameter list as TestReady (DispId 3); only the DispId tells the two
        /// apart, so swapping those numbers would swap which method receives each call.
        /// </summary>
        [DispId(2)]
        void PrerunReady(
            bool bError,
            int ErrorLine,
            int SaveFlags,
            int NoCycles,
            int EstTime);

        [DispId(3)]
        void TestReady(
            bool bError,
            int ErrorLine,
            int SaveFlags,
            int NoCycles,
            int EstTime);

        [DispId(4)]
        void RunReady(
            bool bError,
            int ErrorLine,
            int SaveFlags,
            [MarshalAs(UnmanagedType.BStr)] string LinkMeth);

        [DispId(5)]
        void RunStart();

        [DispId(14)]
        void CycleStartReady(int Cycle);

        /// <summary>
        /// CrvClientId is a ref BSTR, so the callee can replace the string and the caller reads the
        /// new value after return.
        /// </summary>
        [DispId(6)]
        void CycleStart(
            int Cycle,
            [MarshalAs(UnmanagedType.BStr)] ref string CrvClientId);

        [DispId(15)]
        void CycleEnd(
            int Cycle,
            int SaveFlags);

        [DispId(37)]
        void SubSeqReady(
            [MarshalAs(UnmanagedType.BStr)] string szFile,
            int nSSErrorCode);

        [DispId(38)]
        void IdleStart(
            [MarshalAs(UnmanagedType.BStr)] string szSect,
            [MarshalAs(UnmanagedType.BStr)] string szProc);

        [DispId(39)]
        void IdleEnd(
            int nExitcode,
            [MarshalAs(UnmanagedType.BStr)] string szSect,
            [MarshalAs(UnmanagedType.BStr)] string szProc);

        /// <summary>
        /// As in CycleStart, the single string is passed by reference so a replacement can flow
        /// back to the caller.
        /// </summary>
        [DispId(7)]
        void Prepare4Dip([MarshalAs(UnmanagedType.BStr)] ref string DipClientId);

        [DispId(8)]
        void NewWindow(
            int Cycle,
            int WndId,
            [MarshalAs(UnmanagedType.BStr)] string Title);

        [DispId(9)]
        void ChartTitle(
            int Cycle,
            int WndId,
            [MarshalAs(UnmanagedType.BStr)] string Title);

        [DispId(10)]
        void SetScale(
            int Cycle,
            int WndId,
            int AxisId,
            bool bAuto,
            double rMin,
            double rMax,
            bool bAutoTick,
            double rTick,
            [MarshalAs(UnmanagedType.BStr)] string AxisLabel);

        [DispId(11)]
        void Keyword(
            int Cycle,
            bool bSysInfo,
            [MarshalAs(UnmanagedType.BStr)] string Keyword,
            [MarshalAs(UnmanagedType.BStr)] string Value);

        [DispId(12)]
        void RPoint(
            int Time_ms,
            int RefPtInx,
            int CrvId,
            int Window_ms,
            bool bBaseline,
            [MarshalAs(UnmanagedType.BStr)] string Id,
            int UniqueId,
            bool bWait);

        [DispId(13)]
        void APoint(
            int Time_ms,
            int RefPtInx,
            int CrvId,
            int TimeExt_ms,
            int IcptTime_ms,
            double Offset,
            [MarshalAs(UnmanagedType.BStr)] string Id);

        [DispId(22)]
        void Trace([MarshalAs(UnmanagedType.BStr)] string TraceStr);

        [DispId(23)]
        void TraceListClear();

        [DispId(24)]
        void TraceListAdd(
            [MarshalAs(UnmanagedType.BStr)] string TraceStr,
            int MarkType);

        [DispId(25)]
        void TraceListMark(
            int MarkLine,
            int MarkType);

        /// <summary>
        /// Cancel is a ref bool, so a value set by the implementer is what the caller sees once the
        /// call returns.
        /// </summary>
        [DispId(26)]
        void CleanWorkSpace(ref bool Cancel);

        [DispId(27)]
        void RefPt(
            int RefPtInx,
            int Time_ms);

        [DispId(28)]
        void FileTag([MarshalAs(UnmanagedType.BStr)] string Tag);

        [DispId(29)]
        void Exec(
            [MarshalAs(UnmanagedType.BStr)] string CommandLine,
            int Style,
            int Flags);

        [DispId(30)]
        void AppendLines(
            [MarshalAs(UnmanagedType.BStr)] ref string Lines);

        [DispId(31)]
        void ReferenceMode([MarshalAs(UnmanagedType.BStr)] string szSetting);

        [DispId(32)]
        void PlaySound(
            [MarshalAs(UnmanagedType.BStr)] string szSound,
            int dwFlags);

        /// <summary>
        /// The three rack lists are inputs only; Cancel is the single value that can flow back.
        /// </summary>
        [DispId(33)]
        void QueryRack(
            [MarshalAs(UnmanagedType.BStr)] string Rack1List,
            [MarshalAs(UnmanagedType.BStr)] string Rack2List,
            [MarshalAs(UnmanagedType.BStr)] string RackSList,
            ref bool Cancel);

        /// <summary>
        /// RefMode and Cancel are both by reference, so one call can return a chosen mode string
        /// and a cancel decision together.
        /// </summary>
        [DispId(34)]
        void QueryFlowcell(
            [MarshalAs(UnmanagedType.BStr)] ref string RefMode,
            ref bool Cancel);

        [DispId(35)]
        void CustCmdExit(
            int nId,
            bool bPremature,
            int nExitcode);

        /// <summary>
        /// nExitAction is by reference and keeps the caller's value unless the implementer assigns
        /// it.
        /// </summary>
        [DispId(36)]
        void CustCmdStart(
            int nId,
            [MarshalAs(UnmanagedType.BStr)] string szCmdLine,
            ref int nExitAction);

        #endregion Methods

    }
}
