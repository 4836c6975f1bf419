/*
 * Shows a window that hosts the BComLnk ActiveX link control and a log list, and passes that link
 * and a LogManager to an InstrumentManager. The connection is opened once the window is first
 * shown. Each connection state change is logged, and the calibrate button is enabled only while
 * the state is Ready. Clicking the button reads the calibration values, lets EditDialog change
 * them, writes them back and restarts the temperature controller. Log entries arrive through
 * NewLogEntry and are drawn in a colour chosen by their level.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using AxBCOMLNKLib;

namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    /// <summary>
    /// The tool's window: connects to the instrument, shows the log, and reads, edits and writes the
    /// air-sensor calibration values.
    /// </summary>
    public class MainForm : Form
    {
        private readonly short _comPort;
        private readonly LogManager _logManager = new LogManager();
        private readonly AxBComLnk _bComLnk = new AxBComLnk();
        /// <summary>
        /// OwnerDrawFixed leaves all painting of rows to LogListBox_DrawItem.
        /// </summary>
        private readonly ListBox _logListBox = new ListBox { Dock = DockStyle.Fill, DrawMode = DrawMode.OwnerDrawFixed };
        private readonly Button _calibrateButton = new Button { Dock = DockStyle.Bottom, Height = 32, Text = "Read and edit calibration values...", Enabled = false };
        private readonly InstrumentManager _instrumentManager;

        public MainForm(short comPort)
        {
            _comPort = comPort;
            Text = "Air sensor calibration";
            ClientSize = new Size(480, 320);
            ((System.ComponentModel.ISupportInitialize)_bComLnk).BeginInit();
            Controls.Add(_logListBox);
            Controls.Add(_calibrateButton);
            Controls.Add(_bComLnk);
            ((System.ComponentModel.ISupportInitialize)_bComLnk).EndInit();
            _logListBox.DrawItem += LogListBox_DrawItem;
            _calibrateButton.Click += CalibrateButton_Click;
            // Add returns the new row's index, so setting TopIndex to it scrolls the newest entry
            // into view. The list holds LogItem objects, which DrawItem casts back.
            _logManager.NewLogEntry += (sender, e) => _logListBox.TopIndex = _logListBox.Items.Add(e.LogItem);
            _instrumentManager = new InstrumentManager(_bComLnk, _logManager);
            // The handler is subscribed in the constructor, before OnShown starts connecting, so
            // no early state change is missed.
            _instrumentManager.ConnectionStateChanged += InstrumentManager_ConnectionStateChanged;
        }

        /// <summary>
        /// Connecting here lets the window and its log appear before the connection attempt begins.
        /// </summary>
        protected override void OnShown(EventArgs e)
        {
            base.OnShown(e);
            _instrumentManager.ConnectToInstrument(_comPort);
        }

        private void InstrumentManager_ConnectionStateChanged(object sender, ConnectionStateChangedEventArgs e)
        {
            // For example, Ready is logged green as "Instrument Ready", and Offline in the default
            // colour as "Instrument Offline".
            _logManager.Add("Instrument " + e.ConnectionState, e.ConnectionState == ConnectionState.Ready ? LogLevel.Success : LogLevel.Normal);
            _calibrateButton.Enabled = e.ConnectionState == ConnectionState.Ready;
        }

        private void CalibrateButton_Click(object sender, EventArgs e)
        {
            // The dialog edits config in place, and the values are written back only when it
            // returns OK.
            var config = _instrumentManager.GetCalibrationValues();
            if (EditDialog.DoModal(this, config) != DialogResult.OK)
                return;
            try
            {
                _instrumentManager.SetCalibrationValues(config);
            }
            catch (Exception)
            {
                // If the write throws, the temperature controller is not restarted.
                return;
            }
            _calibrateButton.Enabled = false;
            _instrumentManager.RestartTemperatureController();
            _calibrateButton.Enabled = true;
        }

        private void LogListBox_DrawItem(object sender, DrawItemEventArgs e)
        {
            // DrawItem can be raised with index -1, which has no item to cast.
            if (e.Index < 0)
                return;
            var item = (LogItem)_logListBox.Items[e.Index];
            var color = item.Level == LogLevel.Critical ? Color.Red : item.Level == LogLevel.Success ? Color.Green : e.ForeColor;
            e.DrawBackground();
            TextRenderer.DrawText(e.Graphics, item.Text, e.Font, e.Bounds, color, TextFormatFlags.Left);
        }
    }
}
