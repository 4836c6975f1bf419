/*
 * Handler signature for CustCmdStart; e.nExitAction flows back to the caller.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_CustCmdStartEventHandler(object sender, _DBMethLnkEvents_CustCmdStartEvent e);
}
