/*
 * Receives event calls through the _DBMethLnkEvents interface and forwards each one to a matching
 * public delegate field, so outside code can react by assigning handlers to those fields. Each
 * interface method checks its own field and, when it holds a handler, calls it with the same
 * arguments in the same order. When the field is null, the call does nothing and returns.
 * Parameters passed by ref go to the handler by reference, so any value the handler writes goes
 * back to the caller. The constructor leaves every field null and the cookie zero, so no event
 * does anything until a handler is assigned.
 */
namespace BMETHLNKLib
{
    using System.Diagnostics;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterfaceType.None stops COM from generating a class interface, so COM clients reach
    /// this object only through the interfaces it implements. FHidden marks the type as hidden in
    /// its type library. Being sealed, the class can't be subclassed to change how events are
    /// forwarded.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class _DBMethLnkEvents_SinkHelper : _DBMethLnkEvents
    {
        /// <summary>
        /// Each m_...Delegate field holds the handler for the interface method of the same name.
        /// Assigning a field replaces whatever handler was there before, while Delegate.Combine
        /// chains several handlers into one multicast delegate. A null field means that event is
        /// ignored.
        /// </summary>
        public _DBMethLnkEvents_AdjustReadyEventHandler m_AdjustReadyDelegate;

        public _DBMethLnkEvents_PrerunReadyEventHandler m_PrerunReadyDelegate;

        public _DBMethLnkEvents_TestReadyEventHandler m_TestReadyDelegate;

        public _DBMethLnkEvents_RunReadyEventHandler m_RunReadyDelegate;

        public _DBMethLnkEvents_RunStartEventHandler m_RunStartDelegate;

        public _DBMethLnkEvents_CycleStartEventHandler m_CycleStartDelegate;

        public _DBMethLnkEvents_Prepare4DipEventHandler m_Prepare4DipDelegate;

        public _DBMethLnkEvents_NewWindowEventHandler m_NewWindowDelegate;

        public _DBMethLnkEvents_ChartTitleEventHandler m_ChartTitleDelegate;

        public _DBMethLnkEvents_SetScaleEventHandler m_SetScaleDelegate;

        public _DBMethLnkEvents_KeywordEventHandler m_KeywordDelegate;

        public _DBMethLnkEvents_RPointEventHandler m_RPointDelegate;

        public _DBMethLnkEvents_APointEventHandler m_APointDelegate;

        public _DBMethLnkEvents_CycleStartReadyEventHandler m_CycleStartReadyDelegate;

        public _DBMethLnkEvents_CycleEndEventHandler m_CycleEndDelegate;

        /// <summary>
        /// Alert hands its two ref ints to this handler, which can write values the caller then
        /// reads back.
        /// </summary>
        public _DBMethLnkEvents_AlertEventHandler m_AlertDelegate;

        public _DBMethLnkEvents_ErrorBoxEventHandler m_ErrorBoxDelegate;

        public _DBMethLnkEvents_OS9ErrorBoxEventHandler m_OS9ErrorBoxDelegate;

        public _DBMethLnkEvents_SeqErrorBoxEventHandler m_SeqErrorBoxDelegate;

        public _DBMethLnkEvents_HideMessageEventHandler m_HideMessageDelegate;

        public _DBMethLnkEvents_ShowMessageEventHandler m_ShowMessageDelegate;

        public _DBMethLnkEvents_TraceEventHandler m_TraceDelegate;

        public _DBMethLnkEvents_TraceListClearEventHandler m_TraceListClearDelegate;

        public _DBMethLnkEvents_TraceListAddEventHandler m_TraceListAddDelegate;

        public _DBMethLnkEvents_TraceListMarkEventHandler m_TraceListMarkDelegate;

        public _DBMethLnkEvents_CleanWorkSpaceEventHandler m_CleanWorkSpaceDelegate;

        public _DBMethLnkEvents_RefPtEventHandler m_RefPtDelegate;

        public _DBMethLnkEvents_FileTagEventHandler m_FileTagDelegate;

        public _DBMethLnkEvents_ExecEventHandler m_ExecDelegate;

        public _DBMethLnkEvents_AppendLinesEventHandler m_AppendLinesDelegate;

        public _DBMethLnkEvents_ReferenceModeEventHandler m_ReferenceModeDelegate;

        public _DBMethLnkEvents_PlaySoundEventHandler m_PlaySoundDelegate;

        public _DBMethLnkEvents_QueryRackEventHandler m_QueryRackDelegate;

        public _DBMethLnkEvents_QueryFlowcellEventHandler m_QueryFlowcellDelegate;

        public _DBMethLnkEvents_CustCmdExitEventHandler m_CustCmdExitDelegate;

        public _DBMethLnkEvents_CustCmdStartEventHandler m_CustCmdStartDelegate;

        public _DBMethLnkEvents_SubSeqReadyEventHandler m_SubSeqReadyDelegate;

        public _DBMethLnkEvents_IdleStartEventHandler m_IdleStartDelegate;

        public _DBMethLnkEvents_IdleEndEventHandler m_IdleEndDelegate;

        /// <summary>
        /// The constructor sets this cookie to zero. Nothing in this class reads or changes it
        /// after that, so any other value is written by code outside this class.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// Every event method below follows this pattern: it calls the handler only when the field
        /// is non-null, so an event with no handler returns quietly instead of throwing a
        /// NullReferenceException.
        /// </summary>
        public void AdjustReady()
        {
            if (this.m_AdjustReadyDelegate != null)
            {
                this.m_AdjustReadyDelegate();
            }
        }

        public void PrerunReady(bool a, int b, int c, int d, int e)
        {
            if (this.m_PrerunReadyDelegate != null)
            {
                this.m_PrerunReadyDelegate(a, b, c, d, e);
            }
        }

        public void TestReady(bool a, int b, int c, int d, int e)
        {
            if (this.m_TestReadyDelegate != null)
            {
                this.m_TestReadyDelegate(a, b, c, d, e);
            }
        }

        public void RunReady(bool a, int b, int c, string d)
        {
            if (this.m_RunReadyDelegate != null)
            {
                this.m_RunReadyDelegate(a, b, c, d);
            }
        }

        public void RunStart()
        {
            if (this.m_RunStartDelegate != null)
            {
                this.m_RunStartDelegate();
            }
        }

        /// <summary>
        /// b is passed by reference, so a handler can replace the string the caller gets back. With
        /// no handler, b comes back exactly as it was passed in.
        /// </summary>
        public void CycleStart(int a, ref string b)
        {
            if (this.m_CycleStartDelegate != null)
            {
                this.m_CycleStartDelegate(a, ref b);
            }
        }

        public void Prepare4Dip(ref string a)
        {
            if (this.m_Prepare4DipDelegate != null)
            {
                this.m_Prepare4DipDelegate(ref a);
            }
        }

        public void NewWindow(int a, int b, string c)
        {
            if (this.m_NewWindowDelegate != null)
            {
                this.m_NewWindowDelegate(a, b, c);
            }
        }

        public void ChartTitle(int a, int b, string c)
        {
            if (this.m_ChartTitleDelegate != null)
            {
                this.m_ChartTitleDelegate(a, b, c);
            }
        }

        /// <summary>
        /// All nine arguments go to the handler unchanged and in the same positions; this method
        /// does no range checking or conversion of the doubles or flags.
        /// </summary>
        public void SetScale(int a, int b, int c, bool d, double e, double f, bool g, double h, string i)
        {
            if (this.m_SetScaleDelegate != null)
            {
                this.m_SetScaleDelegate(a, b, c, d, e, f, g, h, i);
            }
        }

        public void Keyword(int a, bool b, string c, string d)
        {
            if (this.m_KeywordDelegate != null)
            {
                this.m_KeywordDelegate(a, b, c, d);
            }
        }

        public void RPoint(int a, int b, int c, int d, bool e, string f, int g, bool h)
        {
            if (this.m_RPointDelegate != null)
            {
                this.m_RPointDelegate(a, b, c, d, e, f, g, h);
            }
        }

        public void APoint(int a, int b, int c, int d, int e, double f, string g)
        {
            if (this.m_APointDelegate != null)
            {
                this.m_APointDelegate(a, b, c, d, e, f, g);
            }
        }

        public void CycleStartReady(int a)
        {
            if (this.m_CycleStartReadyDelegate != null)
            {
                this.m_CycleStartReadyDelegate(a);
            }
        }

        public void CycleEnd(int a, int b)
        {
            if (this.m_CycleEndDelegate != null)
            {
                this.m_CycleEndDelegate(a, b);
            }
        }

        /// <summary>
        /// b and c are forwarded by reference. For example, if the caller passes b = 1 and c = 2
        /// and no handler is set, both still hold 1 and 2 on return. If a multicast handler is
        /// assigned, each handler in the chain sees the values the previous one wrote.
        /// </summary>
        public void Alert(string a, ref int b, ref int c)
        {
            if (this.m_AlertDelegate != null)
            {
                this.m_AlertDelegate(a, ref b, ref c);
            }
        }

        /// <summary>
        /// Only c is by reference, so a handler can answer through c, while a and b go in as plain
        /// values. With no handler, c keeps the value the caller passed.
        /// </summary>
        public void ErrorBox(string a, int b, ref int c)
        {
            if (this.m_ErrorBoxDelegate != null)
            {
                this.m_ErrorBoxDelegate(a, b, ref c);
            }
        }

        /// <summary>
        /// b is the single ref value here, and it reaches the caller only if a handler writes it.
        /// </summary>
        public void OS9ErrorBox(int a, ref int b)
        {
            if (this.m_OS9ErrorBoxDelegate != null)
            {
                this.m_OS9ErrorBoxDelegate(a, ref b);
            }
        }

        /// <summary>
        /// d is by reference and is returned to the caller after the handler runs. a, b and c are
        /// passed by value.
        /// </summary>
        public void SeqErrorBox(int a, int b, bool c, ref int d)
        {
            if (this.m_SeqErrorBoxDelegate != null)
            {
                this.m_SeqErrorBoxDelegate(a, b, c, ref d);
            }
        }

        public void HideMessage()
        {
            if (this.m_HideMessageDelegate != null)
            {
                this.m_HideMessageDelegate();
            }
        }

        public void ShowMessage(string a)
        {
            if (this.m_ShowMessageDelegate != null)
            {
                this.m_ShowMessageDelegate(a);
            }
        }

        public void Trace(string a)
        {
            if (this.m_TraceDelegate != null)
            {
                this.m_TraceDelegate(a);
            }
        }

        public void TraceListClear()
        {
            if (this.m_TraceListClearDelegate != null)
            {
                this.m_TraceListClearDelegate();
            }
        }

        public void TraceListAdd(string a, int b)
        {
            if (this.m_TraceListAddDelegate != null)
            {
                this.m_TraceListAddDelegate(a, b);
            }
        }

        public void TraceListMark(int a, int b)
        {
            if (this.m_TraceListMarkDelegate != null)
            {
                this.m_TraceListMarkDelegate(a, b);
            }
        }

        /// <summary>
        /// a is a ref bool. A handler can flip it to tell the caller what to do, but with no
        /// handler the caller's value is returned untouched.
        /// </summary>
        public void CleanWorkSpace(ref bool a)
        {
            if (this.m_CleanWorkSpaceDelegate != null)
            {
                this.m_CleanWorkSpaceDelegate(ref a);
            }
        }

        public void RefPt(int a, int b)
        {
            if (this.m_RefPtDelegate != null)
            {
                this.m_RefPtDelegate(a, b);
            }
        }

        public void FileTag(string a)
        {
            if (this.m_FileTagDelegate != null)
            {
                this.m_FileTagDelegate(a);
            }
        }

        public void Exec(string a, int b, int c)
        {
            if (this.m_ExecDelegate != null)
            {
                this.m_ExecDelegate(a, b, c);
            }
        }

        /// <summary>
        /// a handler can return a different string through a, replacing the caller's text.
        /// </summary>
        public void AppendLines(ref string a)
        {
            if (this.m_AppendLinesDelegate != null)
            {
                this.m_AppendLinesDelegate(ref a);
            }
        }

        public void ReferenceMode(string a)
        {
            if (this.m_ReferenceModeDelegate != null)
            {
                this.m_ReferenceModeDelegate(a);
            }
        }

        public void PlaySound(string a, int b)
        {
            if (this.m_PlaySoundDelegate != null)
            {
                this.m_PlaySoundDelegate(a, b);
            }
        }

        /// <summary>
        /// Only d travels back to the caller. The three strings are inputs the handler can read but
        /// can't replace for the caller.
        /// </summary>
        public void QueryRack(string a, string b, string c, ref bool d)
        {
            if (this.m_QueryRackDelegate != null)
            {
                this.m_QueryRackDelegate(a, b, c, ref d);
            }
        }

        /// <summary>
        /// Both arguments are by reference, so a single handler call can return a new string and a
        /// flag together. If the handler throws after writing one of them, the exception propagates
        /// out of this method to the caller.
        /// </summary>
        public void QueryFlowcell(ref string a, ref bool b)
        {
            if (this.m_QueryFlowcellDelegate != null)
            {
                this.m_QueryFlowcellDelegate(ref a, ref b);
            }
        }

        public void CustCmdExit(int a, bool b, int c)
        {
            if (this.m_CustCmdExitDelegate != null)
            {
                this.m_CustCmdExitDelegate(a, b, c);
            }
        }

        /// <summary>
        /// c is the only ref value and may be rewritten by the handler before the call returns.
        /// </summary>
        public void CustCmdStart(int a, string b, ref int c)
        {
            if (this.m_CustCmdStartDelegate != null)
            {
                this.m_CustCmdStartDelegate(a, b, ref c);
            }
        }

        public void SubSeqReady(string a, int b)
        {
            if (this.m_SubSeqReadyDelegate != null)
            {
                this.m_SubSeqReadyDelegate(a, b);
            }
        }

        public void IdleStart(string a, string b)
        {
            if (this.m_IdleStartDelegate != null)
            {
                this.m_IdleStartDelegate(a, b);
            }
        }

        /// <summary>
        /// Like every method above, this forwards a, b and c unchanged when a handler is set and
        /// does nothing otherwise.
        /// </summary>
        public void IdleEnd(int a, string b, string c)
        {
            if (this.m_IdleEndDelegate != null)
            {
                this.m_IdleEndDelegate(a, b, c);
            }
        }

        /// <summary>
        /// Because this constructor is internal, only code in the same assembly can create the
        /// helper. The assignments set the cookie to zero and every handler field to null, so a new
        /// instance ignores every event until outside code assigns handlers.
        /// </summary>
        internal _DBMethLnkEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_AdjustReadyDelegate = null;
            this.m_PrerunReadyDelegate = null;
            this.m_TestReadyDelegate = null;
            this.m_RunReadyDelegate = null;
            this.m_RunStartDelegate = null;
            this.m_CycleStartDelegate = null;
            this.m_Prepare4DipDelegate = null;
            this.m_NewWindowDelegate = null;
            this.m_ChartTitleDelegate = null;
            this.m_SetScaleDelegate = null;
            this.m_KeywordDelegate = null;
            this.m_RPointDelegate = null;
            this.m_APointDelegate = null;
            this.m_CycleStartReadyDelegate = null;
            this.m_CycleEndDelegate = null;
            this.m_AlertDelegate = null;
            this.m_ErrorBoxDelegate = null;
            this.m_OS9ErrorBoxDelegate = null;
            this.m_SeqErrorBoxDelegate = null;
            this.m_HideMessageDelegate = null;
            this.m_ShowMessageDelegate = null;
            this.m_TraceDelegate = null;
            this.m_TraceListClearDelegate = null;
            this.m_TraceListAddDelegate = null;
            this.m_TraceListMarkDelegate = null;
            this.m_CleanWorkSpaceDelegate = null;
            this.m_RefPtDelegate = null;
            this.m_FileTagDelegate = null;
            this.m_ExecDelegate = null;
            this.m_AppendLinesDelegate = null;
            this.m_ReferenceModeDelegate = null;
            this.m_PlaySoundDelegate = null;
            this.m_QueryRackDelegate = null;
            this.m_QueryFlowcellDelegate = null;
            this.m_CustCmdExitDelegate = null;
            this.m_CustCmdStartDelegate = null;
            this.m_SubSeqReadyDelegate = null;
            this.m_IdleStartDelegate = null;
            this.m_IdleEndDelegate = null;
        }
    }
}
