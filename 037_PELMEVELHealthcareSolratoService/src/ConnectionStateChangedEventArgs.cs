/*
 * Event data carrying the connection state reported by the instrument link.
 */
using System;

namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    public class ConnectionStateChangedEventArgs : EventArgs
    {
        public ConnectionState ConnectionState { get; set; }
    }
}
