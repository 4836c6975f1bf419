/*
 * Keeps an in-memory, append-only list of timestamped log items and notifies the NewLogEntry
 * subscribers after each item is stored. InstrumentManager writes progress and failures here, and
 * readers either subscribe or read the LogItems view.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    public class LogManager
    {
        private readonly List<LogItem> _logItems = new List<LogItem>();

        /// <summary>
        /// Each read wraps the live list, so the view reflects entries added later.
        /// </summary>
        public ReadOnlyCollection<LogItem> LogItems { get { return new ReadOnlyCollection<LogItem>(_logItems); } }

        /// <summary>
        /// A public delegate field rather than an event, so outside code can replace or invoke it.
        /// </summary>
        public EventHandler<NewLogEntryEventHandler> NewLogEntry;

        internal void Add(string text)
        {
            Add(text, LogLevel.Normal);
        }

        public void Add(string text, LogLevel level)
        {
            var logItem = new LogItem(text, level);
            _logItems.Add(logItem);
            // Subscribers are called on the thread that adds the entry.
            if (NewLogEntry != null)
                NewLogEntry(this, new NewLogEntryEventHandler(logItem));
        }
    }
}
