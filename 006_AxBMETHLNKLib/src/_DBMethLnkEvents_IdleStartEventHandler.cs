/*
 * Handler signature for IdleStart events: a sender plus two strings.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_IdleStartEventHandler(object sender, _DBMethLnkEvents_IdleStartEvent e);
}
