/*
 * Handler signature for PlaySound events: a sender plus sound arguments.
 */
namespace AxBMETHLNKLib 
{
    using System.Windows.Forms;

    public delegate void _DBMethLnkEvents_PlaySoundEventHandler(object sender, _DBMethLnkEvents_PlaySoundEvent e);
}
