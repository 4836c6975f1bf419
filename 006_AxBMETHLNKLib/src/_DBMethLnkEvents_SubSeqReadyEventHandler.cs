/*
 * Handler signature for SubSeqReady events: a file name and error code.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_SubSeqReadyEventHandler(object sender, _DBMethLnkEvents_SubSeqReadyEvent e);
}
