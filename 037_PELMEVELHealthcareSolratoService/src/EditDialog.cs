/*
 * Modal dialog that lets the user choose between instrument default calibration resistances and
 * three custom values, and writes the choice back into the CalibrationConfig it was given. DoModal
 * copies the config into the controls, and setting the radio buttons and texts there fires the
 * same change handlers that user edits fire. Each text change is checked with
 * ResistanceValueValidator and the result is stored in the error provider. The OK button is
 * enabled when the default option is checked or no text box carries an error. Cancel closes the
 * dialog without touching the config.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace PELMEVEL.Healthcare.Solrato.ServiceTools.ThermAirCalib
{
    public class EditDialog : Form
    {
        private IContainer components;
        private RadioButton defaultRadioButton;
        private RadioButton customRadioButton;
        private Panel customValuesPanel;
        private Label _rAt4Label;
        private Label _rAt25Label;
        private TextBox rAt4TextBox;
        private TextBox rAt25TextBox;
        private Button _okButton;
        private Button _cancelButton;
        private Label _rAt45Label;
        private TextBox rAt45TextBox;
        /// <summary>
        /// The error text stored per text box is also the validity state that SetOkButtonState
        /// reads; an empty string means valid.
        /// </summary>
        private ErrorProvider _errorProvider;
        private Label label6;
        private Label label5;
        private Label label2;
        private Label label1;

        private EditDialog() {
            InitializeComponent();
        }
        
        /// <summary>
        /// The caller's config object is changed in place only when OK is clicked, so after Cancel
        /// it keeps its old values.
        /// </summary>
        internal static DialogResult DoModal(Form parent, CalibrationConfig config)
        {
            // These initializers run after InitializeComponent has wired the handlers, so checking
            // a radio button and assigning texts already runs validation and sets the OK button
            // state.
            var dialog = new EditDialog
                             {
                                 Owner = parent,
                                 StartPosition = FormStartPosition.CenterParent,
                                 Config = config,
                                 defaultRadioButton = {Checked = config.UseDefaults},
                                 customRadioButton = {Checked = !config.UseDefaults},
                                 rAt4TextBox = {Text = config.RAt4},
                                 rAt25TextBox = {Text = config.RAt25},
                                 rAt45TextBox = {Text = config.RAt45}
                             };
            return dialog.ShowDialog();
        }

        private CalibrationConfig Config { get; set; }

        /// <summary>
        /// In default mode the three strings are emptied, so a later write sends the key with no
        /// value.
        /// </summary>
        private void _okButton_Click(object sender, EventArgs e)
        {
            if (defaultRadioButton.Checked)
            {
                Config.UseDefaults = true;
                Config.RAt4 = "";
                Config.RAt25 = "";
                Config.RAt45 = "";
            }
            else
            {
                // All three values are verified before any config field changes, so an invalid
                // entry throws without leaving the config half updated.
                var r4Value = GetVerifiedValue(rAt4TextBox);
                var r25Value = GetVerifiedValue(rAt25TextBox);
                var r45Value = GetVerifiedValue(rAt45TextBox);
                Config.UseDefaults = false;
                Config.RAt4 = r4Value;
                Config.RAt25 = r25Value;
                Config.RAt45 = r45Value;
            }
            // Setting DialogResult closes the modal dialog and becomes the return value of
            // ShowDialog in DoModal.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Shared by all three text boxes; the sender picks the range, e.g. "3200" in the R@25° box
        /// gets "Must be a floating point value between 2872 and 3135".
        /// </summary>
        private void RTextBox_TextChanged(object sender, EventArgs e) {
            var textBox = (Control)sender;
            var resistance = GetResistance(textBox);
            var isValid = ResistanceValueValidator.ValidateInput(resistance, textBox.Text);
            _errorProvider.SetError(textBox, !isValid ? 
                string.Format("Must be a floating point value between {0} and {1}", 
                              ResistanceValueValidator.GetMin(resistance),
                              ResistanceValueValidator.GetMax(resistance)) : "");
            SetOkButtonState();
        }

        private void SetOkButtonState()
        {
            // Errors on the disabled custom fields are ignored while defaults are selected.
            if (defaultRadioButton.Checked)
            {
                _okButton.Enabled = true;
                return;
            }

            var anyErrors = _errorProvider.GetError(rAt4TextBox).Length > 0 ||
                            _errorProvider.GetError(rAt25TextBox).Length > 0 ||
                            _errorProvider.GetError(rAt45TextBox).Length > 0;
            _okButton.Enabled = !anyErrors;
        }

        /// <summary>
        /// Runs on both check and uncheck, because it never reads Checked; clearing the provider
        /// removes every text box error at once.
        /// </summary>
        private void defaultRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            customValuesPanel.Enabled = false;
            _errorProvider.Clear();
            SetOkButtonState();
        }

        /// <summary>
        /// Revalidates all three boxes, because their errors were cleared while the default option
        /// was active.
        /// </summary>
        private void customRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            customValuesPanel.Enabled = true;
            RTextBox_TextChanged(rAt4TextBox, EventArgs.Empty);
            RTextBox_TextChanged(rAt25TextBox, EventArgs.Empty);
            RTextBox_TextChanged(rAt45TextBox, EventArgs.Empty);
            SetOkButtonState();
        }

        /// <summary>
        /// Throws ArgumentOutOfRangeException for invalid text; the OK button is disabled while any
        /// error is shown, so clicking OK normally never reaches this throw.
        /// </summary>
        private string GetVerifiedValue(Control textBox)
        {
            var resistance = GetResistance(textBox);
            var isValid = ResistanceValueValidator.ValidateInput(resistance, textBox.Text);
            if (!isValid)
                throw new ArgumentOutOfRangeException("textBox");
            return textBox.Text;
        }

        /// <summary>
        /// Maps a text box to its resistance by reference; any other control throws.
        /// </summary>
        private Resistance GetResistance(Control textBox)
        {
            if (textBox == rAt4TextBox)
                return Resistance.R4;
            if (textBox == rAt25TextBox)
                return Resistance.R25;
            if (textBox == rAt45TextBox)
                return Resistance.R45;
            throw new ArgumentOutOfRangeException("textBox");
        }

        private void RTextBox_KeyPressed(object sender, KeyPressEventArgs e)
        {
            // Enter moves focus to the next tab stop, wrapping around, and marking the key handled
            // stops further processing of it.
            if (e.KeyChar == '\r')
            {
                SelectNextControl((Control) sender, true, true, true, true);
                e.Handled = true;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new Container();
            defaultRadioButton = new RadioButton();
            customRadioButton = new RadioButton();
            customValuesPanel = new Panel();
            label6 = new Label();
            label5 = new Label();
            label2 = new Label();
            _rAt45Label = new Label();
            rAt45TextBox = new TextBox();
            _rAt4Label = new Label();
            _rAt25Label = new Label();
            rAt4TextBox = new TextBox();
            rAt25TextBox = new TextBox();
            _okButton = new Button();
            _cancelButton = new Button();
            _errorProvider = new ErrorProvider(components);
            label1 = new Label();
            customValuesPanel.SuspendLayout();
            ((ISupportInitialize)_errorProvider).BeginInit();
            SuspendLayout();
            // 
            // defaultRadioButton
            // 
            defaultRadioButton.AutoSize = true;
            defaultRadioButton.Location = new Point(12, 12);
            defaultRadioButton.Name = "defaultRadioButton";
            defaultRadioButton.Size = new Size(216, 21);
            defaultRadioButton.TabIndex = 0;
            defaultRadioButton.TabStop = true;
            defaultRadioButton.Text = "Use instrument default values";
            defaultRadioButton.UseVisualStyleBackColor = true;
            defaultRadioButton.CheckedChanged += defaultRadioButton_CheckedChanged;
            // 
            // customRadioButton
            // 
            customRadioButton.AutoSize = true;
            customRadioButton.Location = new Point(12, 39);
            customRadioButton.Name = "customRadioButton";
            customRadioButton.Size = new Size(152, 21);
            customRadioButton.TabIndex = 1;
            customRadioButton.TabStop = true;
            customRadioButton.Text = "Use custom values:";
            customRadioButton.UseVisualStyleBackColor = true;
            customRadioButton.CheckedChanged += customRadioButton_CheckedChanged;
            // 
            // customValuesPanel
            // 
            customValuesPanel.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            customValuesPanel.Controls.Add(label6);
            customValuesPanel.Controls.Add(label5);
            customValuesPanel.Controls.Add(label2);
            customValuesPanel.Controls.Add(_rAt45Label);
            customValuesPanel.Controls.Add(rAt45TextBox);
            customValuesPanel.Controls.Add(_rAt4Label);
            customValuesPanel.Controls.Add(_rAt25Label);
            customValuesPanel.Controls.Add(rAt4TextBox);
            customValuesPanel.Controls.Add(rAt25TextBox);
            customValuesPanel.Location = new Point(27, 66);
            customValuesPanel.Name = "customValuesPanel";
            customValuesPanel.Size = new Size(373, 92);
            customValuesPanel.TabIndex = 14;
            // 
            // label6
            // 
            label6.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            label6.AutoSize = true;
            label6.Location = new Point(335, 62);
            label6.Name = "label6";
            label6.Size = new Size(35, 17);
            label6.TabIndex = 14;
            label6.Text = "ohm";
            // 
            // label5
            // 
            label5.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            label5.AutoSize = true;
            label5.Location = new Point(335, 34);
            label5.Name = "label5";
            label5.Size = new Size(35, 17);
            label5.TabIndex = 13;
            label5.Text = "ohm";
            // 
            // label2
            // 
            label2.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            label2.AutoSize = true;
            label2.Location = new Point(335, 6);
            label2.Name = "label2";
            label2.Size = new Size(35, 17);
            label2.TabIndex = 12;
            label2.Text = "ohm";
            // 
            // _rAt45Label
            // 
            _rAt45Label.AutoSize = true;
            _rAt45Label.Location = new Point(5, 62);
            _rAt45Label.Name = "_rAt45Label";
            _rAt45Label.Size = new Size(54, 17);
            _rAt45Label.TabIndex = 11;
            _rAt45Label.Text = "R@45°";
            // 
            // rAt45TextBox
            // 
            rAt45TextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            rAt45TextBox.Location = new Point(142, 59);
            rAt45TextBox.Name = "rAt45TextBox";
            rAt45TextBox.Size = new Size(172, 22);
            rAt45TextBox.TabIndex = 10;
            rAt45TextBox.TextAlign = HorizontalAlignment.Right;
            rAt45TextBox.TextChanged += RTextBox_TextChanged;
            rAt45TextBox.KeyPress += RTextBox_KeyPressed;
            // 
            // _rAt4Label
            // 
            _rAt4Label.AutoSize = true;
            _rAt4Label.Location = new Point(5, 6);
            _rAt4Label.Name = "_rAt4Label";
            _rAt4Label.Size = new Size(46, 17);
            _rAt4Label.TabIndex = 8;
            _rAt4Label.Text = "R@4°";
            // 
            // _rAt25Label
            // 
            _rAt25Label.AutoSize = true;
            _rAt25Label.Location = new Point(5, 34);
            _rAt25Label.Name = "_rAt25Label";
            _rAt25Label.Size = new Size(54, 17);
            _rAt25Label.TabIndex = 7;
            _rAt25Label.Text = "R@25°";
            // 
            // rAt4TextBox
            // 
            rAt4TextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            rAt4TextBox.Location = new Point(142, 3);
            rAt4TextBox.Name = "rAt4TextBox";
            rAt4TextBox.Size = new Size(172, 22);
            rAt4TextBox.TabIndex = 4;
            rAt4TextBox.TextAlign = HorizontalAlignment.Right;
            rAt4TextBox.TextChanged += RTextBox_TextChanged;
            rAt4TextBox.KeyPress += RTextBox_KeyPressed;
            // 
            // rAt25TextBox
            // 
            rAt25TextBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            rAt25TextBox.Location = new Point(142, 31);
            rAt25TextBox.Name = "rAt25TextBox";
            rAt25TextBox.Size = new Size(172, 22);
            rAt25TextBox.TabIndex = 6;
            rAt25TextBox.TextAlign = HorizontalAlignment.Right;
            rAt25TextBox.TextChanged += RTextBox_TextChanged;
            rAt25TextBox.KeyPress += RTextBox_KeyPressed;
            // 
            // _okButton
            // 
            _okButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            _okButton.Location = new Point(175, 219);
            _okButton.Name = "_okButton";
            _okButton.Size = new Size(134, 27);
            _okButton.TabIndex = 15;
            _okButton.Text = "Set and Restart";
            _okButton.UseVisualStyleBackColor = true;
            _okButton.Click += _okButton_Click;
            // 
            // _cancelButton
            // 
            _cancelButton.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            _cancelButton.DialogResult = DialogResult.Cancel;
            _cancelButton.Location = new Point(315, 219);
            _cancelButton.Name = "_cancelButton";
            _cancelButton.Size = new Size(85, 27);
            _cancelButton.TabIndex = 16;
            _cancelButton.Text = "Cancel";
            _cancelButton.UseVisualStyleBackColor = true;
            // 
            // _errorProvider
            // 
            _errorProvider.BlinkStyle = ErrorBlinkStyle.NeverBlink;
            _errorProvider.ContainerControl = this;
            // 
            // label1
            // 
            label1.AutoSize = true;
            label1.ForeColor = Color.Red;
            label1.Location = new Point(9, 185);
            label1.Name = "label1";
            label1.Size = new Size(387, 17);
            label1.TabIndex = 17;
            label1.Text = "Save a copy of the original CAL-file before \"Set and Restart\"";
            // 
            // EditDialog
            // 
            AutoScaleDimensions = new SizeF(8F, 16F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(412, 251);
            Controls.Add(label1);
            Controls.Add(_cancelButton);
            Controls.Add(_okButton);
            Controls.Add(customValuesPanel);
            Controls.Add(customRadioButton);
            Controls.Add(defaultRadioButton);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "EditDialog";
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterParent;
            Text = "Set air sensor calibration values";
            customValuesPanel.ResumeLayout(false);
            customValuesPanel.PerformLayout();
            ((ISupportInitialize)_errorProvider).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
