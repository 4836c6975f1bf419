/*
 * Handler signature for APoint events: a sender plus the APoint argument object.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_APointEventHandler(object sender, _DBMethLnkEvents_APointEvent e);
}
