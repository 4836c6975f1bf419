/*
 * Handler signature for RunReady events, whose fields are never read back.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_RunReadyEventHandler(object sender, _DBMethLnkEvents_RunReadyEvent e);
}
