/*
 * Handler signature for RefPt events: an index plus a time.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_RefPtEventHandler(object sender, _DBMethLnkEvents_RefPtEvent e);
}
