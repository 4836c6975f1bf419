/*
 * Handler signature for TraceListMark events: a line plus a mark type.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_TraceListMarkEventHandler(object sender, _DBMethLnkEvents_TraceListMarkEvent e);
}
