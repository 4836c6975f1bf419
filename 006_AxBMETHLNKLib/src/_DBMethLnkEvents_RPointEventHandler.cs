/*
 * Handler signature for RPoint events carrying the eight RPoint arguments.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_RPointEventHandler(object sender, _DBMethLnkEvents_RPointEvent e);
}
