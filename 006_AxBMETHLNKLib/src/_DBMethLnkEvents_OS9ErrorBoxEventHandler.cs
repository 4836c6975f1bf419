/*
 * Handler signature for OS9ErrorBox; e.replyBtn flows back to the caller.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_OS9ErrorBoxEventHandler(object sender, _DBMethLnkEvents_OS9ErrorBoxEvent e);
}
