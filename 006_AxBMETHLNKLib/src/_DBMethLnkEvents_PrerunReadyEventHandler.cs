/*
 * Handler signature for PrerunReady events, whose fields are never read back.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_PrerunReadyEventHandler(object sender, _DBMethLnkEvents_PrerunReadyEvent e);
}
