/*
 * Handler signature for QueryFlowcell; e.refMode and e.cancel flow back.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_QueryFlowcellEventHandler(object sender, _DBMethLnkEvents_QueryFlowcellEvent e);
}
