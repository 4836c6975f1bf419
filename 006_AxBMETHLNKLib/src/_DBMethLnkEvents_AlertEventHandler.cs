/*
 * Handler signature for Alert; replyBtn and gotoLabelId set on e flow back to the caller.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_AlertEventHandler(object sender, _DBMethLnkEvents_AlertEvent e);
}
