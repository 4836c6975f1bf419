/*
 * Event arguments carrying the single log item that LogManager has just stored.
 */
using System;

namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    public class NewLogEntryEventHandler : EventArgs
    {
        public NewLogEntryEventHandler(LogItem logItem) {
            LogItem = logItem;
        }

        public LogItem LogItem { get; }
    }
}
