/*
 * Wraps an ActiveX control in a Windows Forms AxHost so its properties, methods and events can be
 * used as typed .NET members. Each property and method first checks that the control's interface
 * has been stored in ocx and throws InvalidActiveXStateException if not; otherwise it forwards the
 * call and its arguments unchanged. AxHost drives the lifecycle through the overrides at the end:
 * AttachInterfaces fetches the interface into ocx, CreateSink connects an event sink to the
 * control's event interface through a ConnectionPointCookie, and DetachSink disconnects it. Event
 * subscribers are kept in private delegate fields by synchronized add and remove accessors, and
 * the internal RaiseOn methods invoke them.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace AxBMETHLNKLib
{
    /// <summary>
    /// This class contains the wrapper code to load the ActiveX control
    /// into Visual Studio.  Every property, method, and event in the control
    /// is exposed as a strongly typed wrapper here.
    /// </summary>
    [ClsidAttribute("{fd1bfe83-6c5c-11d4-9ee1-00a024a67738}")]
    [DefaultEvent("AdjustReady")]
    [DesignTimeVisible(true)]
    public class AxBMethLnk : AxHost
    {
		/// <summary>
		/// Holds the control's dispatch interface and is null until AttachInterfaces succeeds.
		/// Every property and method tests it first, so using the wrapper before the ActiveX object
		/// exists throws InvalidActiveXStateException instead of a NullReferenceException.
		/// </summary>
		private BMETHLNKLib._DBMethLnk ocx = null;
		/// <summary>
		/// Built in CreateSink around this host and handed to ConnectionPointCookie as the sink
		/// object for the control's event interface. It is kept in a field so the sink stays
		/// referenced for as long as the connection exists.
		/// </summary>
		private AxBMethLnkEventMulticaster eventMulticaster;
		/// <summary>
		/// Represents the connection made in CreateSink and is the object DetachSink disconnects.
		/// It stays null if the connection could not be made, because the constructor call that
		/// would assign it threw.
		/// </summary>
		private ConnectionPointCookie cookie;

		/// <summary>
		/// The CLSID string is passed to AxHost without braces. It is the same GUID as in the
		/// ClsidAttribute on the class, and AxHost creates the ActiveX object from it.
		/// </summary>
		public AxBMethLnk()
			: base("fd1bfe83-6c5c-11d4-9ee1-00a024a67738")
		{
			// Gives AxHost the method to call when an about box is requested for this control.
			// Because the delegate targets AboutBox below, such a request made before ocx is set
			// throws InvalidActiveXStateException.
			SetAboutBoxDelegate(new AboutBoxDelegate(AboutBox));
		}

		#region AXHOST

		/// <summary>
		/// Hidden stops the Windows Forms designer from writing this value into the form's
		/// initialization code, so the control does not get a design-time value restored when the
		/// form loads. Every property in this class carries the same setting.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DispId(15)]
		public virtual short ComPort
		{
			// Each read asks the control again and nothing is cached on this side. Two reads in a
			// row can therefore return different values if the control has changed the port in
			// between.
			get
			{
				// ocx is null before AttachInterfaces has run. It also stays null if that method
				// caught an exception while fetching the interface, so the two cases look the same
				// from here.
				if (ocx == null)
				{
					// The exception names the member and PropertyGet, so its message shows which
					// property read was attempted on a control that is not ready.
					throw new AxHost.InvalidActiveXStateException("ComPort", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.ComPort;
				}
			}
			// The port crosses as a 16-bit short, so it ranges from -32768 to 32767. A caller
			// holding an int must cast it: an unchecked cast of 70000 arrives here as 4464,
			// because 70000 - 65536 = 4464.
			set
			{
				if (ocx == null)
				{
					// PropertySet in the exception separates a failed write from a failed read of
					// the same property.
					throw new AxHost.InvalidActiveXStateException("ComPort", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// The value is written straight to the control with no range or validity check
					// here. Rejecting an unusable port is left entirely to the control.
					ocx.ComPort = value;
				}
			}
		}

		[DispId(1)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual System.String MethodFile
		{
			// Returns whatever string the control reports. A null or empty result is handed to the
			// caller untouched, with no substitution.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("MethodFile", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.MethodFile;
				}
			}
			// No path checks happen in the wrapper. Whether the file must exist when this is set,
			// or only when a method later runs, is decided by the control.
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("MethodFile", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// The wrapper keeps no copy of the path. Reading MethodFile afterwards asks
					// the control again, so the caller may not get back exactly the string that
					// was set.
					ocx.MethodFile = value;
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DispId(2)]
		public virtual System.String ResultFile
		{
			// Like MethodFile, this is a plain string pass-through. The only failure raised on
			// this side is the not-ready exception.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("ResultFile", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.ResultFile;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("ResultFile", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// A null string is forwarded as-is, and interop marshalling hands it to the
					// control. How the control treats null versus an empty string is not handled
					// here.
					ocx.ResultFile = value;
				}
			}
		}

		[DispId(3)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual int DefaultNoCrvPts
		{
			// The count is a 32-bit int. Zero or negative values are returned and accepted by the
			// wrapper without comment.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("DefaultNoCrvPts", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.DefaultNoCrvPts;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("DefaultNoCrvPts", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// Any int, including 0 or int.MinValue, reaches the control unchanged. Range
					// rules for this setting exist only inside the control, if anywhere.
					ocx.DefaultNoCrvPts = value;
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DispId(4)]
		public virtual int DefaultCrvDX
		{
			// An int like DefaultNoCrvPts, forwarded in both directions without conversion or
			// scaling.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("DefaultCrvDX", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.DefaultCrvDX;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("DefaultCrvDX", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// No unit conversion happens here, so the number the caller sets is exactly
					// the number the control receives.
					ocx.DefaultCrvDX = value;
				}
			}
		}

		[DispId(5)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool DefaultCrvMean
		{
			// A bool property. The getter returns the control's flag directly, with no default
			// applied when the control is not ready; in that case the getter throws instead.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("DefaultCrvMean", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.DefaultCrvMean;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("DefaultCrvMean", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// Writing the same value twice sends two writes to the control, because the
					// wrapper does not compare against the previous value.
					ocx.DefaultCrvMean = value;
				}
			}
		}

		[DispId(6)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool Trace
		{
			// This property is a separate member from the TraceEvent event. Reading or writing it
			// touches only the control's property and does not subscribe to or raise anything.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("Trace", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.Trace;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("Trace", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// Setting the flag changes only the control's state. It adds no subscriber to
					// TraceEvent or the trace-list events.
					ocx.Trace = value;
				}
			}
		}

		[DispId(7)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual System.String Rack1
		{
			// A string pass-through. Rack1, Rack2 and RackS are three independent properties, and
			// setting one does not touch the others on this side.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("Rack1", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.Rack1;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("Rack1", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// The string is forwarded unchanged, and no trimming or case change is applied
					// before it reaches the control.
					ocx.Rack1 = value;
				}
			}
		}

		[DispId(8)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual System.String Rack2
		{
			// Read from the control on every access, like Rack1. It is not derived from Rack1,
			// RackS or RackMode by this wrapper.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("Rack2", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.Rack2;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("Rack2", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					ocx.Rack2 = value;
				}
			}
		}

		[DispId(9)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool DebugMethodText
		{
			// A bool flag with the same get and set pattern. A read before AttachInterfaces throws
			// rather than returning false.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("DebugMethodText", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.DebugMethodText;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("DebugMethodText", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					ocx.DebugMethodText = value;
				}
			}
		}

		[DispId(10)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual System.String InstrumentType
		{
			// Returns the control's string as-is. Any comparison a caller makes on it should allow
			// for null, because the wrapper does not replace null with an empty string.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("InstrumentType", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.InstrumentType;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("InstrumentType", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					ocx.InstrumentType = value;
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DispId(11)]
		public virtual System.String SearchPath
		{
			// A string forwarded in both directions. Any list format or separator inside it is
			// interpreted only by the control.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("SearchPath", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.SearchPath;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("SearchPath", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// An empty string is passed through like any other value, and the wrapper does
					// not restore a previous value.
					ocx.SearchPath = value;
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DispId(12)]
		public virtual System.String SystemDirectory
		{
			// Read and written through the control like SearchPath, with no path normalization on
			// this side.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("SystemDirectory", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.SystemDirectory;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("SystemDirectory", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					ocx.SystemDirectory = value;
				}
			}
		}

		[DispId(16)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual short AdjustMode
		{
			// A 16-bit short, so the same -32768 to 32767 range and cast rule as ComPort apply.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("AdjustMode", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.AdjustMode;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("AdjustMode", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// The mode number is forwarded without checking it against any list of allowed
					// values. An unknown mode is seen only by the control.
					ocx.AdjustMode = value;
				}
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DispId(13)]
		public virtual bool AppBusy
		{
			// A writable flag. A write goes to the control and is not tied here to IsMethBusy or
			// to any event.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("AppBusy", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.AppBusy;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("AppBusy", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// Setting the flag does not block or queue the wrapper's own calls; the
					// methods below still forward whatever AppBusy holds.
					ocx.AppBusy = value;
				}
			}
		}

		[DispId(17)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual int Pause
		{
			// An int forwarded unchanged. Any unit for the value belongs to the control, because
			// no scaling happens here.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("Pause", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.Pause;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("Pause", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					ocx.Pause = value;
				}
			}
		}

		[DispId(14)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual System.String RackS
		{
			// RackS follows the same string pass-through as Rack1 and Rack2.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("RackS", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.RackS;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("RackS", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					ocx.RackS = value;
				}
			}
		}

		[DispId(18)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual short RackMode
		{
			// A short like AdjustMode, so values outside -32768 to 32767 cannot be expressed
			// without an earlier cast.
			get
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("RackMode", AxHost.ActiveXInvokeKind.PropertyGet);
				}
				else
				{
					return ocx.RackMode;
				}
			}
			set
			{
				if (ocx == null)
				{
					throw new AxHost.InvalidActiveXStateException("RackMode", AxHost.ActiveXInvokeKind.PropertySet);
				}
				else
				{
					// Forwarded without validation, and an out-of-range mode is seen only by the
					// control.
					ocx.RackMode = value;
				}
			}
		}

		/// <summary>
		/// One private delegate field per event holds its subscribers. It is null while no handler
		/// is attached, which is why each RaiseOn method tests it before invoking.
		/// </summary>
		private EventHandler onAdjustReadyEventDelegate;
		private EventHandler onRunStartEventDelegate;
		private EventHandler onHideMessageEventDelegate;
		private EventHandler onTraceListClearEventDelegate;
		/// <summary>
		/// Events that carry data use the library's own handler types. The four EventHandler fields
		/// above are used for events whose handlers get only a plain EventArgs.
		/// </summary>
		private _DBMethLnkEvents_IdleEndEventHandler onIdleEndEventDelegate;
		private _DBMethLnkEvents_PrerunReadyEventHandler onPrerunReadyEventDelegate;
		private _DBMethLnkEvents_TestReadyEventHandler onTestReadyEventDelegate;
		private _DBMethLnkEvents_RunReadyEventHandler onRunReadyEventDelegate;
		private _DBMethLnkEvents_CycleStartEventHandler onCycleStartEventDelegate;
		private _DBMethLnkEvents_Prepare4DipEventHandler onPrepare4DipEventDelegate;
		private _DBMethLnkEvents_NewWindowEventHandler onNewWindowEventDelegate;
		private _DBMethLnkEvents_ChartTitleEventHandler onChartTitleEventDelegate;
		private _DBMethLnkEvents_SetScaleEventHandler onSetScaleEventDelegate;
		private _DBMethLnkEvents_KeywordEventHandler onKeywordEventDelegate;
		private _DBMethLnkEvents_RPointEventHandler onRPointEventDelegate;
		private _DBMethLnkEvents_APointEventHandler onAPointEventDelegate;
		private _DBMethLnkEvents_CycleStartReadyEventHandler onCycleStartReadyEventDelegate;
		private _DBMethLnkEvents_CycleEndEventHandler onCycleEndEventDelegate;
		private _DBMethLnkEvents_AlertEventHandler onAlertEventDelegate;
		private _DBMethLnkEvents_ErrorBoxEventHandler onErrorBoxEventDelegate;
		private _DBMethLnkEvents_OS9ErrorBoxEventHandler onOS9ErrorBoxEventDelegate;
		private _DBMethLnkEvents_SeqErrorBoxEventHandler onSeqErrorBoxEventDelegate;
		private _DBMethLnkEvents_ShowMessageEventHandler onShowMessageEventDelegate;
		private _DBMethLnkEvents_TraceEventHandler onTraceEventDelegate;
		private _DBMethLnkEvents_TraceListAddEventHandler onTraceListAddEventDelegate;
		private _DBMethLnkEvents_TraceListMarkEventHandler onTraceListMarkEventDelegate;
		private _DBMethLnkEvents_CleanWorkSpaceEventHandler onCleanWorkSpaceEventDelegate;
		private _DBMethLnkEvents_RefPtEventHandler onRefPtEventDelegate;
		private _DBMethLnkEvents_FileTagEventHandler onFileTagEventDelegate;
		private _DBMethLnkEvents_ExecEventHandler onExecEventDelegate;
		private _DBMethLnkEvents_AppendLinesEventHandler onAppendLinesEventDelegate;
		private _DBMethLnkEvents_ReferenceModeEventHandler onReferenceModeEventDelegate;
		private _DBMethLnkEvents_PlaySoundEventHandler onPlaySoundEventDelegate;
		private _DBMethLnkEvents_QueryRackEventHandler onQueryRackEventDelegate;
		private _DBMethLnkEvents_QueryFlowcellEventHandler onQueryFlowcellEventDelegate;
		private _DBMethLnkEvents_CustCmdExitEventHandler onCustCmdExitEventDelegate;
		private _DBMethLnkEvents_CustCmdStartEventHandler onCustCmdStartEventDelegate;
		private _DBMethLnkEvents_SubSeqReadyEventHandler onSubSeqReadyEventDelegate;
		private _DBMethLnkEvents_IdleStartEventHandler onIdleStartEventDelegate;
		/// <summary>
		/// The designer's default event, named by DefaultEvent on the class, so double-clicking the
		/// control in the designer targets this one.
		/// </summary>
		public event EventHandler AdjustReady
		{
			// Synchronized locks on this instance, so concurrent add and remove calls on any event
			// of this control run one at a time and none of them loses an update. Delegate.Combine
			// appends, so adding the same handler twice makes it run twice per raise.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onAdjustReadyEventDelegate = (EventHandler) System.Delegate.Combine(onAdjustReadyEventDelegate, value); }
			// Delegate.Remove drops the last matching occurrence and changes nothing if the
			// handler was never added. Example: a handler added twice and removed once still runs
			// once per raise.
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onAdjustReadyEventDelegate = (EventHandler) System.Delegate.Remove(onAdjustReadyEventDelegate, value); }
		}


		/// <summary>
		/// Uses the library's PrerunReady handler type, so subscribers must match that delegate's
		/// signature rather than EventHandler.
		/// </summary>
		public event _DBMethLnkEvents_PrerunReadyEventHandler PrerunReady
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onPrerunReadyEventDelegate = (_DBMethLnkEvents_PrerunReadyEventHandler) System.Delegate.Combine(onPrerunReadyEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onPrerunReadyEventDelegate = (_DBMethLnkEvents_PrerunReadyEventHandler) System.Delegate.Remove(onPrerunReadyEventDelegate, value); }
		}

		public event _DBMethLnkEvents_TestReadyEventHandler TestReady
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onTestReadyEventDelegate = (_DBMethLnkEvents_TestReadyEventHandler) System.Delegate.Combine(onTestReadyEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onTestReadyEventDelegate = (_DBMethLnkEvents_TestReadyEventHandler) System.Delegate.Remove(onTestReadyEventDelegate, value); }
		}

		public event _DBMethLnkEvents_RunReadyEventHandler RunReady
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onRunReadyEventDelegate = (_DBMethLnkEvents_RunReadyEventHandler) System.Delegate.Combine(onRunReadyEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onRunReadyEventDelegate = (_DBMethLnkEvents_RunReadyEventHandler) System.Delegate.Remove(onRunReadyEventDelegate, value); }
		}

		/// <summary>
		/// One of the four events with plain EventArgs; its handlers get no data from the wrapper
		/// beyond sender and e.
		/// </summary>
		public event EventHandler RunStart
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onRunStartEventDelegate = (EventHandler) System.Delegate.Combine(onRunStartEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onRunStartEventDelegate = (EventHandler) System.Delegate.Remove(onRunStartEventDelegate, value); }
		}

		public event _DBMethLnkEvents_CycleStartEventHandler CycleStart
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onCycleStartEventDelegate = (_DBMethLnkEvents_CycleStartEventHandler) System.Delegate.Combine(onCycleStartEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onCycleStartEventDelegate = (_DBMethLnkEvents_CycleStartEventHandler) System.Delegate.Remove(onCycleStartEventDelegate, value); }
		}

		public event _DBMethLnkEvents_Prepare4DipEventHandler Prepare4Dip
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onPrepare4DipEventDelegate = (_DBMethLnkEvents_Prepare4DipEventHandler) System.Delegate.Combine(onPrepare4DipEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onPrepare4DipEventDelegate = (_DBMethLnkEvents_Prepare4DipEventHandler) System.Delegate.Remove(onPrepare4DipEventDelegate, value); }
		}

		public event _DBMethLnkEvents_NewWindowEventHandler NewWindow
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onNewWindowEventDelegate = (_DBMethLnkEvents_NewWindowEventHandler) System.Delegate.Combine(onNewWindowEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onNewWindowEventDelegate = (_DBMethLnkEvents_NewWindowEventHandler) System.Delegate.Remove(onNewWindowEventDelegate, value); }
		}

		public event _DBMethLnkEvents_ChartTitleEventHandler ChartTitle
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onChartTitleEventDelegate = (_DBMethLnkEvents_ChartTitleEventHandler) System.Delegate.Combine(onChartTitleEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onChartTitleEventDelegate = (_DBMethLnkEvents_ChartTitleEventHandler) System.Delegate.Remove(onChartTitleEventDelegate, value); }
		}

		public event _DBMethLnkEvents_SetScaleEventHandler SetScale
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onSetScaleEventDelegate = (_DBMethLnkEvents_SetScaleEventHandler) System.Delegate.Combine(onSetScaleEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onSetScaleEventDelegate = (_DBMethLnkEvents_SetScaleEventHandler) System.Delegate.Remove(onSetScaleEventDelegate, value); }
		}

		public event _DBMethLnkEvents_KeywordEventHandler Keyword
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onKeywordEventDelegate = (_DBMethLnkEvents_KeywordEventHandler) System.Delegate.Combine(onKeywordEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onKeywordEventDelegate = (_DBMethLnkEvents_KeywordEventHandler) System.Delegate.Remove(onKeywordEventDelegate, value); }
		}

		/// <summary>
		/// Stores handlers for RPoint notifications. FinishRPoint further down is a separate method
		/// call to the control and neither raises nor removes these handlers.
		/// </summary>
		public event _DBMethLnkEvents_RPointEventHandler RPoint
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onRPointEventDelegate = (_DBMethLnkEvents_RPointEventHandler) System.Delegate.Combine(onRPointEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onRPointEventDelegate = (_DBMethLnkEvents_RPointEventHandler) System.Delegate.Remove(onRPointEventDelegate, value); }
		}

		public event _DBMethLnkEvents_APointEventHandler APoint
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onAPointEventDelegate = (_DBMethLnkEvents_APointEventHandler) System.Delegate.Combine(onAPointEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onAPointEventDelegate = (_DBMethLnkEvents_APointEventHandler) System.Delegate.Remove(onAPointEventDelegate, value); }
		}

		public event _DBMethLnkEvents_CycleStartReadyEventHandler CycleStartReady
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onCycleStartReadyEventDelegate = (_DBMethLnkEvents_CycleStartReadyEventHandler) System.Delegate.Combine(onCycleStartReadyEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onCycleStartReadyEventDelegate = (_DBMethLnkEvents_CycleStartReadyEventHandler) System.Delegate.Remove(onCycleStartReadyEventDelegate, value); }
		}

		public event _DBMethLnkEvents_CycleEndEventHandler CycleEnd
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onCycleEndEventDelegate = (_DBMethLnkEvents_CycleEndEventHandler) System.Delegate.Combine(onCycleEndEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onCycleEndEventDelegate = (_DBMethLnkEvents_CycleEndEventHandler) System.Delegate.Remove(onCycleEndEventDelegate, value); }
		}

		public event _DBMethLnkEvents_AlertEventHandler Alert
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onAlertEventDelegate = (_DBMethLnkEvents_AlertEventHandler) System.Delegate.Combine(onAlertEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onAlertEventDelegate = (_DBMethLnkEvents_AlertEventHandler) System.Delegate.Remove(onAlertEventDelegate, value); }
		}

		/// <summary>
		/// ErrorBox, OS9ErrorBox and SeqErrorBox are three independent events, each with its own
		/// field and handler type, so subscribing to one does not deliver the others.
		/// </summary>
		public event _DBMethLnkEvents_ErrorBoxEventHandler ErrorBox
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onErrorBoxEventDelegate = (_DBMethLnkEvents_ErrorBoxEventHandler) System.Delegate.Combine(onErrorBoxEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onErrorBoxEventDelegate = (_DBMethLnkEvents_ErrorBoxEventHandler) System.Delegate.Remove(onErrorBoxEventDelegate, value); }
		}

		public event _DBMethLnkEvents_OS9ErrorBoxEventHandler OS9ErrorBox
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onOS9ErrorBoxEventDelegate = (_DBMethLnkEvents_OS9ErrorBoxEventHandler) System.Delegate.Combine(onOS9ErrorBoxEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onOS9ErrorBoxEventDelegate = (_DBMethLnkEvents_OS9ErrorBoxEventHandler) System.Delegate.Remove(onOS9ErrorBoxEventDelegate, value); }
		}

		public event _DBMethLnkEvents_SeqErrorBoxEventHandler SeqErrorBox
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onSeqErrorBoxEventDelegate = (_DBMethLnkEvents_SeqErrorBoxEventHandler) System.Delegate.Combine(onSeqErrorBoxEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onSeqErrorBoxEventDelegate = (_DBMethLnkEvents_SeqErrorBoxEventHandler) System.Delegate.Remove(onSeqErrorBoxEventDelegate, value); }
		}

		public event EventHandler HideMessage
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onHideMessageEventDelegate = (EventHandler) System.Delegate.Combine(onHideMessageEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onHideMessageEventDelegate = (EventHandler) System.Delegate.Remove(onHideMessageEventDelegate, value); }
		}

		public event _DBMethLnkEvents_ShowMessageEventHandler ShowMessage
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onShowMessageEventDelegate = (_DBMethLnkEvents_ShowMessageEventHandler) System.Delegate.Combine(onShowMessageEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onShowMessageEventDelegate = (_DBMethLnkEvents_ShowMessageEventHandler) System.Delegate.Remove(onShowMessageEventDelegate, value); }
		}

		/// <summary>
		/// The event cannot be called Trace because the Trace property already uses that member
		/// name in this class.
		/// </summary>
		public event _DBMethLnkEvents_TraceEventHandler TraceEvent
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onTraceEventDelegate = (_DBMethLnkEvents_TraceEventHandler) System.Delegate.Combine(onTraceEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onTraceEventDelegate = (_DBMethLnkEvents_TraceEventHandler) System.Delegate.Remove(onTraceEventDelegate, value); }
		}

		/// <summary>
		/// Uses plain EventHandler like HideMessage, RunStart and AdjustReady.
		/// </summary>
		public event EventHandler TraceListClear
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onTraceListClearEventDelegate = (EventHandler) System.Delegate.Combine(onTraceListClearEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onTraceListClearEventDelegate = (EventHandler) System.Delegate.Remove(onTraceListClearEventDelegate, value); }
		}

		public event _DBMethLnkEvents_TraceListAddEventHandler TraceListAdd
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onTraceListAddEventDelegate = (_DBMethLnkEvents_TraceListAddEventHandler) System.Delegate.Combine(onTraceListAddEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onTraceListAddEventDelegate = (_DBMethLnkEvents_TraceListAddEventHandler) System.Delegate.Remove(onTraceListAddEventDelegate, value); }
		}

		public event _DBMethLnkEvents_TraceListMarkEventHandler TraceListMark
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onTraceListMarkEventDelegate = (_DBMethLnkEvents_TraceListMarkEventHandler) System.Delegate.Combine(onTraceListMarkEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onTraceListMarkEventDelegate = (_DBMethLnkEvents_TraceListMarkEventHandler) System.Delegate.Remove(onTraceListMarkEventDelegate, value); }
		}

		public event _DBMethLnkEvents_CleanWorkSpaceEventHandler CleanWorkSpace
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onCleanWorkSpaceEventDelegate = (_DBMethLnkEvents_CleanWorkSpaceEventHandler) System.Delegate.Combine(onCleanWorkSpaceEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onCleanWorkSpaceEventDelegate = (_DBMethLnkEvents_CleanWorkSpaceEventHandler) System.Delegate.Remove(onCleanWorkSpaceEventDelegate, value); }
		}

		public event _DBMethLnkEvents_RefPtEventHandler RefPt
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onRefPtEventDelegate = (_DBMethLnkEvents_RefPtEventHandler) System.Delegate.Combine(onRefPtEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onRefPtEventDelegate = (_DBMethLnkEvents_RefPtEventHandler) System.Delegate.Remove(onRefPtEventDelegate, value); }
		}

		public event _DBMethLnkEvents_FileTagEventHandler FileTag
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onFileTagEventDelegate = (_DBMethLnkEvents_FileTagEventHandler) System.Delegate.Combine(onFileTagEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onFileTagEventDelegate = (_DBMethLnkEvents_FileTagEventHandler) System.Delegate.Remove(onFileTagEventDelegate, value); }
		}

		/// <summary>
		/// Exec has its own handler type. FireExecReady below is a method on the control and does
		/// not invoke these handlers directly from this class.
		/// </summary>
		public event _DBMethLnkEvents_ExecEventHandler Exec
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onExecEventDelegate = (_DBMethLnkEvents_ExecEventHandler) System.Delegate.Combine(onExecEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onExecEventDelegate = (_DBMethLnkEvents_ExecEventHandler) System.Delegate.Remove(onExecEventDelegate, value); }
		}

		public event _DBMethLnkEvents_AppendLinesEventHandler AppendLines
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onAppendLinesEventDelegate = (_DBMethLnkEvents_AppendLinesEventHandler) System.Delegate.Combine(onAppendLinesEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onAppendLinesEventDelegate = (_DBMethLnkEvents_AppendLinesEventHandler) System.Delegate.Remove(onAppendLinesEventDelegate, value); }
		}

		public event _DBMethLnkEvents_ReferenceModeEventHandler ReferenceMode
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onReferenceModeEventDelegate = (_DBMethLnkEvents_ReferenceModeEventHandler) System.Delegate.Combine(onReferenceModeEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onReferenceModeEventDelegate = (_DBMethLnkEvents_ReferenceModeEventHandler) System.Delegate.Remove(onReferenceModeEventDelegate, value); }
		}

		public event _DBMethLnkEvents_PlaySoundEventHandler PlaySound
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onPlaySoundEventDelegate = (_DBMethLnkEvents_PlaySoundEventHandler) System.Delegate.Combine(onPlaySoundEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onPlaySoundEventDelegate = (_DBMethLnkEvents_PlaySoundEventHandler) System.Delegate.Remove(onPlaySoundEventDelegate, value); }
		}

		public event _DBMethLnkEvents_QueryRackEventHandler QueryRack
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onQueryRackEventDelegate = (_DBMethLnkEvents_QueryRackEventHandler) System.Delegate.Combine(onQueryRackEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onQueryRackEventDelegate = (_DBMethLnkEvents_QueryRackEventHandler) System.Delegate.Remove(onQueryRackEventDelegate, value); }
		}

		public event _DBMethLnkEvents_QueryFlowcellEventHandler QueryFlowcell
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onQueryFlowcellEventDelegate = (_DBMethLnkEvents_QueryFlowcellEventHandler) System.Delegate.Combine(onQueryFlowcellEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onQueryFlowcellEventDelegate = (_DBMethLnkEvents_QueryFlowcellEventHandler) System.Delegate.Remove(onQueryFlowcellEventDelegate, value); }
		}

		public event _DBMethLnkEvents_CustCmdExitEventHandler CustCmdExit
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onCustCmdExitEventDelegate = (_DBMethLnkEvents_CustCmdExitEventHandler) System.Delegate.Combine(onCustCmdExitEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onCustCmdExitEventDelegate = (_DBMethLnkEvents_CustCmdExitEventHandler) System.Delegate.Remove(onCustCmdExitEventDelegate, value); }
		}

		public event _DBMethLnkEvents_CustCmdStartEventHandler CustCmdStart
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onCustCmdStartEventDelegate = (_DBMethLnkEvents_CustCmdStartEventHandler) System.Delegate.Combine(onCustCmdStartEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onCustCmdStartEventDelegate = (_DBMethLnkEvents_CustCmdStartEventHandler) System.Delegate.Remove(onCustCmdStartEventDelegate, value); }
		}

		public event _DBMethLnkEvents_SubSeqReadyEventHandler SubSeqReady
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onSubSeqReadyEventDelegate = (_DBMethLnkEvents_SubSeqReadyEventHandler) System.Delegate.Combine(onSubSeqReadyEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onSubSeqReadyEventDelegate = (_DBMethLnkEvents_SubSeqReadyEventHandler) System.Delegate.Remove(onSubSeqReadyEventDelegate, value); }
		}

		/// <summary>
		/// Named IdleStartEvent because the class already has a method called IdleStart, and C#
		/// does not allow an event and a method to share a name.
		/// </summary>
		public event _DBMethLnkEvents_IdleStartEventHandler IdleStartEvent
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onIdleStartEventDelegate = (_DBMethLnkEvents_IdleStartEventHandler) System.Delegate.Combine(onIdleStartEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onIdleStartEventDelegate = (_DBMethLnkEvents_IdleStartEventHandler) System.Delegate.Remove(onIdleStartEventDelegate, value); }
		}

		public event _DBMethLnkEvents_IdleEndEventHandler IdleEnd
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add { onIdleEndEventDelegate = (_DBMethLnkEvents_IdleEndEventHandler) System.Delegate.Combine(onIdleEndEventDelegate, value); }
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove { onIdleEndEventDelegate = (_DBMethLnkEvents_IdleEndEventHandler) System.Delegate.Remove(onIdleEndEventDelegate, value); }
		}


		/// <summary>
		/// Calls the control's Prerun and returns when that call returns. An error raised by the
		/// control surfaces as an exception from the interop call, because nothing here catches it.
		/// </summary>
		public virtual void Prerun()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("Prerun", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.Prerun();
			}
		}

		/// <summary>
		/// Same guard-and-forward shape as Prerun: the not-ready check, then a call with no
		/// arguments and no result.
		/// </summary>
		public virtual void Test()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("Test", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.Test();
			}
		}

		/// <summary>
		/// No return value. Any outcome the control reports later would have to come through its
		/// events, such as RunReady, rather than from this call.
		/// </summary>
		public virtual void Run()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("Run", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.Run();
			}
		}

		/// <summary>
		/// A separate entry point from Run and forwarded to the control's own LinkRun. The wrapper
		/// does not call Run or Prerun on the way.
		/// </summary>
		public virtual void LinkRun()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("LinkRun", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.LinkRun();
			}
		}

		/// <summary>
		/// Forwards to the control's Adjust; the wrapper does not check AdjustMode first.
		/// </summary>
		public virtual void Adjust()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("Adjust", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.Adjust();
			}
		}

		/// <summary>
		/// Abort and Stop each forward to their own control method, and this wrapper keeps no state
		/// that either one resets.
		/// </summary>
		public virtual void Abort()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("Abort", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.Abort();
			}
		}

		/// <summary>
		/// Like Abort, a single forwarded call with no local bookkeeping.
		/// </summary>
		public virtual void Stop()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("Stop", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.Stop();
			}
		}

		/// <summary>
		/// The call throws when the control is not attached rather than returning false.
		/// </summary>
		public virtual bool IsMethBusy()
		{
			// The result comes straight from the control on each call, with no caching between
			// calls.
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("IsMethBusy", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				return ocx.IsMethBusy();
			}
		}

		/// <summary>
		/// The label id is passed as a 32-bit int, and the wrapper accepts any value, including
		/// zero and negatives.
		/// </summary>
		public virtual void GotoLabelId(int lLabelId)
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("GotoLabelId", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.GotoLabelId(lLabelId);
			}
		}

		/// <summary>
		/// true and false go to the same control method, so locking and unlocking are not tracked
		/// or counted on this side.
		/// </summary>
		public virtual void LockAProg(bool bLock)
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("LockAProg", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.LockAProg(bLock);
			}
		}

		/// <summary>
		/// Passes the exit code to the control. This call raises no .NET event by itself; any
		/// resulting notification would come from the control.
		/// </summary>
		public virtual void FireExecReady(int exitcode)
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("FireExecReady", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.FireExecReady(exitcode);
			}
		}

		/// <summary>
		/// The three ints are forwarded in this exact order, so swapping the id, exit code or exit
		/// action at the call site changes their meaning at the control with no error here.
		/// </summary>
		public virtual void CustCmdKill(int nId, int nExitcode, int nExitAction)
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("CustCmdKill", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.CustCmdKill(nId, nExitcode, nExitAction);
			}
		}

		/// <summary>
		/// eSeqType is a plain int, so no enum range check happens. The file name is forwarded
		/// without path checks.
		/// </summary>
		public virtual void RunSubSeq(System.String szFile, int eSeqType)
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("RunSubSeq", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.RunSubSeq(szFile, eSeqType);
			}
		}

		/// <summary>
		/// Returns the library's MethodSensIdTypes value exactly as the control reports it. No
		/// value is mapped or defaulted on this side.
		/// </summary>
		public virtual BMETHLNKLib.MethodSensIdTypes SensorgramIdType()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("SensorgramIdType", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				return ocx.SensorgramIdType();
			}
		}

		/// <summary>
		/// Returns the control's result. Whether null section or procedure names are
		/// accepted is up to the control.
		/// </summary>
		public virtual bool IdleStart(System.String pszSect, System.String pszProc)
		{
			// As with every member here, the not-ready check runs before the control is asked
			// anything.
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("IdleStart", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				return ocx.IdleStart(pszSect, pszProc);
			}
		}

		/// <summary>
		/// Forwards to the control. The wrapper keeps no idle state of its own, so IdleState should
		/// be queried afterwards rather than assumed.
		/// </summary>
		public virtual void IdleStop()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("IdleStop", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.IdleStop();
			}
		}

		/// <summary>
		/// The command string is forwarded unchanged; the wrapper does not parse or quote it.
		/// </summary>
		public virtual void IdleStopAndStartOS9Cmd(System.String szCmd)
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("IdleStopAndStartOS9Cmd", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.IdleStopAndStartOS9Cmd(szCmd);
			}
		}

		/// <summary>
		/// A short straight from the control. The meaning of each value is defined only by the
		/// control, because the wrapper neither maps nor compares it.
		/// </summary>
		public virtual short IdleState()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("IdleState", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				return ocx.IdleState();
			}
		}

		/// <summary>
		/// All three arguments are passed by ref, so the control can write new values into the
		/// caller's own variables. C# requires each to be assigned before the call.
		/// </summary>
		public virtual short IdleGetInfo(ref System.String szSect, ref System.String szProc, ref int lExitCode)
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("IdleGetInfo", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				// The same ref variables go to the control, so whatever the control writes back is
				// visible to the caller when this returns. The short result is returned
				// separately.
				return ocx.IdleGetInfo(ref szSect, ref szProc, ref lExitCode);
			}
		}

		/// <summary>
		/// The id is passed as given, and the wrapper does not check that an RPoint with that id
		/// was ever raised.
		/// </summary>
		public virtual void FinishRPoint(int uniqueId)
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("FinishRPoint", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.FinishRPoint(uniqueId);
			}
		}

		/// <summary>
		/// Reached both directly and through the about-box delegate set in the constructor, so both
		/// paths throw the same way when the control is not ready.
		/// </summary>
		public virtual void AboutBox()
		{
			if (ocx == null)
			{
				throw new AxHost.InvalidActiveXStateException("AboutBox", AxHost.ActiveXInvokeKind.MethodInvoke);
			}
			else
			{
				ocx.AboutBox();
			}
		}
		/// <summary>
		/// Relies on ocx already being set, because the connection point is looked up on it. With
		/// ocx null, the cookie constructor throws and the catch below leaves no events connected.
		/// </summary>
		protected override void CreateSink()
		{
			// Any exception from building the multicaster or the cookie is caught and dropped. A
			// failed hookup leaves the host running with no control events delivered and no error
			// shown.
			try
			{
				// Built around this host instance, so the sink object has a reference to the
				// control it belongs to.
				eventMulticaster = new AxBMethLnkEventMulticaster(this);
				// ConnectionPointCookie finds the connection point for _DBMethLnkEvents on ocx and
				// registers the multicaster with it. The sink must implement that interface or the
				// constructor throws. The returned cookie is what DetachSink disconnects.
				cookie = new ConnectionPointCookie(ocx, eventMulticaster, typeof(BMETHLNKLib._DBMethLnkEvents));
			}
			catch (System.Exception)
			{
			}
		}

		/// <summary>
		/// AxHost calls this to undo CreateSink. Disconnect removes the multicaster from the
		/// control's connection point, so the control stops calling it.
		/// </summary>
		protected override void DetachSink()
		{
			// If CreateSink never assigned cookie, the call below throws on null and the catch
			// absorbs it, so detaching without a prior connection has no visible effect.
			try
			{
				cookie.Disconnect();
			}
			catch (System.Exception)
			{
			}
		}

		/// <summary>
		/// GetOcx returns the created ActiveX object, and the cast fails if that object does not
		/// expose _DBMethLnk. The catch then leaves ocx as it was (null unless an earlier call
		/// succeeded), so every wrapper member keeps throwing InvalidActiveXStateException.
		/// </summary>
		protected override void AttachInterfaces()
		{
			try
			{
				ocx = (BMETHLNKLib._DBMethLnk) GetOcx();
			}
			catch (System.Exception)
			{
			}
		}

		/// <summary>
		/// The null test is needed because the field is null with no subscribers, and invoking it
		/// would throw. sender and e are passed on exactly as received.
		/// </summary>
		internal void RaiseOnAdjustReady(object sender, EventArgs e)
		{
			if (onAdjustReadyEventDelegate != null) onAdjustReadyEventDelegate(sender, e);
		}

		/// <summary>
		/// Handlers run in subscription order on the calling thread. An exception from one handler
		/// stops the remaining ones and propagates to whoever called this method.
		/// </summary>
		internal void RaiseOnPrerunReady(object sender, _DBMethLnkEvents_PrerunReadyEvent e)
		{
			if (onPrerunReadyEventDelegate != null) onPrerunReadyEventDelegate(sender, e);
		}

		internal void RaiseOnTestReady(object sender, _DBMethLnkEvents_TestReadyEvent e)
		{
			if (onTestReadyEventDelegate != null) onTestReadyEventDelegate(sender, e);
		}

		internal void RaiseOnRunReady(object sender, _DBMethLnkEvents_RunReadyEvent e)
		{
			if (onRunReadyEventDelegate != null) onRunReadyEventDelegate(sender, e);
		}

		/// <summary>
		/// Plain EventArgs event, invoked the same way as AdjustReady.
		/// </summary>
		internal void RaiseOnRunStart(object sender, EventArgs e)
		{
			if (onRunStartEventDelegate != null) onRunStartEventDelegate(sender, e);
		}

		internal void RaiseOnCycleStart(object sender, _DBMethLnkEvents_CycleStartEvent e)
		{
			if (onCycleStartEventDelegate != null) onCycleStartEventDelegate(sender, e);
		}

		internal void RaiseOnPrepare4Dip(object sender, _DBMethLnkEvents_Prepare4DipEvent e)
		{
			if (onPrepare4DipEventDelegate != null) onPrepare4DipEventDelegate(sender, e);
		}

		internal void RaiseOnNewWindow(object sender, _DBMethLnkEvents_NewWindowEvent e)
		{
			if (onNewWindowEventDelegate != null) onNewWindowEventDelegate(sender, e);
		}

		internal void RaiseOnChartTitle(object sender, _DBMethLnkEvents_ChartTitleEvent e)
		{
			if (onChartTitleEventDelegate != null) onChartTitleEventDelegate(sender, e);
		}

		internal void RaiseOnSetScale(object sender, _DBMethLnkEvents_SetScaleEvent e)
		{
			if (onSetScaleEventDelegate != null) onSetScaleEventDelegate(sender, e);
		}

		internal void RaiseOnKeyword(object sender, _DBMethLnkEvents_KeywordEvent e)
		{
			if (onKeywordEventDelegate != null) onKeywordEventDelegate(sender, e);
		}

		/// <summary>
		/// Only invokes the RPoint handlers; it does not call FinishRPoint or otherwise answer the
		/// control.
		/// </summary>
		internal void RaiseOnRPoint(object sender, _DBMethLnkEvents_RPointEvent e)
		{
			if (onRPointEventDelegate != null) onRPointEventDelegate(sender, e);
		}

		internal void RaiseOnAPoint(object sender, _DBMethLnkEvents_APointEvent e)
		{
			if (onAPointEventDelegate != null) onAPointEventDelegate(sender, e);
		}

		internal void RaiseOnCycleStartReady(object sender, _DBMethLnkEvents_CycleStartReadyEvent e)
		{
			if (onCycleStartReadyEventDelegate != null) onCycleStartReadyEventDelegate(sender, e);
		}

		internal void RaiseOnCycleEnd(object sender, _DBMethLnkEvents_CycleEndEvent e)
		{
			if (onCycleEndEventDelegate != null) onCycleEndEventDelegate(sender, e);
		}

		internal void RaiseOnAlert(object sender, _DBMethLnkEvents_AlertEvent e)
		{
			if (onAlertEventDelegate != null) onAlertEventDelegate(sender, e);
		}

		/// <summary>
		/// Each error-box event has its own Raise method, so raising ErrorBox does not trigger
		/// OS9ErrorBox or SeqErrorBox handlers.
		/// </summary>
		internal void RaiseOnErrorBox(object sender, _DBMethLnkEvents_ErrorBoxEvent e)
		{
			if (onErrorBoxEventDelegate != null) onErrorBoxEventDelegate(sender, e);
		}

		internal void RaiseOnOS9ErrorBox(object sender, _DBMethLnkEvents_OS9ErrorBoxEvent e)
		{
			if (onOS9ErrorBoxEventDelegate != null) onOS9ErrorBoxEventDelegate(sender, e);
		}

		internal void RaiseOnSeqErrorBox(object sender, _DBMethLnkEvents_SeqErrorBoxEvent e)
		{
			if (onSeqErrorBoxEventDelegate != null) onSeqErrorBoxEventDelegate(sender, e);
		}

		internal void RaiseOnHideMessage(object sender, EventArgs e)
		{
			if (onHideMessageEventDelegate != null) onHideMessageEventDelegate(sender, e);
		}

		internal void RaiseOnShowMessage(object sender, _DBMethLnkEvents_ShowMessageEvent e)
		{
			if (onShowMessageEventDelegate != null) onShowMessageEventDelegate(sender, e);
		}

		/// <summary>
		/// Invokes handlers of TraceEvent, the event whose name differs from the Trace property.
		/// </summary>
		internal void RaiseOnTraceEvent(object sender, _DBMethLnkEvents_TraceEvent e)
		{
			if (onTraceEventDelegate != null) onTraceEventDelegate(sender, e);
		}

		/// <summary>
		/// One of the four plain EventArgs raises, so handlers receive whatever EventArgs the
		/// caller supplies.
		/// </summary>
		internal void RaiseOnTraceListClear(object sender, EventArgs e)
		{
			if (onTraceListClearEventDelegate != null) onTraceListClearEventDelegate(sender, e);
		}

		internal void RaiseOnTraceListAdd(object sender, _DBMethLnkEvents_TraceListAddEvent e)
		{
			if (onTraceListAddEventDelegate != null) onTraceListAddEventDelegate(sender, e);
		}

		internal void RaiseOnTraceListMark(object sender, _DBMethLnkEvents_TraceListMarkEvent e)
		{
			if (onTraceListMarkEventDelegate != null) onTraceListMarkEventDelegate(sender, e);
		}

		internal void RaiseOnCleanWorkSpace(object sender, _DBMethLnkEvents_CleanWorkSpaceEvent e)
		{
			if (onCleanWorkSpaceEventDelegate != null) onCleanWorkSpaceEventDelegate(sender, e);
		}

		internal void RaiseOnRefPt(object sender, _DBMethLnkEvents_RefPtEvent e)
		{
			if (onRefPtEventDelegate != null) onRefPtEventDelegate(sender, e);
		}

		internal void RaiseOnFileTag(object sender, _DBMethLnkEvents_FileTagEvent e)
		{
			if (onFileTagEventDelegate != null) onFileTagEventDelegate(sender, e);
		}

		/// <summary>
		/// Invokes Exec handlers only. It is separate from the FireExecReady method, which calls
		/// into the control instead.
		/// </summary>
		internal void RaiseOnExec(object sender, _DBMethLnkEvents_ExecEvent e)
		{
			if (onExecEventDelegate != null) onExecEventDelegate(sender, e);
		}

		internal void RaiseOnAppendLines(object sender, _DBMethLnkEvents_AppendLinesEvent e)
		{
			if (onAppendLinesEventDelegate != null) onAppendLinesEventDelegate(sender, e);
		}

		internal void RaiseOnReferenceMode(object sender, _DBMethLnkEvents_ReferenceModeEvent e)
		{
			if (onReferenceModeEventDelegate != null) onReferenceModeEventDelegate(sender, e);
		}

		internal void RaiseOnPlaySound(object sender, _DBMethLnkEvents_PlaySoundEvent e)
		{
			if (onPlaySoundEventDelegate != null) onPlaySoundEventDelegate(sender, e);
		}

		/// <summary>
		/// Invokes handlers with the given event object. Any values a handler places on that object
		/// stay on it for the caller to read after this returns.
		/// </summary>
		internal void RaiseOnQueryRack(object sender, _DBMethLnkEvents_QueryRackEvent e)
		{
			if (onQueryRackEventDelegate != null) onQueryRackEventDelegate(sender, e);
		}

		internal void RaiseOnQueryFlowcell(object sender, _DBMethLnkEvents_QueryFlowcellEvent e)
		{
			if (onQueryFlowcellEventDelegate != null) onQueryFlowcellEventDelegate(sender, e);
		}

		internal void RaiseOnCustCmdExit(object sender, _DBMethLnkEvents_CustCmdExitEvent e)
		{
			if (onCustCmdExitEventDelegate != null) onCustCmdExitEventDelegate(sender, e);
		}

		internal void RaiseOnCustCmdStart(object sender, _DBMethLnkEvents_CustCmdStartEvent e)
		{
			if (onCustCmdStartEventDelegate != null) onCustCmdStartEventDelegate(sender, e);
		}

		internal void RaiseOnSubSeqReady(object sender, _DBMethLnkEvents_SubSeqReadyEvent e)
		{
			if (onSubSeqReadyEventDelegate != null) onSubSeqReadyEventDelegate(sender, e);
		}

		/// <summary>
		/// Invokes the IdleStartEvent handlers; it is unrelated to the IdleStart method, which
		/// calls into the control.
		/// </summary>
		internal void RaiseOnIdleStartEvent(object sender, _DBMethLnkEvents_IdleStartEvent e)
		{
			if (onIdleStartEventDelegate != null) onIdleStartEventDelegate(sender, e);
		}

		/// <summary>
		/// The last Raise method, following the same null-test-then-invoke pattern as all the
		/// others.
		/// </summary>
		internal void RaiseOnIdleEnd(object sender, _DBMethLnkEvents_IdleEndEvent e)
		{
			if (onIdleEndEventDelegate != null) onIdleEndEventDelegate(sender, e);
		}

		#endregion AXHOST
	}
}
