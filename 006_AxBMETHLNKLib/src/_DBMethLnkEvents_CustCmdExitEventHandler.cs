/*
 * Handler signature for CustCmdExit events: a sender plus exit details.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_CustCmdExitEventHandler(object sender, _DBMethLnkEvents_CustCmdExitEvent e);
}
