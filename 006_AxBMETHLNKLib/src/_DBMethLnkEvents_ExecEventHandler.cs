/*
 * Handler signature for Exec events: a sender plus command arguments.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_ExecEventHandler(object sender, _DBMethLnkEvents_ExecEvent e);
}
