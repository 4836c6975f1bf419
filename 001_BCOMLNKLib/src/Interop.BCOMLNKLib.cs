/*
 * Lets .NET code drive a COM object through dispatch-only calls and receive its six outgoing
 * events as ordinary .NET events. Callers use BComLnkClass or the BComLnk interface, and every
 * extern member is forwarded by the runtime to the COM object by its DispId. Subscribing to an
 * event goes through _DBComLnkEvents_EventProvider. On the first subscription it finds the
 * connection point for _DBComLnkEvents on the object's IConnectionPointContainer, then registers
 * one _DBComLnkEvents_SinkHelper per handler. When the object raises an event, each registered
 * sink passes the arguments to the single delegate it holds. Removing the last handler of any kind
 * releases the connection point, so the next subscription looks it up again.
 */
namespace BCOMLNKLib
{
    /// <summary>
    /// Receives _DBComLnkEvents callbacks from the COM object and forwards them to one .NET
    /// delegate. The provider's add methods create one instance per subscription and set just one
    /// delegate field on it. Every other callback on that instance finds its field null and does
    /// nothing. FHidden keeps the type out of type-library browsing, and ClassInterfaceType.None
    /// means COM sees only the event interface this class implements, not a generated class
    /// interface.
    /// </summary>
    [global::System.Runtime.InteropServices.TypeLibType(global::System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    [global::System.Runtime.InteropServices.ClassInterface(global::System.Runtime.InteropServices.ClassInterfaceType.None)]
    public sealed class _DBComLnkEvents_SinkHelper : _DBComLnkEvents
    {
        /// <summary>
        /// Target of the Connection callback. Like the other five delegate fields, it stays null
        /// unless the matching add method on the provider assigned it, and a null field makes the
        /// matching callback return without doing anything.
        /// </summary>
        public _DBComLnkEvents_ConnectionEventHandler m_ConnectionDelegate;
        public _DBComLnkEvents_ExitcodeEventHandler m_ExitcodeDelegate;
        public _DBComLnkEvents_StdoutEventHandler m_StdoutDelegate;
        public _DBComLnkEvents_ProgressEventHandler m_ProgressDelegate;
        /// <summary>
        /// Set only by add_LoadMsg; holds the single handler that LoadMsg below passes its string
        /// to.
        /// </summary>
        public _DBComLnkEvents_LoadMsgEventHandler m_LoadMsgDelegate;
        /// <summary>
        /// Takes two ref parameters, so whatever the handler assigns to them is written back into
        /// the COM call's arguments by Error below.
        /// </summary>
        public _DBComLnkEvents_ErrorEventHandler m_ErrorDelegate;
        /// <summary>
        /// Cookie returned by IConnectionPoint.Advise for this sink. It is 0 until the provider
        /// stores the real value, and remove methods pass it to Unadvise to detach exactly this
        /// sink and no other.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// Called by the COM object through _DBComLnkEvents. It passes the short value unchanged to
        /// the handler, or does nothing when this sink was registered for a different event.
        /// </summary>
        public void Connection(short a)
        {
            if (m_ConnectionDelegate != null)
            {
                m_ConnectionDelegate(a);
                return;
            }
        }
        /// <summary>
        /// Forwards both arguments in their original order; for example, a call Exitcode(3, true)
        /// reaches the handler as (3, true).
        /// </summary>
        public void Exitcode(int a, bool b)
        {
            if (m_ExitcodeDelegate != null)
            {
                m_ExitcodeDelegate(a, b);
                return;
            }
        }
        /// <summary>
        /// Passes the string through as received; a null string from the caller reaches the handler
        /// as null.
        /// </summary>
        public void Stdout(string a)
        {
            if (m_StdoutDelegate != null)
            {
                m_StdoutDelegate(a);
                return;
            }
        }
        /// <summary>
        /// Forwards the int untouched. No range check or scaling happens here, so any value the
        /// object sends reaches the handler.
        /// </summary>
        public void Progress(int a)
        {
            if (m_ProgressDelegate != null)
            {
                m_ProgressDelegate(a);
                return;
            }
        }
        /// <summary>
        /// Same forwarding pattern as Stdout, for the LoadMsg event.
        /// </summary>
        public void LoadMsg(string a)
        {
            if (m_LoadMsgDelegate != null)
            {
                m_LoadMsgDelegate(a);
                return;
            }
        }
        /// <summary>
        /// Passes b and g by reference into the handler, so the handler's assignments flow back to
        /// the COM caller. For example, a handler that sets g = true returns true in the
        /// CancelDisplay argument of _DBComLnkEvents.Error, and a new string assigned to b replaces
        /// the Description the object passed in.
        /// </summary>
        public void Error(short a, ref string b, int c, string d, string e, int f, ref bool g)
        {
            if (m_ErrorDelegate != null)
            {
                m_ErrorDelegate(a, ref b, c, d, e, f, ref g);
                return;
            }
        }
        /// <summary>
        /// Internal, so only code in this assembly, such as the provider, creates sinks. Every
        /// delegate starts null and the cookie starts at 0 until Advise fills it in.
        /// </summary>
        internal _DBComLnkEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_ConnectionDelegate = null;
            m_ExitcodeDelegate = null;
            m_StdoutDelegate = null;
            m_ProgressDelegate = null;
            m_LoadMsgDelegate = null;
            m_ErrorDelegate = null;
        }
    }
    sealed partial class _DBComLnkEvents_EventProvider : global::BCOMLNKLib._DBComLnkEvents_Event, global::System.IDisposable
    {
        /// <summary>
        /// Set once by the constructor. Init needs it to locate the connection point, so the
        /// constructor must run before any add method is called.
        /// </summary>
        private global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Shared list of sinks for all six events, in the order they were added. It is null before
        /// the first add and again after the last sink is removed. Remove methods use its count to
        /// decide when to release the connection point.
        /// </summary>
        private global::System.Collections.ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null means not yet looked up, or released after the last removal. Every add method
        /// checks it and calls Init when it is null.
        /// </summary>
        private global::System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Looks up the connection point for the event interface and starts a fresh sink list. It
        /// runs under the caller's Monitor lock, only when m_ConnectionPoint is null.
        /// </summary>
        private void Init()
        {
            global::System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
            // These values are the same IID as the Guid attribute on _DBComLnkEvents, so the
            // lookup asks the object for the connection point of exactly that interface, which the
            // sink implements.
            global::System.Guid tmp = new global::System.Guid(0xBD1DCCEB, 0x5B28, 0x11CF, 0xB8, 0xC9, 0x00, 0x60, 0x8C, 0xC1, 0x91, 0xE2);
            // The connection point is returned through the out parameter and stored on the next
            // line. If the lookup fails, the error surfaces before any sink is created.
            m_ConnectionPointContainer.FindConnectionPoint(ref tmp, out pCP);
            m_ConnectionPoint = pCP;
            // Always a new list. After the last removal the old list was set to null, so no stale
            // sinks carry over into a new subscription cycle.
            m_aEventSinkHelpers = new global::System.Collections.ArrayList();
        }
        /// <summary>
        /// Subscribes a Connection handler by creating a dedicated sink, registering it with the
        /// COM connection point and recording it in the shared list. Subscribing the same handler
        /// twice yields two sinks with two cookies, so one Connection callback then runs the
        /// handler twice.
        /// </summary>
        public void add_Connection(global::BCOMLNKLib._DBComLnkEvents_ConnectionEventHandler handler)
        {
            // Locks on the provider itself, so adds and removes for all six events are serialized.
            // This keeps the lazy Init, the cookie assignment and the list updates from
            // interleaving across threads.
            global::System.Threading.Monitor.Enter(this);
            try
            {
                // Lazy setup: the connection point is looked up only once someone subscribes, and
                // again after a full unsubscribe has released it.
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = new global::BCOMLNKLib._DBComLnkEvents_SinkHelper();
                int dwCookie;
                // The sink is registered before its delegate is set. If the object raises
                // Connection in that gap, the null check in the sink ignores the call instead of
                // invoking a null delegate.
                m_ConnectionPoint.Advise(helper, out dwCookie);
                helper.m_dwCookie = dwCookie;
                helper.m_ConnectionDelegate = handler;
                // Added only after Advise succeeded. If Advise throws, the finally releases the
                // lock and the half-built sink is dropped, while m_ConnectionPoint stays set for
                // the next attempt.
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Unsubscribes a Connection handler by finding the first sink whose Connection delegate
        /// equals it. That sink is taken out of the list and detached with its cookie. Only one
        /// sink is removed per call, and the connection point is released if that sink was the last
        /// of any kind.
        /// </summary>
        public void remove_Connection(global::BCOMLNKLib._DBComLnkEvents_ConnectionEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                // Null when nothing has been subscribed or everything has already been removed;
                // then the call returns without touching COM.
                if (m_aEventSinkHelpers != null)
                {
                    // Captured before RemoveAt, so cnt == 1 below means the list held exactly this
                    // one sink and is now empty.
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = (global::BCOMLNKLib._DBComLnkEvents_SinkHelper)m_aEventSinkHelpers[i];
                        // Delegate Equals compares target and method. A new delegate built from
                        // the same method on the same object therefore matches, while the same
                        // method on another object does not.
                        if ((helper.m_ConnectionDelegate != null) && (helper.m_ConnectionDelegate.Equals(handler)))
                        {
                            // Index i stays valid for RemoveAt because the loop stops at the break
                            // right after this block, so no shifted element is visited.
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // Example: after add_Connection and add_Stdout, cnt is 2, so removing
                            // the Connection handler keeps the connection point for the Stdout
                            // sink. Removing the Stdout handler later sees cnt == 1 and releases
                            // it.
                            if (cnt == 1)
                            {
                                // Drops the runtime's reference to the connection point. Nulling
                                // both fields right after is what makes the next add call Init
                                // again.
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            // Stops at the first match, so a handler subscribed twice needs two
                            // removes to detach both sinks.
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Same steps as add_Connection, but only the Exitcode delegate is set, so this sink
        /// ignores every other callback. Each call adds a separate sink and cookie, even when an
        /// Exitcode handler is already attached.
        /// </summary>
        public void add_Exitcode(global::BCOMLNKLib._DBComLnkEvents_ExitcodeEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                // Each handler gets a sink of its own; sinks are never shared between
                // subscriptions.
                global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = new global::BCOMLNKLib._DBComLnkEvents_SinkHelper();
                int dwCookie;
                // The cookie written here is the only key Unadvise later accepts for this sink.
                m_ConnectionPoint.Advise(helper, out dwCookie);
                helper.m_dwCookie = dwCookie;
                helper.m_ExitcodeDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Unsubscribes one Exitcode handler. Sinks of other events in the shared list are skipped
        /// because their Exitcode field is null, which fails the first half of the test below.
        /// </summary>
        public void remove_Exitcode(global::BCOMLNKLib._DBComLnkEvents_ExitcodeEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (m_aEventSinkHelpers != null)
                {
                    // The count covers sinks of all six events, not just Exitcode ones.
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = (global::BCOMLNKLib._DBComLnkEvents_SinkHelper)m_aEventSinkHelpers[i];
                        // The null test comes first, so sinks registered for other events are
                        // passed over without calling Equals.
                        if ((helper.m_ExitcodeDelegate != null) && (helper.m_ExitcodeDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // Fires only when the removed sink was the only one left of any event
                            // kind.
                            if (cnt == 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Subscribes a Stdout handler on the same connection point and list as all other events.
        /// For example, with one Connection and one Stdout handler attached, the list holds two
        /// sinks with distinct cookies behind one connection point.
        /// </summary>
        public void add_Stdout(global::BCOMLNKLib._DBComLnkEvents_StdoutEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                {
                    // Reached after the last handler of any kind was removed, which had set
                    // m_ConnectionPoint to null.
                    Init();
                }
                global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = new global::BCOMLNKLib._DBComLnkEvents_SinkHelper();
                int dwCookie;
                m_ConnectionPoint.Advise(helper, out dwCookie);
                helper.m_dwCookie = dwCookie;
                helper.m_StdoutDelegate = handler;
                // Grows the shared list, raising the count that remove methods compare with 1.
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Unsubscribes one Stdout handler. A handler that was never added, or was already removed,
        /// matches nothing, and the call ends without changes or errors.
        /// </summary>
        public void remove_Stdout(global::BCOMLNKLib._DBComLnkEvents_StdoutEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (m_aEventSinkHelpers != null)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        // The cast holds because only SinkHelper instances are ever added to this
                        // list.
                        global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = (global::BCOMLNKLib._DBComLnkEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((helper.m_StdoutDelegate != null) && (helper.m_StdoutDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            // Example: with two Stdout sinks, the first remove sees cnt == 2 and
                            // keeps the connection point; the second sees cnt == 1 and releases
                            // it.
                            if (cnt == 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Subscribes a Progress handler. Because of the lock on the provider, a concurrent add of
        /// another event cannot run Init a second time or see the list before Init has created it.
        /// </summary>
        public void add_Progress(global::BCOMLNKLib._DBComLnkEvents_ProgressEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = new global::BCOMLNKLib._DBComLnkEvents_SinkHelper();
                int dwCookie;
                // When this call returns, the COM object can start calling Progress on this sink.
                m_ConnectionPoint.Advise(helper, out dwCookie);
                helper.m_dwCookie = dwCookie;
                helper.m_ProgressDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Unsubscribes one Progress handler, using the same first-match and last-sink rules as
        /// remove_Connection.
        /// </summary>
        public void remove_Progress(global::BCOMLNKLib._DBComLnkEvents_ProgressEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (m_aEventSinkHelpers != null)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = (global::BCOMLNKLib._DBComLnkEvents_SinkHelper)m_aEventSinkHelpers[i];
                        // Equals never runs on a null field, which avoids a NullReferenceException
                        // for sinks of other events.
                        if ((helper.m_ProgressDelegate != null) && (helper.m_ProgressDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (cnt == 1)
                            {
                                // After this the provider holds no COM reference until the next
                                // add calls Init again.
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Subscribes a LoadMsg handler. If Init or Advise throws, the exception reaches the caller
        /// after the finally has released the lock, and the list keeps no partial entry.
        /// </summary>
        public void add_LoadMsg(global::BCOMLNKLib._DBComLnkEvents_LoadMsgEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = new global::BCOMLNKLib._DBComLnkEvents_SinkHelper();
                int dwCookie;
                m_ConnectionPoint.Advise(helper, out dwCookie);
                helper.m_dwCookie = dwCookie;
                helper.m_LoadMsgDelegate = handler;
                // The sink joins the list only after the cookie and delegate are both set, so any
                // removal always finds a usable cookie.
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Unsubscribes one LoadMsg handler. After the final removal both fields are null, so any
        /// later remove of any event returns at the null check below.
        /// </summary>
        public void remove_LoadMsg(global::BCOMLNKLib._DBComLnkEvents_LoadMsgEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (m_aEventSinkHelpers != null)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = (global::BCOMLNKLib._DBComLnkEvents_SinkHelper)m_aEventSinkHelpers[i];
                        if ((helper.m_LoadMsgDelegate != null) && (helper.m_LoadMsgDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            // Detaches this sink with its own cookie; the other sinks stay
                            // registered.
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (cnt == 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Subscribes an Error handler. Its sink passes Description and CancelDisplay by reference,
        /// so the handler can change the values the COM object gets back.
        /// </summary>
        public void add_Error(global::BCOMLNKLib._DBComLnkEvents_ErrorEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }
                global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = new global::BCOMLNKLib._DBComLnkEvents_SinkHelper();
                int dwCookie;
                m_ConnectionPoint.Advise(helper, out dwCookie);
                helper.m_dwCookie = dwCookie;
                // Only the Error field is filled in, so this sink answers only the Error callback.
                helper.m_ErrorDelegate = handler;
                m_aEventSinkHelpers.Add(helper);
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Unsubscribes one Error handler, with the same release of the connection point when it
        /// was the last sink of any kind.
        /// </summary>
        public void remove_Error(global::BCOMLNKLib._DBComLnkEvents_ErrorEventHandler handler)
        {
            global::System.Threading.Monitor.Enter(this);
            try
            {
                if (m_aEventSinkHelpers != null)
                {
                    int cnt = m_aEventSinkHelpers.Count;
                    for (int i = 0; i < cnt; i++)
                    {
                        global::BCOMLNKLib._DBComLnkEvents_SinkHelper helper = (global::BCOMLNKLib._DBComLnkEvents_SinkHelper)m_aEventSinkHelpers[i];
                        // Matches on the Error field alone; sinks registered for the other five
                        // events are ignored.
                        if ((helper.m_ErrorDelegate != null) && (helper.m_ErrorDelegate.Equals(handler)))
                        {
                            m_aEventSinkHelpers.RemoveAt(i);
                            m_ConnectionPoint.Unadvise(helper.m_dwCookie);
                            if (cnt == 1)
                            {
                                global::System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                m_ConnectionPoint = null;
                                m_aEventSinkHelpers = null;
                            }
                            break;
                        }
                    }
                }
            }
            finally
            {
                global::System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Explicit implementations of the six _DBComLnkEvents_Event events, each sending += to the
        /// matching add method and -= to the matching remove method. They are the path through
        /// which subscriptions on BComLnkClass reach this provider.
        /// </summary>
        event global::BCOMLNKLib._DBComLnkEvents_ConnectionEventHandler global::BCOMLNKLib._DBComLnkEvents_Event.Connection { add { add_Connection(value); } remove { remove_Connection(value); } }
        event global::BCOMLNKLib._DBComLnkEvents_ExitcodeEventHandler global::BCOMLNKLib._DBComLnkEvents_Event.Exitcode { add { add_Exitcode(value); } remove { remove_Exitcode(value); } }
        event global::BCOMLNKLib._DBComLnkEvents_StdoutEventHandler global::BCOMLNKLib._DBComLnkEvents_Event.Stdout { add { add_Stdout(value); } remove { remove_Stdout(value); } }
        event global::BCOMLNKLib._DBComLnkEvents_ProgressEventHandler global::BCOMLNKLib._DBComLnkEvents_Event.Progress { add { add_Progress(value); } remove { remove_Progress(value); } }
        event global::BCOMLNKLib._DBComLnkEvents_LoadMsgEventHandler global::BCOMLNKLib._DBComLnkEvents_Event.LoadMsg { add { add_LoadMsg(value); } remove { remove_LoadMsg(value); } }
        event global::BCOMLNKLib._DBComLnkEvents_ErrorEventHandler global::BCOMLNKLib._DBComLnkEvents_Event.Error { add { add_Error(value); } remove { remove_Error(value); } }
        /// <summary>
        /// Keeps the object as its IConnectionPointContainer; the cast throws InvalidCastException
        /// if the object does not support that interface. No connection point is looked up here, as
        /// that waits for the first add.
        /// </summary>
        public _DBComLnkEvents_EventProvider(object container)
        {
            m_ConnectionPointContainer = (global::System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)container;
        }
        /// <summary>
        /// Runs the finalization logic through reflection on the runtime type, then suppresses
        /// finalization so the garbage collector does not run it a second time for this instance.
        /// </summary>
        public void Dispose()
        {
            GetType().GetMethod("Finalize", global::System.Reflection.BindingFlags.NonPublic | global::System.Reflection.BindingFlags.Instance).Invoke(this, null);
            global::System.GC.SuppressFinalize(this);
        }
    }
    /// <summary>
    /// Runtime-callable wrapper for the COM class. Its extern members have no managed body, and the
    /// runtime forwards each call to the COM object by DispId. ComSourceInterfaces names
    /// _DBComLnkEvents as the outgoing interface, and DefaultMember makes _Spawn the default
    /// member.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("BD1DCCEC-5B28-11CF-B8C9-00608CC191E2")]
    [global::System.Runtime.InteropServices.TypeLibType((short)38)]
    [global::System.Reflection.DefaultMember("_Spawn")]
    [global::System.Runtime.InteropServices.ClassInterface((short)0)]
    [global::System.Runtime.InteropServices.ComSourceInterfaces("BCOMLNKLib._DBComLnkEvents\0\0")]
    public class BComLnkClass : global::BCOMLNKLib._DBComLnk, global::BCOMLNKLib.BComLnk, global::BCOMLNKLib._DBComLnkEvents_Event
    {
        /// <summary>
        /// All extern methods here carry InternalCall with MethodCodeType.Runtime, which tells the
        /// runtime to supply the call to COM. The DispId, 12 here, must match what the object
        /// reports, because calls are dispatched by that number.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(12)]
        public virtual extern void Kill();
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(13)]
        public virtual extern void Unlock();
        /// <summary>
        /// Takes the port as a short and returns the bool the COM object reports.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(14)]
        public virtual extern bool ConnectIfUnoccupied(short nComPort);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(15)]
        public virtual extern void Signal(int lSignal);
        /// <summary>
        /// Arguments go PC file first, then OS9 file. Both strings are marshalled as BSTRs, and
        /// bAppend is passed as given.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(16)]
        public virtual extern void DownloadText([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszPCFile, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszOS9File, bool bAppend);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(17)]
        public virtual extern void DownloadBinary([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszPCFile, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszOS9File, bool bAppend);
        /// <summary>
        /// The order is reversed from the Download methods: OS9 file first, then PC file. Swapping
        /// them compiles fine, since both are strings, but sends the paths to the wrong parameters.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(18)]
        public virtual extern void UploadText([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszOS9File, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszPCFile, bool bAppend);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(19)]
        public virtual extern void UploadBinary([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszOS9File, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszPCFile, bool bAppend);
        /// <summary>
        /// Takes a short rather than a char, so callers pass the numeric code.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(20)]
        public virtual extern void Xmit(short iChar);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(21)]
        public virtual extern void CtrlC();
        /// <summary>
        /// Returns the int the COM object reports; nothing is cached on the managed side.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(22)]
        public virtual extern int LastExitcode();
        /// <summary>
        /// DispId -552 is the standard dispatch ID reserved for a control's About box.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(-552)]
        public virtual extern void AboutBox();
        /// <summary>
        /// DispId 0 is the standard ID of the default value, which matches DefaultMember("_Spawn")
        /// on the class. Both accessors marshal the string as a BSTR.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(0)]
        public virtual extern string _Spawn { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        /// <summary>
        /// Property accessors are extern too, and each get and set is forwarded to the object under
        /// DispId 1.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(1)]
        public virtual extern bool Priority { [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        [global::System.Runtime.InteropServices.DispId(2)]
        public virtual extern string AppRootDir { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        /// <summary>
        /// Exposed as a short, the same type that ConnectIfUnoccupied takes.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(3)]
        public virtual extern short ComPort { [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        /// <summary>
        /// A separate property from _Spawn, with its own DispId 4, though it has the same string
        /// type and marshalling.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(4)]
        public virtual extern string Spawn { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        [global::System.Runtime.InteropServices.DispId(5)]
        public virtual extern string OS9Spawn { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        [global::System.Runtime.InteropServices.DispId(6)]
        public virtual extern bool Busy { [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        /// <summary>
        /// Read and written as a short. The Connection event also delivers a short, but nothing
        /// here links the two values.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(7)]
        public virtual extern short ConnectionState { [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        [global::System.Runtime.InteropServices.DispId(8)]
        public virtual extern bool Killed { [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        [global::System.Runtime.InteropServices.DispId(9)]
        public virtual extern string ClientId { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        [global::System.Runtime.InteropServices.DispId(10)]
        public virtual extern bool ProcessingEvent { [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        [global::System.Runtime.InteropServices.DispId(11)]
        public virtual extern string QueueSpawn { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        /// <summary>
        /// DispIds 23 and 24 follow the methods' 12 to 22, so the numbering does not follow the
        /// order of declaration.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(23)]
        public virtual extern bool Capture { [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        [global::System.Runtime.InteropServices.DispId(24)]
        public virtual extern string CapturedStdout { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)] set; }
        /// <summary>
        /// Extern events. The runtime uses the ComEventInterface attribute on _DBComLnkEvents_Event
        /// to create an _DBComLnkEvents_EventProvider for the object and sends += and -= to it.
        /// </summary>
        public virtual extern event global::BCOMLNKLib._DBComLnkEvents_ConnectionEventHandler Connection;
        public virtual extern event global::BCOMLNKLib._DBComLnkEvents_ExitcodeEventHandler Exitcode;
        public virtual extern event global::BCOMLNKLib._DBComLnkEvents_StdoutEventHandler Stdout;
        public virtual extern event global::BCOMLNKLib._DBComLnkEvents_ProgressEventHandler Progress;
        public virtual extern event global::BCOMLNKLib._DBComLnkEvents_LoadMsgEventHandler LoadMsg;
        public virtual extern event global::BCOMLNKLib._DBComLnkEvents_ErrorEventHandler Error;
    }
    /// <summary>
    /// Default dispatch interface of the COM class. InterfaceType 2 is
    /// ComInterfaceType.InterfaceIsIDispatch, so every call goes through IDispatch by DispId rather
    /// than by vtable slot. Its IID is the same as the one on BComLnk, so both names stand for the
    /// same COM interface.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("BD1DCCEA-5B28-11CF-B8C9-00608CC191E2")]
    [global::System.Runtime.InteropServices.InterfaceType((short)2)]
    [global::System.Runtime.InteropServices.TypeLibType((short)4240)]
    [global::System.Reflection.DefaultMember("_Spawn")]
    public interface _DBComLnk
    {
        /// <summary>
        /// Because dispatch is by DispId, the order of members here does not matter, but each
        /// DispId must stay paired with the member it names on the object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(12)]
        void Kill();
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(13)]
        void Unlock();
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(14)]
        bool ConnectIfUnoccupied(short nComPort);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(15)]
        void Signal(int lSignal);
        /// <summary>
        /// Same signature and DispId as BComLnkClass.DownloadText, so calls through either reach
        /// the same member on the object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(16)]
        void DownloadText([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszPCFile, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszOS9File, bool bAppend);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(17)]
        void DownloadBinary([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszPCFile, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszOS9File, bool bAppend);
        /// <summary>
        /// Takes the OS9 path first, as on the class.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(18)]
        void UploadText([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszOS9File, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszPCFile, bool bAppend);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(19)]
        void UploadBinary([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszOS9File, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string pszPCFile, bool bAppend);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(20)]
        void Xmit(short iChar);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(21)]
        void CtrlC();
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(22)]
        int LastExitcode();
        /// <summary>
        /// Uses the standard About-box dispatch ID -552.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(-552)]
        void AboutBox();
        /// <summary>
        /// DispId 0 makes _Spawn the value that dispatch clients read or write when they use the
        /// object without naming a member.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(0)]
        string _Spawn { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
        [global::System.Runtime.InteropServices.DispId(1)]
        bool Priority { get; set; }
        [global::System.Runtime.InteropServices.DispId(2)]
        string AppRootDir { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
        [global::System.Runtime.InteropServices.DispId(3)]
        short ComPort { get; set; }
        [global::System.Runtime.InteropServices.DispId(4)]
        string Spawn { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
        [global::System.Runtime.InteropServices.DispId(5)]
        string OS9Spawn { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
        [global::System.Runtime.InteropServices.DispId(6)]
        bool Busy { get; set; }
        /// <summary>
        /// Read and written as a short through DispId 7.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(7)]
        short ConnectionState { get; set; }
        [global::System.Runtime.InteropServices.DispId(8)]
        bool Killed { get; set; }
        [global::System.Runtime.InteropServices.DispId(9)]
        string ClientId { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
        [global::System.Runtime.InteropServices.DispId(10)]
        bool ProcessingEvent { get; set; }
        [global::System.Runtime.InteropServices.DispId(11)]
        string QueueSpawn { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
        /// <summary>
        /// Property at DispId 23, listed after QueueSpawn at 11.
        /// </summary>
        [global::System.Runtime.InteropServices.DispId(23)]
        bool Capture { get; set; }
        [global::System.Runtime.InteropServices.DispId(24)]
        string CapturedStdout { [return: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] get; [param: global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] set; }
    }
    /// <summary>
    /// Outgoing event interface that the COM object calls. InterfaceType 2 makes it dispatch-only,
    /// so the object invokes callbacks by DispId. Its IID is the one Init passes to
    /// FindConnectionPoint, and _DBComLnkEvents_SinkHelper implements it.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.TypeLibType((short)4224)]
    [global::System.Runtime.InteropServices.InterfaceType((short)2)]
    [global::System.Runtime.InteropServices.Guid("BD1DCCEB-5B28-11CF-B8C9-00608CC191E2")]
    public interface _DBComLnkEvents
    {
        /// <summary>
        /// Callback at DispId 1; the sink passes its short argument straight to the Connection
        /// handler.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(1)]
        void Connection(short Connection);
        /// <summary>
        /// Carries an int and a bool, in the order the Exitcode delegate receives them.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(2)]
        void Exitcode(int Exitcode, bool bShutdown);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(3)]
        void Stdout([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string szLine);
        /// <summary>
        /// The int is forwarded as is, with no range enforced on this side.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(4)]
        void Progress(int Percent);
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(5)]
        void LoadMsg([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string szMsg);
        /// <summary>
        /// DispId -608 is the standard dispatch ID for a control's error event. Scode is marshalled
        /// as an HRESULT. Description and CancelDisplay are by reference, so values assigned by the
        /// handler return to the object.
        /// </summary>
        [global::System.Runtime.CompilerServices.MethodImplAttribute(global::System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | global::System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType = global::System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [global::System.Runtime.InteropServices.DispId(-608)]
        void Error(short Number, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string Description, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Error)] int Scode, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Source, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string HelpFile, int HelpContext, ref bool CancelDisplay);
    }
    /// <summary>
    /// The coclass interface: the default dispatch interface plus the events of the source interface.
    /// </summary>
    [global::System.Runtime.InteropServices.ComImport]
    [global::System.Runtime.InteropServices.Guid("BD1DCCEA-5B28-11CF-B8C9-00608CC191E2")]
    [global::System.Runtime.InteropServices.CoClass(typeof(global::BCOMLNKLib.BComLnkClass))]
    public interface BComLnk : global::BCOMLNKLib._DBComLnk, global::BCOMLNKLib._DBComLnkEvents_Event
    {
    }
    /// <summary>
    /// Managed event view of _DBComLnkEvents. ComEventInterface pairs the source interface with
    /// _DBComLnkEvents_EventProvider, which the runtime uses to serve += and -= on objects that
    /// expose these events. ComVisible(false) keeps it out of COM.
    /// </summary>
    [global::System.Runtime.InteropServices.ComEventInterface(typeof(global::BCOMLNKLib._DBComLnkEvents), typeof(global::BCOMLNKLib._DBComLnkEvents_EventProvider))]
    [global::System.Runtime.InteropServices.TypeLibType((short)16)]
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public interface _DBComLnkEvents_Event
    {
        /// <summary>
        /// Each of the six events matches one callback of _DBComLnkEvents and has a delegate with
        /// the same parameters.
        /// </summary>
        event global::BCOMLNKLib._DBComLnkEvents_ConnectionEventHandler Connection;
        event global::BCOMLNKLib._DBComLnkEvents_ExitcodeEventHandler Exitcode;
        event global::BCOMLNKLib._DBComLnkEvents_StdoutEventHandler Stdout;
        event global::BCOMLNKLib._DBComLnkEvents_ProgressEventHandler Progress;
        event global::BCOMLNKLib._DBComLnkEvents_LoadMsgEventHandler LoadMsg;
        event global::BCOMLNKLib._DBComLnkEvents_ErrorEventHandler Error;
    }
    /// <summary>
    /// The delegates are ComVisible(false), so they exist only on the .NET side and are never
    /// handed to COM.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DBComLnkEvents_ConnectionEventHandler(short Connection);
    /// <summary>
    /// Mirrors _DBComLnkEvents.Error parameter for parameter, including both ref arguments and the
    /// HRESULT marshalling of Scode, so the sink can pass its arguments straight through.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DBComLnkEvents_ErrorEventHandler(short Number, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] ref string Description, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.Error)] int Scode, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string Source, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string HelpFile, int HelpContext, ref bool CancelDisplay);
    /// <summary>
    /// Parameter order matches _DBComLnkEvents.Exitcode, which SinkHelper.Exitcode relies on when
    /// it passes (a, b) through.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DBComLnkEvents_ExitcodeEventHandler(int Exitcode, bool bShutdown);
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DBComLnkEvents_LoadMsgEventHandler([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string szMsg);
    /// <summary>
    /// Receives the same int the object passes to the Progress callback.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DBComLnkEvents_ProgressEventHandler(int Percent);
    /// <summary>
    /// The string is marshalled as a BSTR, as in the matching _DBComLnkEvents.Stdout callback.
    /// </summary>
    [global::System.Runtime.InteropServices.ComVisible(false)]
    public delegate void _DBComLnkEvents_StdoutEventHandler([global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.BStr)] string szLine);
}
