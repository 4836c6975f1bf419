/*
 * Handler signature for CycleStartReady events, carrying only the cycle number.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_CycleStartReadyEventHandler(object sender, _DBMethLnkEvents_CycleStartReadyEvent e);
}
