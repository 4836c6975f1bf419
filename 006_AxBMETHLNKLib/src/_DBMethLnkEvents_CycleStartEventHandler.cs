/*
 * Handler signature for CycleStart; e.crvClientId flows back to the caller.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_CycleStartEventHandler(object sender, _DBMethLnkEvents_CycleStartEvent e);
}
