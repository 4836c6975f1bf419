/*
 * Handler signature for ReferenceMode events carrying the setting string.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_ReferenceModeEventHandler(object sender, _DBMethLnkEvents_ReferenceModeEvent e);
}
