/*
 * Handler signature for Trace events, raised through the parent's RaiseOnTraceEvent.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_TraceEventHandler(object sender, _DBMethLnkEvents_TraceEvent e);
}
