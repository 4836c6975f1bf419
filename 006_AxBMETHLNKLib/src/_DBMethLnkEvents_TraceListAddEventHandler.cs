/*
 * Handler signature for TraceListAdd events: a string plus a mark type.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_TraceListAddEventHandler(object sender, _DBMethLnkEvents_TraceListAddEvent e);
}
