/*
 * Handler signature for TestReady events, whose fields are never read back.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_TestReadyEventHandler(object sender, _DBMethLnkEvents_TestReadyEvent e);
}
