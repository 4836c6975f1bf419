/*
 * Handler signature for QueryRack; only e.cancel flows back to the caller.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_QueryRackEventHandler(object sender, _DBMethLnkEvents_QueryRackEvent e);
}
