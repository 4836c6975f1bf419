/*
 * Handler signature for CleanWorkSpace; setting e.cancel changes the caller's ref bool.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_CleanWorkSpaceEventHandler(object sender, _DBMethLnkEvents_CleanWorkSpaceEvent e);
}
