/*
 * Handler signature for IdleEnd events: exit code plus two strings.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_IdleEndEventHandler(object sender, _DBMethLnkEvents_IdleEndEvent e);
}
