/*
 * Handler signature for Prepare4Dip; e.dipClientId flows back to the caller.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_Prepare4DipEventHandler(object sender, _DBMethLnkEvents_Prepare4DipEvent e);
}
