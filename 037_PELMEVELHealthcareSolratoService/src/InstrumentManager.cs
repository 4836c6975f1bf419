/*
 * Runs commands on an instrument through a COM link control and reads back their results. Each
 * operation queues a command string, polls until the control is no longer busy or 20 seconds pass,
 * then checks the exit code. The control's Stdout lines are appended to a shared buffer, which the
 * calibration read parses as key=value lines to pull out three comma-separated values. Connection
 * events update a connected flag and are forwarded to subscribers through ConnectionStateChanged.
 */
using System;
using System.Windows.Forms;
using AxBCOMLNKLib;

namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    public class InstrumentManager
    {
        private readonly LogManager _logManager;
        private readonly AxBComLnk _bComLnk;
        /// <summary>
        /// Stdout is collected here, one line at a time and each followed by "\n"; only
        /// GetCalibrationValues clears it, so output from other commands builds up until then.
        /// </summary>
        private string _capturedStdout;
        /// <summary>
        /// Once true, later Connection events are ignored until a method sets this back to false.
        /// </summary>
        private bool _isConnected;

        public event EventHandler<ConnectionStateChangedEventArgs> ConnectionStateChanged;

        public InstrumentManager(AxBComLnk bComLnk, LogManager logManager)
        {
            _logManager = logManager;
            _bComLnk = bComLnk;
            _bComLnk.Connection += _bComLnk_Connection;
            _bComLnk.Stdout += (sender, e) => _capturedStdout += string.Format("{0}\n", e.szLine);
        }

        public void ConnectToInstrument(short comport)
        {
            // Subscribers see Offline before the port changes, whatever state the link was in.
            if (ConnectionStateChanged != null)
                ConnectionStateChanged(this, new ConnectionStateChangedEventArgs { ConnectionState = ConnectionState.Offline });
            _logManager.Add(string.Format("Connecting to instrument @ COMPORT: {0}", comport));
            // Cleared before the port is set, so the next Connection event reporting Ready is
            // forwarded and latched again.
            _isConnected = false;
            _bComLnk.ComPort = comport;
        }

        private void _bComLnk_Connection(object sender, _DBComLnkEvents_ConnectionEvent e)
        {
            // While latched, every event is dropped, including any that report the link going
            // down.
            if (_isConnected)
                return;
            // Every non-Ready event before the latch is forwarded as its ConnectionState value,
            // and so is the Ready event that sets the latch.
            _isConnected = (e.connection == (int)ConnectionState.Ready);
            if (ConnectionStateChanged != null)
                ConnectionStateChanged(this, new ConnectionStateChangedEventArgs { ConnectionState = (ConnectionState)e.connection });
        }

        public CalibrationConfig GetCalibrationValues()
        {
            try
            {
                // Cleared before queuing, so the parse sees only output that arrives after this
                // point.
                _capturedStdout = "";
                _bComLnk.QueueSpawn = "config therm_air_calib";
                if (!WaitForInstrument(new TimeSpan(0, 0, 20)))
                    throw new TimeoutException("The instrument hasn't finished in time");

                if (_bComLnk.LastExitcode() != 0)
                    throw new Exception(string.Format("Error {0} while executing command: {1}", ToOs9ErrorCode(_bComLnk.LastExitcode()), "config therm_air_calib"));

                string result;
                try
                {
                    // If the key is not found, ArgumentException gives defaults directly, without
                    // the critical log entry.
                    result = GetConfigValue(_capturedStdout, "therm_air_calib");
                }
                catch (ArgumentException)
                {
                    return new CalibrationConfig { UseDefaults = true };
                }

                // "1200,1100,1000" gives RAt4 "1200", RAt25 "1100" and RAt45 "1000". "1200" alone
                // gives "Value not found" for the other two. Values stay strings and are not
                // checked.
                var dataArray = result.Split(',');
                var sR4 = (dataArray.Length >= 1 ? dataArray[0] : "Value not found");
                var sR25 = (dataArray.Length >= 2 ? dataArray[1] : "Value not found");
                var sR45 = (dataArray.Length >= 3 ? dataArray[2] : "Value not found");

                return new CalibrationConfig { UseDefaults = false, RAt4 = sR4, RAt25 = sR25, RAt45 = sR45 };
            }
            catch (Exception)
            {
                // Timeouts, non-zero exit codes and parse failures all end here and return
                // defaults instead of throwing.
                _logManager.Add("An error occured while load the values", LogLevel.Critical);
                return new CalibrationConfig { UseDefaults = true };
            }
        }

        internal void SetCalibrationValues(CalibrationConfig config)
        {
            // With UseDefaults the command ends at "=" with no values after it.
            var command = "config therm_air_calib=";
            if (!config.UseDefaults)
                command += string.Format("{0},{1},{2}", config.RAt4, config.RAt25, config.RAt45);

            try
            {
                _bComLnk.QueueSpawn = command;
                if (!WaitForInstrument(new TimeSpan(0, 0, 20)))
                    throw new TimeoutException("The instrument hasn't finished in time");
                if (_bComLnk.LastExitcode() != 0)
                    throw new Exception(string.Format("Error {0} while executing command: {1}", ToOs9ErrorCode(_bComLnk.LastExitcode()), command));
                _logManager.Add("Calibration values written to Bioconf", LogLevel.Success);
            }
            catch (Exception)
            {
                _logManager.Add("Failed to write calibration values", LogLevel.Critical);
                // Unlike the read, a failed write is logged and then rethrown to the caller.
                throw;
            }
        }

        internal void RestartInstrument()
        {
            _logManager.Add("Restarting instrument so changes can take affect");
            _isConnected = false;
            // Queued without waiting for the instrument or checking an exit code.
            _bComLnk.QueueSpawn = "reset";
        }

        internal void RestartTemperatureController()
        {
            _logManager.Add("Restarting the instrument temperatur controller");
            _isConnected = false;
            try
            {
                // The three commands run in order, and the first timeout or non-zero exit skips
                // the rest.
                _bComLnk.QueueSpawn = "temp_o -i";
                if (!WaitForInstrument(new TimeSpan(0, 0, 20)))
                    throw new TimeoutException("Failed to stop temp_o");
                if (_bComLnk.LastExitcode() != 0)
                    throw new Exception(string.Format("Error {0} while stopping temp_o", ToOs9ErrorCode(_bComLnk.LastExitcode())));

                _bComLnk.QueueSpawn = "temp_t -i";
                if (!WaitForInstrument(new TimeSpan(0, 0, 20)))
                    throw new TimeoutException("Failed to stop temp_t");
                if (_bComLnk.LastExitcode() != 0)
                    throw new Exception(string.Format("Error {0} while stopping temp_t", ToOs9ErrorCode(_bComLnk.LastExitcode())));

                _bComLnk.QueueSpawn = "temp_o d -g";
                if (!WaitForInstrument(new TimeSpan(0, 0, 20)))
                    throw new TimeoutException("Failed to restart temp_o");
                if (_bComLnk.LastExitcode() != 0)
                    throw new Exception(string.Format("Error {0} while restart temp_o", ToOs9ErrorCode(_bComLnk.LastExitcode())));

                _logManager.Add("Temperatur controller restarted with default temperature", LogLevel.Success);
            }
            catch (Exception ex)
            {
                _logManager.Add(ex.Message, LogLevel.Critical);
                _logManager.Add("Restarting instrument instead", LogLevel.Critical);
                // The reset is queued without waiting, as in RestartInstrument.
                _bComLnk.QueueSpawn = "reset";
            }
        }

        public static string GetConfigValue(string text, string key)
        {
            string[] lines = text.Split(new[] { "\r\n", "\n" }, StringSplitOptions.None);

            foreach (string s in lines)
            {
                var parts = s.Split('=');
                // A line matches only if it has exactly one '=' and its left side ends with the
                // key, ignoring case. Values containing '=' are skipped, and the first match wins.
                if (parts.Length == 2 && parts[0].EndsWith(key, StringComparison.InvariantCultureIgnoreCase))
                {
                    return parts[1];
                }
            }
            throw new ArgumentException("key");
        }

        private bool WaitForInstrument(TimeSpan timeout)
        {
            var timeoutTime = DateTime.Now.Add(timeout);
            // Polls every 50 ms. DoEvents pumps messages so the control's Stdout and Connection
            // events can run during the wait.
            while (_bComLnk.Busy && DateTime.Now < timeoutTime)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(50);
            }
            // Returns true only if the control is idle by the end. A timeout with the control
            // still busy gives false.
            return _bComLnk.Busy == false;
        }

        private static string ToOs9ErrorCode(int exitCode)
        {
            // Splits the exit code into its high and low bytes. For example, 0x0203 becomes "2:3".
            var machineIdentifier = (byte)(exitCode >> 8);
            var program = (byte)(exitCode & 0xFF);
            return string.Format("{0}:{1}", machineIdentifier, program);
        }
    }
}
