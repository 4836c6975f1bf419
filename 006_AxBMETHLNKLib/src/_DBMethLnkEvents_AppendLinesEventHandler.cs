/*
 * Handler signature for AppendLines; e.lines set here replaces the caller's string.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_AppendLinesEventHandler(object sender, _DBMethLnkEvents_AppendLinesEvent e);
}
