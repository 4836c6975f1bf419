/*
 * Handler signature for SeqErrorBox; e.replyBtn flows back to the caller.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_SeqErrorBoxEventHandler(object sender, _DBMethLnkEvents_SeqErrorBoxEvent e);
}
