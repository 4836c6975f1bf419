/*
 * Log entry fixed at creation, with its text prefixed by the local short time, such as "14:05
 * Connecting…".
 */
using System;

namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    public class LogItem
    {
        public LogItem(string text, LogLevel level)
        {
            Level = level;
            Text = DateTime.Now.ToShortTimeString() + " " + text;
        }
        
        public string Text { get; private set; }

        public LogLevel Level { get; private set; }
    }
}
