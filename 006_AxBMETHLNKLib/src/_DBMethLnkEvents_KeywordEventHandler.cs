/*
 * Handler signature for Keyword events: cycle, flag, keyword and value.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_KeywordEventHandler(object sender, _DBMethLnkEvents_KeywordEvent e);
}
