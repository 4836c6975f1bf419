/*
 * Handler signature for SetScale events carrying all nine scale arguments.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_SetScaleEventHandler(object sender, _DBMethLnkEvents_SetScaleEvent e);
}
