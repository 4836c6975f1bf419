/*
 * Handler signature for ShowMessage events carrying the template string.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_ShowMessageEventHandler(object sender, _DBMethLnkEvents_ShowMessageEvent e);
}
