/*
 * Handler signature for NewWindow events: cycle, window id and title.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_NewWindowEventHandler(object sender, _DBMethLnkEvents_NewWindowEvent e);
}
