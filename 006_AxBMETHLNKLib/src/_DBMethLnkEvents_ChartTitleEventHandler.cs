/*
 * Handler signature for ChartTitle events: a sender plus its title arguments.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_ChartTitleEventHandler(object sender, _DBMethLnkEvents_ChartTitleEvent e);
}
