/*
 * Handler signature for ErrorBox; e.replyBtn flows back to the caller.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_ErrorBoxEventHandler(object sender, _DBMethLnkEvents_ErrorBoxEvent e);
}
