/*
 * Handler signature for FileTag events: a sender plus the tag string.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_FileTagEventHandler(object sender, _DBMethLnkEvents_FileTagEvent e);
}
