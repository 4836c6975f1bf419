/*
 * Handler signature for CycleEnd events: a sender plus cycle and flags.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_CycleEndEventHandler(object sender, _DBMethLnkEvents_CycleEndEvent e);
}
