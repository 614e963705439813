/*
 * Edits a workspace's settings in a modal dialog. SettingsForm_Load copies each workspace value
 * into a control, and OkButton_Click writes the controls back, so the workspace changes only when
 * OK is taken. Memory maps are edited on a cloned collection held in memoryMaps. The list-box,
 * checkbox and text-box handlers change that copy, and OK assigns a clone of it back, so Cancel
 * drops every map edit. A one-shot timer started in the constructor blocks the Enter and Escape
 * shortcuts for a short interval after opening, and the shortcuts are also skipped while the
 * memory tab is selected.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;
using M48Lib.Communication.Workers;
using CommonLib.Memory;
using static CAN_LIB.CAN_HW;

namespace M48Lib.Forms
{
    public class SettingsForm : System.Windows.Forms.Form
    {
        #region Fields

        private const string MemoryTabKey = "MEMORY";

        /// <summary>
        /// Position of memoryTabPage in tabControl. It is the fifth page added in
        /// InitializeComponent, hence index 4. Load uses it to title the tab and
        /// TabControl_SelectedIndexChanged uses it to detect the tab, so reordering the pages means
        /// changing this value.
        /// </summary>
        private const int MemoryTabIndex = 4;

        /// <summary>
        /// Settings object that Load reads from and OkButton_Click writes to; no other handler
        /// touches it.
        /// </summary>
        private MyApp.Workspace workspace;

        /// <summary>
        /// True while the memory tab is showing. SettingsForm_KeyUp then ignores Enter and Escape,
        /// so those keys in the map and range editors don't close the dialog.
        /// </summary>
        private bool memoryTabSelected;
        /// <summary>
        /// Starts true in the constructor and is cleared by the first keyTimer tick, so shortcut
        /// keys have no effect until then.
        /// </summary>
        private bool ignoreKeys;

        /// <summary>
        /// Working copy of the workspace maps. Index i here always matches item i of
        /// memoryMapsListBox, so every add, remove or rename must change both at the same index.
        /// </summary>
        private CommonLib.Memory.MapCollection memoryMaps;

        private System.Windows.Forms.Timer keyTimer;

        private System.ComponentModel.IContainer components;

        #endregion

        #region Constructor

        /// <summary>
        /// The timer is created before InitializeComponent and started at the end, so the key block
        /// runs from construction. DisplayMember and ValueMember name properties of the worker
        /// items. Load matches the ValueMember property against workspace.WorkerType.
        /// </summary>
        public SettingsForm(MyApp.Workspace w, WorkerItemCollection workers)
        {
            ignoreKeys = true;
            keyTimer = new System.Windows.Forms.Timer();

            InitializeComponent();

            workspace = w;
            // Binding needs the combo box that InitializeComponent creates, so this must come
            // after that call.
            workerComboBox.DataSource = workers;
            workerComboBox.DisplayMember = StringLookup.bxn(31316);
            workerComboBox.ValueMember = StringLookup.bxn(17654);
            keyTimer.Tick += new EventHandler(KeyTimer_Tick);
            keyTimer.Interval = NumberLookup.bxr(63);
            keyTimer.Start();
        }

        /// <summary>
        /// Stops the timer on its first tick, so it fires only once per dialog, and then enables
        /// the Enter and Escape shortcuts.
        /// </summary>
        private void KeyTimer_Tick(object sender, EventArgs e)
        {
            keyTimer.Stop();
            ignoreKeys = false;
        }

        #endregion

        #region Functions

        #region Form Functions

        /// <summary>
        /// Fills every control from the workspace when the form loads. The order matters where a
        /// control must be set up before its value is assigned.
        /// </summary>
        private void SettingsForm_Load(object sender, EventArgs e)
        {
            //CCP Baudrate

            CanBaudRateCollection ccpBaudRates = new CanBaudRateCollection();
            // Fills the CAN rate list. This must stay ahead of the SelectedIndex assignment
            // further down, which needs the entries to exist.
            ccpBaudRates.FillComboBox(ccpBaudRateComboBox);

            tabControl.TabPages[MemoryTabIndex].Text = StringLookup.bxn(31233);

            mainModuleTextBox.Text = workspace.MainModuleName;
            leastSignificantByteFirstCheckBox.Checked = workspace.LeastSignificantByteFirst;
            fourByteAddressCheckBox.Checked = workspace.FourByteAddressFlag;
            idMessageTextBox.Text = workspace.IdMessageHexValues;
            defaultBaudRateComboBox.Text = workspace.DefaultBaudRate.ToString();
            // The stored rate is shown divided by a fixed factor, and OK and the result label
            // multiply it back. With int division, a stored rate r and factor f come back as (r /
            // f) * f, so a rate that isn't a multiple of f is saved rounded down. The value must
            // also fit the control's range, or the NumericUpDown setter throws.
            maxBaudRateNumericUpDown.Value = workspace.MaxBaudRate / NumberLookup.bxr(106);
            changeBaudRateCheckBox.Checked = workspace.ChangeBaudRateFlag;

            // Minimum and Maximum are set before Value because the designer leaves Maximum at 0,
            // and NumericUpDown throws if Value falls outside its range.
            writeBufferNumericUpDown.Minimum = NumberLookup.bxr(9);
            writeBufferNumericUpDown.Maximum = NumberLookup.bxr(26);
            writeBufferNumericUpDown.Value = workspace.WriteBufferMaxLength;

            readMultiBufferNumericUpDown.Minimum = NumberLookup.bxr(9);
            readMultiBufferNumericUpDown.Maximum = NumberLookup.bxr(26);
            readMultiBufferNumericUpDown.Value = workspace.ReadMultiBufferMaxLength;

            readBufferNumericUpDown.Minimum = NumberLookup.bxr(9);
            // The read buffer has its own upper bound, separate from the write and multi-read
            // buffers.
            readBufferNumericUpDown.Maximum = NumberLookup.bxr(31);
            readBufferNumericUpDown.Value = workspace.ReadBufferMaxLength;

            // The CCP IDs are shown as a prefix plus formatted digits. ParseUInt16 recognises the
            // same prefix when OK reads them back.
            croTextBox.Text = StringLookup.bxn(28298) + workspace.CCP_CRO.ToString(StringLookup.bxn(31238));
            dtoTextBox.Text = StringLookup.bxn(28298) + workspace.CCP_DTO.ToString(StringLookup.bxn(31238));
            stationIdTextBox.Text = StringLookup.bxn(28298) + workspace.CCP_StationId.ToString(StringLookup.bxn(31238));
            stationIdBootTextBox.Text = StringLookup.bxn(28298) + workspace.CCP_StationIdBoot.ToString(StringLookup.bxn(31238));

            unlockStringTextBox.Text = workspace.UnlockString;
            pgmUnlockStringTextBox.Text = workspace.PGM_UnlockString;
            unlockStringIsHexCheckBox.Checked = workspace.UnlockStringIsHexValues;

            expectedFirmwareVersionTextBox.Text = workspace.ExpectedFirmwareVersion;

            firmwareVersionLengthNumericUpDown.Value = workspace.FirmwareVersionMaxLength;
            revisionNumericUpDown.Value = workspace.Revision;

            // Selects the worker whose ValueMember property equals the stored type. OK writes
            // WorkerType back only when SelectedValue is non-null.
            workerComboBox.SelectedValue = workspace.WorkerType;

            // Any checksum type other than RevMoto shows as CCITT, so pressing OK saves such a
            // value as CCITT.
            if (workspace.ChecksumType == max_Comm.EVSABEX_ChecksumType.RevMoto)
            {
                revMotoRadioButton.Checked = true;
            }
            else
            {
                ccittRadioButton.Checked = true;
            }

            maxSerialReadErrorsNumericUpDown.Value = workspace.MaxSerialReadErrors;

            // Cloned so that the map handlers below never modify the workspace collection before
            // OK.
            memoryMaps = (CommonLib.Memory.MapCollection)workspace.MemoryMaps.Clone();

            // Names are added in collection order, keeping list index and map index aligned.
            foreach (CommonLib.Memory.Map m in memoryMaps)
            {
                memoryMapsListBox.Items.Add(m.Name);
            }

            // A stored index outside the list's range makes the SelectedIndex setter throw. The
            // handler then falls back to the third entry, index 2.
            try
            {
                ccpBaudRateComboBox.SelectedIndex = workspace.CCP_Baudrate_ComboBoxIndex;
            }
            catch (Exception)
            {
                ccpBaudRateComboBox.SelectedIndex = 2;
            }

            resetInterfaceCheckBox.Checked = workspace.CCP_ResetInterfaceOnConnect;
        }

        /// <summary>
        /// Returns the text as a 16-bit value. Text that starts with the prefix has its first two
        /// characters removed and the rest parsed as base 16. Anything else is parsed as decimal.
        /// For example, "300" gives 300 and the prefix followed by "1F" gives 31. Empty,
        /// non-numeric or negative text, a value above 65535, or null text all end in the catch and
        /// give 0.
        /// </summary>
        private ushort ParseUInt16(string text)
        {
            ushort value = 0;

            try
            {
                if (text.StartsWith(StringLookup.bxn(28298)) == true)
                {
                    text = text.Remove(0, 2);
                    value = Convert.ToUInt16(text, 16);
                }
                else
                {
                    value = Convert.ToUInt16(text);
                }
            }
            catch (Exception)
            {
                return 0;
            }

            return value;
        }

        /// <summary>
        /// Writes every control back into the workspace and closes the dialog with OK. Also reached
        /// from the Enter key through SettingsForm_KeyUp.
        /// </summary>
        private void OkButton_Click(object sender, EventArgs e)
        {
            workspace.MainModuleName = mainModuleTextBox.Text;
            workspace.LeastSignificantByteFirst = leastSignificantByteFirstCheckBox.Checked;
            workspace.FourByteAddressFlag = fourByteAddressCheckBox.Checked;
            workspace.IdMessageHexValues = idMessageTextBox.Text;
            workspace.DefaultBaudRate = System.Convert.ToInt32(defaultBaudRateComboBox.Text);
            // Reverses the division done in Load. A control value v saves as v times the same
            // factor.
            workspace.MaxBaudRate = (int)(maxBaudRateNumericUpDown.Value * NumberLookup.bxr(106));
            workspace.ChangeBaudRateFlag = changeBaudRateCheckBox.Checked;
            workspace.WriteBufferMaxLength = (int)writeBufferNumericUpDown.Value;

            // Text that can't be parsed is saved as 0, not rejected.
            workspace.CCP_CRO = ParseUInt16(croTextBox.Text);
            workspace.CCP_DTO = ParseUInt16(dtoTextBox.Text);
            workspace.CCP_StationId = ParseUInt16(stationIdTextBox.Text);
            workspace.CCP_StationIdBoot = ParseUInt16(stationIdBootTextBox.Text);

            workspace.UnlockString = unlockStringTextBox.Text;
            workspace.PGM_UnlockString = pgmUnlockStringTextBox.Text;
            workspace.UnlockStringIsHexValues = unlockStringIsHexCheckBox.Checked;

            // Surrounding spaces are trimmed from the firmware version before it is stored.
            workspace.ExpectedFirmwareVersion = expectedFirmwareVersionTextBox.Text.Trim();
            workspace.FirmwareVersionMaxLength = (ushort)firmwareVersionLengthNumericUpDown.Value;

            workspace.Revision = (ushort)revisionNumericUpDown.Value;
            // SelectedValue is null when no worker is selected. The previous WorkerType is then
            // kept.
            if (workerComboBox.SelectedValue != null)
            {
                workspace.WorkerType = workerComboBox.SelectedValue.ToString();
            }

            // Load always checks one radio button. If neither is checked, the stored type is left
            // as it was.
            if (ccittRadioButton.Checked == true)
            {
                workspace.ChecksumType = max_Comm.EVSABEX_ChecksumType.CCITT;
            }
            else if (revMotoRadioButton.Checked == true)
            {
                workspace.ChecksumType = max_Comm.EVSABEX_ChecksumType.RevMoto;
            }

            workspace.MaxSerialReadErrors = (int)maxSerialReadErrorsNumericUpDown.Value;

            workspace.ReadMultiBufferMaxLength = (int)readMultiBufferNumericUpDown.Value;
            workspace.ReadBufferMaxLength = (int)readBufferNumericUpDown.Value;

            // Stores a clone, so later use of the form's working copy can't replace the collection
            // object the workspace holds.
            workspace.MemoryMaps = (CommonLib.Memory.MapCollection)memoryMaps.Clone();
            workspace.CCP_Baudrate_ComboBoxIndex = ccpBaudRateComboBox.SelectedIndex;
            workspace.CCP_ResetInterfaceOnConnect = resetInterfaceCheckBox.Checked;

            // Setting DialogResult before Close makes ShowDialog return OK to the caller.
            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        /// <summary>
        /// Leaves the workspace untouched. Also reached from the Escape key. The designer sets
        /// cancelButton.DialogResult to Cancel as well.
        /// </summary>
        private void CancelButton_Click(object sender, EventArgs e)
        {
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
            Close();
        }

        private void TabControl_SelectedIndexChanged(object sender, EventArgs e)
        {
            memoryTabSelected = (tabControl.SelectedIndex == MemoryTabIndex);
        }

        /// <summary>
        /// KeyPreview is set in InitializeComponent, so the form gets key releases from any focused
        /// control. Enter accepts and Escape cancels, except during the start-up block or while the
        /// memory tab is active.
        /// </summary>
        private void SettingsForm_KeyUp(object sender, KeyEventArgs e)
        {
            if (memoryTabSelected == true) return;
            if (ignoreKeys == true) return;

            switch (e.KeyCode)
            {
                case Keys.Enter:
                    // Passing null is harmless because neither button handler reads sender or e.
                    OkButton_Click(null, null);
                    break;

                case Keys.Escape:
                    CancelButton_Click(null, null);
                    break;
            }
        }

        /// <summary>
        /// Shows the effective maximum rate, which is the control value times the Load factor. If
        /// the computation throws, a fallback text is shown instead.
        /// </summary>
        private void MaxBaudRateNumericUpDown_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                maxBaudRateResultLabel.Text = StringLookup.bxn(31259) + (maxBaudRateNumericUpDown.Value * NumberLookup.bxr(106)).ToString();
            }
            catch (Exception)
            {
                maxBaudRateResultLabel.Text = StringLookup.bxn(31260);
            }
        }

        /// <summary>
        /// Repeats the label update on key presses. KeyPress is raised before the typed character
        /// reaches the text, so Value may not yet include it.
        /// </summary>
        private void MaxBaudRateNumericUpDown_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                maxBaudRateResultLabel.Text = StringLookup.bxn(31259) + (maxBaudRateNumericUpDown.Value * NumberLookup.bxr(106)).ToString();
            }
            catch (Exception)
            {
                maxBaudRateResultLabel.Text = StringLookup.bxn(31260);
            }
        }

        /// <summary>
        /// Shows the selected map's ranges and options. With no selection (index -1) it disables
        /// the group and clears the options. Those resets raise the CheckedChanged and TextChanged
        /// handlers, which return early on -1, so no map is written.
        /// </summary>
        private void MemoryMapsListBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            rangesListBox.Items.Clear();

            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                memoryMapGroupBox.Enabled = false;
                nonVolatileMemoryCheckBox.Checked = false;
                skipEmptyBlocksCheckBox.Checked = false;
                skipByteCheckBox.Checked = false;
                byteToSkipTextBox.Text = "";
                return;
            }

            memoryMapGroupBox.Enabled = true;
            // memoryMaps and the list box share indices, so the list index selects the map
            // directly.
            CommonLib.Memory.Map map = memoryMaps[mapIndex];

            foreach (CommonLib.Memory.Range range in map.Ranges)
            {
                rangesListBox.Items.Add(range.ToString());
            }

            nonVolatileMemoryCheckBox.Checked = map.NonVolatileMemory;
            skipEmptyBlocksCheckBox.Checked = map.SkipEmptyBlocks;
            skipByteCheckBox.Checked = map.SkipByte;
            // Setting this text raises ByteToSkipTextBox_TextChanged, which parses it and writes
            // the same byte back to the map.
            byteToSkipTextBox.Text = StringLookup.bxn(28298) + map.ByteToSkip.ToString(StringLookup.bxn(18029));

            // The byte field is editable only when skipping is on. SkipByteCheckBox_CheckedChanged
            // keeps the same rule.
            byteToSkipTextBox.Enabled = skipByteCheckBox.Checked;
        }

        /// <summary>
        /// Asks for a name, appends a new map to both the collection and the list, then selects it.
        /// A blank name or Cancel adds nothing. A name already in the list is accepted.
        /// </summary>
        private void AddMemoryMapButton_Click(object sender, EventArgs e)
        {
            MyApp.Forms.InputForm inputForm = new MyApp.Forms.InputForm(StringLookup.bxn(31248), StringLookup.bxn(31272), "");

            if (inputForm.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
            {
                return;
            }

            string mapName = inputForm.NewValue.Trim();

            if (mapName == "")
            {
                return;
            }

            memoryMaps.Add(new CommonLib.Memory.Map(mapName));
            memoryMapsListBox.Items.Add(mapName);

            // Selecting the new last item raises SelectedIndexChanged, which enables the option
            // group for the empty map.
            memoryMapsListBox.SelectedIndex = memoryMapsListBox.Items.Count - 1;
        }

        /// <summary>
        /// Opens RangeForm on a range built from a fixed template string and appends the edited
        /// range to the selected map. Start must not exceed stop: 256 to 255 is rejected with an
        /// error, while 256 to 256 is accepted as a one-address range.
        /// </summary>
        private void AddRangeButton_Click(object sender, EventArgs e)
        {
            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                return;
            }

            CommonLib.Memory.Range range = CommonLib.Memory.Range.StringToRange(StringLookup.bxn(31278));

            RangeForm rangeForm = new RangeForm(range);
            if (rangeForm.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
            {
                return;
            }

            range.StartAddress = (uint)rangeForm.StartAddress;
            range.StopAddress = (uint)rangeForm.StopAddress;

            if (range.StartAddress > range.StopAddress)
            {
                AppContext.ShowError(StringLookup.bxn(31286));
                return;
            }

            memoryMaps[mapIndex].Ranges.Add(range);
            rangesListBox.Items.Add(range.ToString());
        }

        /// <summary>
        /// Removes the selected map after confirmation, at the same index in the collection and the
        /// list. Any exception is caught and ignored, leaving the dialog open.
        /// </summary>
        private void RemoveMemoryMapButton_Click(object sender, EventArgs e)
        {
            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                return;
            }

            if (AppContext.ConfirmAction(StringLookup.bxn(17196)) == false)
            {
                return;
            }

            try
            {
                memoryMaps.RemoveAt(mapIndex);
                memoryMapsListBox.Items.RemoveAt(mapIndex);
                rangesListBox.Items.Clear();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Needs both a map and a range selected. Removes the range at the same index from the map
        /// and from the list after confirmation.
        /// </summary>
        private void RemoveRangeButton_Click(object sender, EventArgs e)
        {
            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                return;
            }

            int rangeIndex = rangesListBox.SelectedIndex;

            if (rangeIndex == -1)
            {
                return;
            }

            if (AppContext.ConfirmAction(StringLookup.bxn(17196)) == false)
            {
                return;
            }

            try
            {
                memoryMaps[mapIndex].Ranges.RemoveAt(rangeIndex);
                rangesListBox.Items.RemoveAt(rangeIndex);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Renames the selected map through an input dialog prefilled with its current name. Unlike
        /// adding a map, a blank trimmed name is stored here.
        /// </summary>
        private void MemoryMapsListBox_DoubleClick(object sender, EventArgs e)
        {
            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                return;
            }

            MyApp.Forms.InputForm inputForm = new MyApp.Forms.InputForm(StringLookup.bxn(1503), StringLookup.bxn(31272), memoryMapsListBox.Items[mapIndex].ToString());
            if (inputForm.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
            {
                return;
            }

            string mapName = inputForm.NewValue.Trim();
            memoryMaps[mapIndex].Name = mapName;
            memoryMapsListBox.Items[mapIndex] = mapName;
        }

        /// <summary>
        /// Edits a range by parsing its list text back through StringToRange, so this relies on
        /// Range.ToString and StringToRange round-tripping. The edited range replaces the entry at
        /// the same index in the map and the list, subject to the same start-before-stop check as
        /// adding.
        /// </summary>
        private void RangesListBox_DoubleClick(object sender, EventArgs e)
        {
            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                return;
            }

            int rangeIndex = rangesListBox.SelectedIndex;

            if (rangeIndex == -1)
            {
                return;
            }

            CommonLib.Memory.Range range = CommonLib.Memory.Range.StringToRange(rangesListBox.Items[rangeIndex].ToString());

            RangeForm rangeForm = new RangeForm(range);
            if (rangeForm.ShowDialog() == System.Windows.Forms.DialogResult.Cancel)
            {
                return;
            }

            range.StartAddress = (uint)rangeForm.StartAddress;
            range.StopAddress = (uint)rangeForm.StopAddress;

            if (range.StartAddress > range.StopAddress)
            {
                AppContext.ShowError(StringLookup.bxn(31286));
                return;
            }

            memoryMaps[mapIndex].Ranges[rangeIndex] = range;
            rangesListBox.Items[rangeIndex] = range.ToString();
        }

        /// <summary>
        /// Writes the checkbox to the selected map. The -1 guard stops the resets in
        /// MemoryMapsListBox_SelectedIndexChanged from reaching any map.
        /// </summary>
        private void NonVolatileMemoryCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                return;
            }

            memoryMaps[mapIndex].NonVolatileMemory = nonVolatileMemoryCheckBox.Checked;
        }

        private void SkipEmptyBlocksCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                return;
            }

            memoryMaps[mapIndex].SkipEmptyBlocks = skipEmptyBlocksCheckBox.Checked;
        }

        /// <summary>
        /// Updates the map's flag and the byte field's enabled state together, so the field is
        /// editable only while skipping is on.
        /// </summary>
        private void SkipByteCheckBox_CheckedChanged(object sender, EventArgs e)
        {
            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                return;
            }

            memoryMaps[mapIndex].SkipByte = skipByteCheckBox.Checked;

            byteToSkipTextBox.Enabled = skipByteCheckBox.Checked;
        }

        /// <summary>
        /// Stores the parsed text as the skip byte. In C#'s default unchecked context the cast
        /// keeps the low 8 bits, so "300" stores 44 and unparsable text stores 0.
        /// </summary>
        private void ByteToSkipTextBox_TextChanged(object sender, EventArgs e)
        {
            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                return;
            }

            memoryMaps[mapIndex].ByteToSkip = (byte)ParseUInt16(byteToSkipTextBox.Text);
        }

        /// <summary>
        /// Performs the same parse-and-store as the TextChanged handler on every key release in the
        /// field.
        /// </summary>
        private void ByteToSkipTextBox_KeyUp(object sender, KeyEventArgs e)
        {
            int mapIndex = memoryMapsListBox.SelectedIndex;

            if (mapIndex == -1)
            {
                return;
            }

            memoryMaps[mapIndex].ByteToSkip = (byte)ParseUInt16(byteToSkipTextBox.Text);
        }

        #endregion

        #region Dispose Function

        /// <summary>
        /// Disposes the designer container, if one exists, before the base form releases its
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Windows Form Designer generated code

        #region Declarations - Windows Form Designer generated code

        private System.Windows.Forms.ComboBox defaultBaudRateComboBox;
        private System.Windows.Forms.Label mainModuleLabel;
        private System.Windows.Forms.NumericUpDown maxBaudRateNumericUpDown;
        private System.Windows.Forms.TextBox mainModuleTextBox;
        private System.Windows.Forms.Label baudRateHeaderLabel;
        private System.Windows.Forms.Label defaultBaudRateLabel;
        private System.Windows.Forms.Label maxBaudRateLabel;
        private System.Windows.Forms.CheckBox changeBaudRateCheckBox;
        private System.Windows.Forms.CheckBox fourByteAddressCheckBox;
        private System.Windows.Forms.Label optionsLabel;
        private System.Windows.Forms.Label adapterHintLabel;
        private System.Windows.Forms.CheckBox leastSignificantByteFirstCheckBox;
        private System.Windows.Forms.TableLayoutPanel buttonTableLayoutPanel;
        internal System.Windows.Forms.Button cancelButton;
        internal System.Windows.Forms.Button okButton;
        private System.Windows.Forms.Label maxBaudRateUnitLabel;
        private System.Windows.Forms.Label maxBaudRateResultLabel;
        private System.Windows.Forms.Label mainModuleHintLabel;
        private System.Windows.Forms.Label writeBufferLabel;
        private System.Windows.Forms.NumericUpDown writeBufferNumericUpDown;
        private System.Windows.Forms.Label writeBufferUnitLabel;
        private System.Windows.Forms.TextBox croTextBox;
        private System.Windows.Forms.Label croLabel;
        private System.Windows.Forms.TabControl tabControl;
        private System.Windows.Forms.TabPage generalTabPage;
        private System.Windows.Forms.TabPage mainModuleTabPage;
        private System.Windows.Forms.TabPage ccpTabPage;
        private System.Windows.Forms.TabPage communicationTabPage;
        private System.Windows.Forms.TextBox dtoTextBox;
        private System.Windows.Forms.Label stationIdLabel;
        private System.Windows.Forms.TextBox stationIdTextBox;
        private System.Windows.Forms.Label stationIdBootLabel;
        private System.Windows.Forms.NumericUpDown maxSerialReadErrorsNumericUpDown;
        private System.Windows.Forms.Label maxSerialReadErrorsLabel;
        private System.Windows.Forms.Label readMultiBufferUnitLabel;
        private System.Windows.Forms.NumericUpDown readMultiBufferNumericUpDown;
        private System.Windows.Forms.Label readMultiBufferLabel;
        private System.Windows.Forms.GroupBox workerGroupBox;
        private System.Windows.Forms.GroupBox checksumGroupBox;
        private System.Windows.Forms.RadioButton revMotoRadioButton;
        private System.Windows.Forms.RadioButton ccittRadioButton;
        private System.Windows.Forms.TextBox stationIdBootTextBox;
        private System.Windows.Forms.Label dtoLabel;
        private System.Windows.Forms.GroupBox ccpGroupBox;
        private System.Windows.Forms.TabPage memoryTabPage;
        private System.Windows.Forms.ListBox rangesListBox;
        private System.Windows.Forms.Button addMemoryMapButton;
        private System.Windows.Forms.ListBox memoryMapsListBox;
        private System.Windows.Forms.Label rangesLabel;
        private System.Windows.Forms.Label memoryMapsLabel;
        private System.Windows.Forms.Button addRangeButton;
        private System.Windows.Forms.Button removeMemoryMapButton;
        private System.Windows.Forms.Button removeRangeButton;
        private System.Windows.Forms.Label unlockStringLabel;
        private System.Windows.Forms.TextBox unlockStringTextBox;
        private System.Windows.Forms.GroupBox memoryMapGroupBox;
        private System.Windows.Forms.CheckBox nonVolatileMemoryCheckBox;
        private System.Windows.Forms.TextBox byteToSkipTextBox;
        private System.Windows.Forms.CheckBox skipByteCheckBox;
        private System.Windows.Forms.Label ccpBaudRateLabel;
        private System.Windows.Forms.ComboBox ccpBaudRateComboBox;
        private System.Windows.Forms.TextBox expectedFirmwareVersionTextBox;
        private System.Windows.Forms.Label expectedFirmwareVersionLabel;
        private System.Windows.Forms.CheckBox skipEmptyBlocksCheckBox;
        private System.Windows.Forms.CheckBox unlockStringIsHexCheckBox;
        private System.Windows.Forms.Label idMessageHintLabel;
        private System.Windows.Forms.Label idMessageLabel;
        private System.Windows.Forms.TextBox idMessageTextBox;
        private System.Windows.Forms.Label firmwareVersionLengthUnitLabel;
        private System.Windows.Forms.NumericUpDown firmwareVersionLengthNumericUpDown;
        private System.Windows.Forms.Label firmwareVersionLengthLabel;
        private System.Windows.Forms.NumericUpDown revisionNumericUpDown;
        private System.Windows.Forms.Label revisionLabel;
        private System.Windows.Forms.Label readBufferUnitLabel;
        private System.Windows.Forms.NumericUpDown readBufferNumericUpDown;
        private System.Windows.Forms.Label readBufferLabel;
        private System.Windows.Forms.Label resetInterfaceLabel;
        private System.Windows.Forms.CheckBox resetInterfaceCheckBox;
        private System.Windows.Forms.Label workerLabel;
        private System.Windows.Forms.ComboBox workerComboBox;
        private System.Windows.Forms.Label pgmUnlockStringLabel;
        private System.Windows.Forms.TextBox pgmUnlockStringTextBox;

        #endregion

        /// <summary>
        /// Creates and lays out all controls and wires the event handlers used above. memoryTabPage
        /// is added fifth, which is what MemoryTabIndex assumes. The buffer controls get a Maximum
        /// of 0 here, which Load replaces. memoryMapGroupBox starts disabled until a map is
        /// selected. KeyPreview is turned on so SettingsForm_KeyUp sees keys from child controls.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SettingsForm));
            this.defaultBaudRateComboBox = new System.Windows.Forms.ComboBox();
            this.mainModuleLabel = new System.Windows.Forms.Label();
            this.maxBaudRateNumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.mainModuleTextBox = new System.Windows.Forms.TextBox();
            this.baudRateHeaderLabel = new System.Windows.Forms.Label();
            this.defaultBaudRateLabel = new System.Windows.Forms.Label();
            this.maxBaudRateLabel = new System.Windows.Forms.Label();
            this.changeBaudRateCheckBox = new System.Windows.Forms.CheckBox();
            this.fourByteAddressCheckBox = new System.Windows.Forms.CheckBox();
            this.optionsLabel = new System.Windows.Forms.Label();
            this.adapterHintLabel = new System.Windows.Forms.Label();
            this.leastSignificantByteFirstCheckBox = new System.Windows.Forms.CheckBox();
            this.buttonTableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.okButton = new System.Windows.Forms.Button();
            this.cancelButton = new System.Windows.Forms.Button();
            this.maxBaudRateUnitLabel = new System.Windows.Forms.Label();
            this.maxBaudRateResultLabel = new System.Windows.Forms.Label();
            this.mainModuleHintLabel = new System.Windows.Forms.Label();
            this.writeBufferLabel = new System.Windows.Forms.Label();
            this.writeBufferNumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.writeBufferUnitLabel = new System.Windows.Forms.Label();
            this.croTextBox = new System.Windows.Forms.TextBox();
            this.croLabel = new System.Windows.Forms.Label();
            this.tabControl = new System.Windows.Forms.TabControl();
            this.generalTabPage = new System.Windows.Forms.TabPage();
            this.pgmUnlockStringLabel = new System.Windows.Forms.Label();
            this.pgmUnlockStringTextBox = new System.Windows.Forms.TextBox();
            this.revisionNumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.revisionLabel = new System.Windows.Forms.Label();
            this.unlockStringIsHexCheckBox = new System.Windows.Forms.CheckBox();
            this.expectedFirmwareVersionLabel = new System.Windows.Forms.Label();
            this.expectedFirmwareVersionTextBox = new System.Windows.Forms.TextBox();
            this.unlockStringLabel = new System.Windows.Forms.Label();
            this.unlockStringTextBox = new System.Windows.Forms.TextBox();
            this.workerGroupBox = new System.Windows.Forms.GroupBox();
            this.workerLabel = new System.Windows.Forms.Label();
            this.workerComboBox = new System.Windows.Forms.ComboBox();
            this.checksumGroupBox = new System.Windows.Forms.GroupBox();
            this.revMotoRadioButton = new System.Windows.Forms.RadioButton();
            this.ccittRadioButton = new System.Windows.Forms.RadioButton();
            this.mainModuleTabPage = new System.Windows.Forms.TabPage();
            this.communicationTabPage = new System.Windows.Forms.TabPage();
            this.readBufferUnitLabel = new System.Windows.Forms.Label();
            this.readBufferNumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.readBufferLabel = new System.Windows.Forms.Label();
            this.firmwareVersionLengthUnitLabel = new System.Windows.Forms.Label();
            this.firmwareVersionLengthNumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.firmwareVersionLengthLabel = new System.Windows.Forms.Label();
            this.idMessageHintLabel = new System.Windows.Forms.Label();
            this.idMessageLabel = new System.Windows.Forms.Label();
            this.idMessageTextBox = new System.Windows.Forms.TextBox();
            this.readMultiBufferUnitLabel = new System.Windows.Forms.Label();
            this.readMultiBufferNumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.readMultiBufferLabel = new System.Windows.Forms.Label();
            this.maxSerialReadErrorsNumericUpDown = new System.Windows.Forms.NumericUpDown();
            this.maxSerialReadErrorsLabel = new System.Windows.Forms.Label();
            this.ccpTabPage = new System.Windows.Forms.TabPage();
            this.resetInterfaceLabel = new System.Windows.Forms.Label();
            this.resetInterfaceCheckBox = new System.Windows.Forms.CheckBox();
            this.ccpBaudRateLabel = new System.Windows.Forms.Label();
            this.ccpBaudRateComboBox = new System.Windows.Forms.ComboBox();
            this.ccpGroupBox = new System.Windows.Forms.GroupBox();
            this.dtoTextBox = new System.Windows.Forms.TextBox();
            this.dtoLabel = new System.Windows.Forms.Label();
            this.stationIdBootTextBox = new System.Windows.Forms.TextBox();
            this.stationIdBootLabel = new System.Windows.Forms.Label();
            this.stationIdTextBox = new System.Windows.Forms.TextBox();
            this.stationIdLabel = new System.Windows.Forms.Label();
            this.memoryTabPage = new System.Windows.Forms.TabPage();
            this.memoryMapGroupBox = new System.Windows.Forms.GroupBox();
            this.skipEmptyBlocksCheckBox = new System.Windows.Forms.CheckBox();
            this.byteToSkipTextBox = new System.Windows.Forms.TextBox();
            this.skipByteCheckBox = new System.Windows.Forms.CheckBox();
            this.nonVolatileMemoryCheckBox = new System.Windows.Forms.CheckBox();
            this.removeMemoryMapButton = new System.Windows.Forms.Button();
            this.removeRangeButton = new System.Windows.Forms.Button();
            this.addRangeButton = new System.Windows.Forms.Button();
            this.rangesLabel = new System.Windows.Forms.Label();
            this.memoryMapsLabel = new System.Windows.Forms.Label();
            this.rangesListBox = new System.Windows.Forms.ListBox();
            this.addMemoryMapButton = new System.Windows.Forms.Button();
            this.memoryMapsListBox = new System.Windows.Forms.ListBox();
            ((System.ComponentModel.ISupportInitialize)(this.maxBaudRateNumericUpDown)).BeginInit();
            this.buttonTableLayoutPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.writeBufferNumericUpDown)).BeginInit();
            this.tabControl.SuspendLayout();
            this.generalTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.revisionNumericUpDown)).BeginInit();
            this.workerGroupBox.SuspendLayout();
            this.checksumGroupBox.SuspendLayout();
            this.mainModuleTabPage.SuspendLayout();
            this.communicationTabPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.readBufferNumericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.firmwareVersionLengthNumericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.readMultiBufferNumericUpDown)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.maxSerialReadErrorsNumericUpDown)).BeginInit();
            this.ccpTabPage.SuspendLayout();
            this.ccpGroupBox.SuspendLayout();
            this.memoryTabPage.SuspendLayout();
            this.memoryMapGroupBox.SuspendLayout();
            this.SuspendLayout();
            //
            // defaultBaudRateComboBox
            //
            this.defaultBaudRateComboBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.defaultBaudRateComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.defaultBaudRateComboBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.defaultBaudRateComboBox.FormattingEnabled = true;
            this.defaultBaudRateComboBox.Items.AddRange(new object[] {
            StringLookup.bxn(1512),
            StringLookup.bxn(1519),
            StringLookup.bxn(1509),
            StringLookup.bxn(1531)});
            this.defaultBaudRateComboBox.Location = new Point(NumberLookup.bxr(229), NumberLookup.bxr(230));
            this.defaultBaudRateComboBox.Name = StringLookup.bxn(1520);
            this.defaultBaudRateComboBox.Size = new Size(NumberLookup.bxr(231), NumberLookup.bxr(71));
            this.defaultBaudRateComboBox.TabIndex = 0;
            //
            // mainModuleLabel
            //
            this.mainModuleLabel.AutoSize = true;
            this.mainModuleLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.mainModuleLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(56));
            this.mainModuleLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.mainModuleLabel.Name = StringLookup.bxn(27892);
            this.mainModuleLabel.Size = new Size(NumberLookup.bxr(119), NumberLookup.bxr(77));
            this.mainModuleLabel.TabIndex = 2;
            this.mainModuleLabel.Text = StringLookup.bxn(1432);
            //
            // maxBaudRateNumericUpDown
            //
            this.maxBaudRateNumericUpDown.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.maxBaudRateNumericUpDown.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.maxBaudRateNumericUpDown.Location = new Point(NumberLookup.bxr(232), NumberLookup.bxr(233));
            this.maxBaudRateNumericUpDown.Margin = new Padding(0, 3, 0, 3);
            this.maxBaudRateNumericUpDown.Maximum = new decimal(new int[] { NumberLookup.bxr(185), 0, 0, 0 });
            this.maxBaudRateNumericUpDown.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.maxBaudRateNumericUpDown.Name = StringLookup.bxn(1450);
            this.maxBaudRateNumericUpDown.Size = new Size(NumberLookup.bxr(234), NumberLookup.bxr(71));
            this.maxBaudRateNumericUpDown.TabIndex = 3;
            this.maxBaudRateNumericUpDown.TextAlign = HorizontalAlignment.Right;
            this.maxBaudRateNumericUpDown.Value = new decimal(new int[] { NumberLookup.bxr(185), 0, 0, 0 });
            this.maxBaudRateNumericUpDown.ValueChanged += new System.EventHandler(this.MaxBaudRateNumericUpDown_ValueChanged);
            this.maxBaudRateNumericUpDown.KeyPress += new KeyPressEventHandler(this.MaxBaudRateNumericUpDown_KeyPress);
            //
            // mainModuleTextBox
            //
            this.mainModuleTextBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.mainModuleTextBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.mainModuleTextBox.Location = new Point(NumberLookup.bxr(37), NumberLookup.bxr(76));
            this.mainModuleTextBox.Margin = new Padding(0, 0, NumberLookup.bxr(11), 3);
            this.mainModuleTextBox.Name = StringLookup.bxn(1461);
            this.mainModuleTextBox.Size = new Size(NumberLookup.bxr(219), NumberLookup.bxr(71));
            this.mainModuleTextBox.TabIndex = 4;
            this.mainModuleTextBox.Text = StringLookup.bxn(18030);
            //
            // baudRateHeaderLabel
            //
            this.baudRateHeaderLabel.AutoSize = true;
            this.baudRateHeaderLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.baudRateHeaderLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(179));
            this.baudRateHeaderLabel.Name = StringLookup.bxn(27712);
            this.baudRateHeaderLabel.Size = new Size(NumberLookup.bxr(235), NumberLookup.bxr(77));
            this.baudRateHeaderLabel.TabIndex = NumberLookup.bxr(1);
            this.baudRateHeaderLabel.Text = StringLookup.bxn(1371);
            //
            // defaultBaudRateLabel
            //
            this.defaultBaudRateLabel.AutoSize = true;
            this.defaultBaudRateLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.defaultBaudRateLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(56));
            this.defaultBaudRateLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.defaultBaudRateLabel.Name = StringLookup.bxn(1388);
            this.defaultBaudRateLabel.Size = new Size(NumberLookup.bxr(236), NumberLookup.bxr(77));
            this.defaultBaudRateLabel.TabIndex = NumberLookup.bxr(7);
            this.defaultBaudRateLabel.Text = StringLookup.bxn(1381);
            //
            // maxBaudRateLabel
            //
            this.maxBaudRateLabel.AutoSize = true;
            this.maxBaudRateLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.maxBaudRateLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(237));
            this.maxBaudRateLabel.Name = StringLookup.bxn(1397);
            this.maxBaudRateLabel.Size = new Size(NumberLookup.bxr(238), NumberLookup.bxr(77));
            this.maxBaudRateLabel.TabIndex = NumberLookup.bxr(10);
            this.maxBaudRateLabel.Text = StringLookup.bxn(1290);
            //
            // changeBaudRateCheckBox
            //
            this.changeBaudRateCheckBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.changeBaudRateCheckBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.changeBaudRateCheckBox.Location = new Point(NumberLookup.bxr(229), NumberLookup.bxr(239));
            this.changeBaudRateCheckBox.Name = StringLookup.bxn(1307);
            this.changeBaudRateCheckBox.Size = new Size(NumberLookup.bxr(219), NumberLookup.bxr(71));
            this.changeBaudRateCheckBox.TabIndex = NumberLookup.bxr(11);
            this.changeBaudRateCheckBox.TextAlign = (ContentAlignment)NumberLookup.bxr(40);
            this.changeBaudRateCheckBox.UseVisualStyleBackColor = true;
            //
            // fourByteAddressCheckBox
            //
            this.fourByteAddressCheckBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.fourByteAddressCheckBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.fourByteAddressCheckBox.Location = new Point(NumberLookup.bxr(229), NumberLookup.bxr(76));
            this.fourByteAddressCheckBox.Margin = new Padding(0, 0, NumberLookup.bxr(11), 3);
            this.fourByteAddressCheckBox.Name = StringLookup.bxn(1316);
            this.fourByteAddressCheckBox.Size = new Size(NumberLookup.bxr(219), NumberLookup.bxr(71));
            this.fourByteAddressCheckBox.TabIndex = NumberLookup.bxr(42);
            this.fourByteAddressCheckBox.TextAlign = (ContentAlignment)NumberLookup.bxr(40);
            this.fourByteAddressCheckBox.UseVisualStyleBackColor = true;
            //
            // optionsLabel
            //
            this.optionsLabel.AutoSize = true;
            this.optionsLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.optionsLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(37));
            this.optionsLabel.Name = StringLookup.bxn(1216);
            this.optionsLabel.Size = new Size(NumberLookup.bxr(240), NumberLookup.bxr(77));
            this.optionsLabel.TabIndex = NumberLookup.bxr(74);
            this.optionsLabel.Text = StringLookup.bxn(1241);
            //
            // adapterHintLabel
            //
            this.adapterHintLabel.AutoSize = true;
            this.adapterHintLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.adapterHintLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(64));
            this.adapterHintLabel.Name = StringLookup.bxn(1259);
            this.adapterHintLabel.Size = new Size(NumberLookup.bxr(151), NumberLookup.bxr(77));
            this.adapterHintLabel.TabIndex = NumberLookup.bxr(47);
            this.adapterHintLabel.Text = StringLookup.bxn(1248);
            //
            // leastSignificantByteFirstCheckBox
            //
            this.leastSignificantByteFirstCheckBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.leastSignificantByteFirstCheckBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.leastSignificantByteFirstCheckBox.Location = new Point(NumberLookup.bxr(37), NumberLookup.bxr(241));
            this.leastSignificantByteFirstCheckBox.Name = StringLookup.bxn(1277);
            this.leastSignificantByteFirstCheckBox.Size = new Size(NumberLookup.bxr(219), NumberLookup.bxr(71));
            this.leastSignificantByteFirstCheckBox.TabIndex = NumberLookup.bxr(75);
            this.leastSignificantByteFirstCheckBox.TextAlign = (ContentAlignment)NumberLookup.bxr(40);
            this.leastSignificantByteFirstCheckBox.UseVisualStyleBackColor = true;
            //
            // buttonTableLayoutPanel
            //
            this.buttonTableLayoutPanel.Anchor = (AnchorStyles)NumberLookup.bxr(74);
            this.buttonTableLayoutPanel.ColumnCount = 2;
            this.buttonTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, NumberLookup.bxt(7)));
            this.buttonTableLayoutPanel.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, NumberLookup.bxt(7)));
            this.buttonTableLayoutPanel.Controls.Add(this.okButton, 0, 0);
            this.buttonTableLayoutPanel.Controls.Add(this.cancelButton, 1, 0);
            this.buttonTableLayoutPanel.Location = new Point(NumberLookup.bxr(242), NumberLookup.bxr(243));
            this.buttonTableLayoutPanel.Name = StringLookup.bxn(24588);
            this.buttonTableLayoutPanel.RowCount = 1;
            this.buttonTableLayoutPanel.RowStyles.Add(new RowStyle(SizeType.Percent, NumberLookup.bxt(7)));
            this.buttonTableLayoutPanel.Size = new Size(NumberLookup.bxr(244), NumberLookup.bxr(94));
            this.buttonTableLayoutPanel.TabIndex = NumberLookup.bxr(78);
            //
            // okButton
            //
            this.okButton.Dock = (DockStyle)NumberLookup.bxr(1);
            this.okButton.Location = new Point(0, 0);
            this.okButton.Margin = new Padding(0, 0, 2, 0);
            this.okButton.Name = StringLookup.bxn(1183);
            this.okButton.Size = new Size(NumberLookup.bxr(245), NumberLookup.bxr(94));
            this.okButton.TabIndex = NumberLookup.bxr(80);
            this.okButton.Text = StringLookup.bxn(28230);
            this.okButton.Click += new System.EventHandler(this.OkButton_Click);
            //
            // cancelButton
            //
            this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelButton.Dock = (DockStyle)NumberLookup.bxr(1);
            this.cancelButton.Location = new Point(NumberLookup.bxr(230), 0);
            this.cancelButton.Margin = new Padding(2, 0, 0, 0);
            this.cancelButton.Name = StringLookup.bxn(1193);
            this.cancelButton.Size = new Size(NumberLookup.bxr(235), NumberLookup.bxr(94));
            this.cancelButton.TabIndex = NumberLookup.bxr(78);
            this.cancelButton.Text = StringLookup.bxn(1191);
            this.cancelButton.Click += new System.EventHandler(this.CancelButton_Click);
            //
            // maxBaudRateUnitLabel
            //
            this.maxBaudRateUnitLabel.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.maxBaudRateUnitLabel.AutoSize = true;
            this.maxBaudRateUnitLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.maxBaudRateUnitLabel.Location = new Point(NumberLookup.bxr(92), NumberLookup.bxr(237));
            this.maxBaudRateUnitLabel.Margin = new Padding(3, 0, 0, 0);
            this.maxBaudRateUnitLabel.Name = StringLookup.bxn(1215);
            this.maxBaudRateUnitLabel.Size = new Size(NumberLookup.bxr(246), NumberLookup.bxr(77));
            this.maxBaudRateUnitLabel.TabIndex = NumberLookup.bxr(80);
            this.maxBaudRateUnitLabel.Text = StringLookup.bxn(1204);
            //
            // maxBaudRateResultLabel
            //
            this.maxBaudRateResultLabel.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.maxBaudRateResultLabel.AutoSize = true;
            this.maxBaudRateResultLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.maxBaudRateResultLabel.Location = new Point(NumberLookup.bxr(247), NumberLookup.bxr(237));
            this.maxBaudRateResultLabel.Margin = new Padding(0, 0, 3, 0);
            this.maxBaudRateResultLabel.Name = StringLookup.bxn(1101);
            this.maxBaudRateResultLabel.Size = new Size(NumberLookup.bxr(248), NumberLookup.bxr(77));
            this.maxBaudRateResultLabel.TabIndex = NumberLookup.bxr(56);
            this.maxBaudRateResultLabel.Text = StringLookup.bxn(1131);
            //
            // mainModuleHintLabel
            //
            this.mainModuleHintLabel.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.mainModuleHintLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(18), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.mainModuleHintLabel.ForeColor = Color.DimGray;
            this.mainModuleHintLabel.Location = new Point(NumberLookup.bxr(239), NumberLookup.bxr(249));
            this.mainModuleHintLabel.Name = StringLookup.bxn(1122);
            this.mainModuleHintLabel.Size = new Size(NumberLookup.bxr(250), NumberLookup.bxr(251));
            this.mainModuleHintLabel.TabIndex = NumberLookup.bxr(81);
            this.mainModuleHintLabel.Text = StringLookup.bxn(1147);
            //
            // writeBufferLabel
            //
            this.writeBufferLabel.AutoSize = true;
            this.writeBufferLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.writeBufferLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(232));
            this.writeBufferLabel.Name = StringLookup.bxn(2003);
            this.writeBufferLabel.Size = new Size(NumberLookup.bxr(216), NumberLookup.bxr(77));
            this.writeBufferLabel.TabIndex = NumberLookup.bxr(79);
            this.writeBufferLabel.Text = StringLookup.bxn(2027);
            //
            // writeBufferNumericUpDown
            //
            this.writeBufferNumericUpDown.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.writeBufferNumericUpDown.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.writeBufferNumericUpDown.Location = new Point(NumberLookup.bxr(229), NumberLookup.bxr(252));
            this.writeBufferNumericUpDown.Margin = new Padding(0, 3, 0, 3);
            this.writeBufferNumericUpDown.Maximum = new decimal(new int[] { 0, 0, 0, 0 });
            this.writeBufferNumericUpDown.Name = StringLookup.bxn(2040);
            this.writeBufferNumericUpDown.Size = new Size(NumberLookup.bxr(35), NumberLookup.bxr(71));
            this.writeBufferNumericUpDown.TabIndex = NumberLookup.bxr(73);
            this.writeBufferNumericUpDown.TextAlign = HorizontalAlignment.Right;
            //
            // writeBufferUnitLabel
            //
            this.writeBufferUnitLabel.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.writeBufferUnitLabel.AutoSize = true;
            this.writeBufferUnitLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.writeBufferUnitLabel.Location = new Point(NumberLookup.bxr(253), NumberLookup.bxr(232));
            this.writeBufferUnitLabel.Margin = new Padding(0, 0, 3, 0);
            this.writeBufferUnitLabel.Name = StringLookup.bxn(1946);
            this.writeBufferUnitLabel.Size = new Size(NumberLookup.bxr(241), NumberLookup.bxr(77));
            this.writeBufferUnitLabel.TabIndex = NumberLookup.bxr(60);
            this.writeBufferUnitLabel.Text = StringLookup.bxn(1938);
            //
            // croTextBox
            //
            this.croTextBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.croTextBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.croTextBox.Location = new Point(NumberLookup.bxr(254), NumberLookup.bxr(156));
            this.croTextBox.Margin = new Padding(0, 0, NumberLookup.bxr(11), 3);
            this.croTextBox.Name = StringLookup.bxn(1960);
            this.croTextBox.Size = new Size(NumberLookup.bxr(255), NumberLookup.bxr(71));
            this.croTextBox.TabIndex = NumberLookup.bxr(153);
            this.croTextBox.Text = StringLookup.bxn(1977);
            this.croTextBox.TextAlign = HorizontalAlignment.Right;
            //
            // croLabel
            //
            this.croLabel.AutoSize = true;
            this.croLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.croLabel.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(40));
            this.croLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.croLabel.Name = StringLookup.bxn(1982);
            this.croLabel.Size = new Size(NumberLookup.bxr(123), NumberLookup.bxr(77));
            this.croLabel.TabIndex = NumberLookup.bxr(109);
            this.croLabel.Text = StringLookup.bxn(1865);
            //
            // tabControl
            //
            this.tabControl.Anchor = (AnchorStyles)NumberLookup.bxr(75);
            this.tabControl.Controls.Add(this.generalTabPage);
            this.tabControl.Controls.Add(this.mainModuleTabPage);
            this.tabControl.Controls.Add(this.communicationTabPage);
            this.tabControl.Controls.Add(this.ccpTabPage);
            this.tabControl.Controls.Add(this.memoryTabPage);
            this.tabControl.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.tabControl.Location = new Point(NumberLookup.bxr(42), NumberLookup.bxr(42));
            this.tabControl.Name = StringLookup.bxn(1868);
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new Size(NumberLookup.bxr(256), NumberLookup.bxr(257));
            this.tabControl.TabIndex = NumberLookup.bxr(109);
            this.tabControl.SelectedIndexChanged += new System.EventHandler(this.TabControl_SelectedIndexChanged);
            //
            // generalTabPage
            //
            this.generalTabPage.Controls.Add(this.pgmUnlockStringLabel);
            this.generalTabPage.Controls.Add(this.pgmUnlockStringTextBox);
            this.generalTabPage.Controls.Add(this.revisionNumericUpDown);
            this.generalTabPage.Controls.Add(this.revisionLabel);
            this.generalTabPage.Controls.Add(this.unlockStringIsHexCheckBox);
            this.generalTabPage.Controls.Add(this.expectedFirmwareVersionLabel);
            this.generalTabPage.Controls.Add(this.expectedFirmwareVersionTextBox);
            this.generalTabPage.Controls.Add(this.unlockStringLabel);
            this.generalTabPage.Controls.Add(this.unlockStringTextBox);
            this.generalTabPage.Controls.Add(this.workerGroupBox);
            this.generalTabPage.Controls.Add(this.checksumGroupBox);
            this.generalTabPage.Location = new Point(4, NumberLookup.bxr(258));
            this.generalTabPage.Name = StringLookup.bxn(1880);
            this.generalTabPage.Padding = new Padding(3);
            this.generalTabPage.Size = new Size(NumberLookup.bxr(259), NumberLookup.bxr(260));
            this.generalTabPage.TabIndex = 0;
            this.generalTabPage.Text = StringLookup.bxn(1876);
            this.generalTabPage.UseVisualStyleBackColor = true;
            //
            // pgmUnlockStringLabel
            //
            this.pgmUnlockStringLabel.AutoSize = true;
            this.pgmUnlockStringLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.pgmUnlockStringLabel.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(261));
            this.pgmUnlockStringLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.pgmUnlockStringLabel.Name = StringLookup.bxn(1899);
            this.pgmUnlockStringLabel.Size = new Size(NumberLookup.bxr(188), NumberLookup.bxr(77));
            this.pgmUnlockStringLabel.TabIndex = NumberLookup.bxr(77);
            this.pgmUnlockStringLabel.Text = StringLookup.bxn(1891);
            //
            // pgmUnlockStringTextBox
            //
            this.pgmUnlockStringTextBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.pgmUnlockStringTextBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.pgmUnlockStringTextBox.Location = new Point(NumberLookup.bxr(262), NumberLookup.bxr(39));
            this.pgmUnlockStringTextBox.Margin = new Padding(0, 3, NumberLookup.bxr(11), 1);
            this.pgmUnlockStringTextBox.Name = StringLookup.bxn(1914);
            this.pgmUnlockStringTextBox.Size = new Size(NumberLookup.bxr(263), NumberLookup.bxr(71));
            this.pgmUnlockStringTextBox.TabIndex = NumberLookup.bxr(70);
            //
            // revisionNumericUpDown
            //
            this.revisionNumericUpDown.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.revisionNumericUpDown.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.revisionNumericUpDown.Location = new Point(NumberLookup.bxr(262), NumberLookup.bxr(264));
            this.revisionNumericUpDown.Margin = new Padding(0, 3, 0, 3);
            this.revisionNumericUpDown.Maximum = new decimal(new int[] { NumberLookup.bxr(265), 0, 0, 0 });
            this.revisionNumericUpDown.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.revisionNumericUpDown.Name = StringLookup.bxn(1797);
            this.revisionNumericUpDown.Size = new Size(NumberLookup.bxr(35), NumberLookup.bxr(71));
            this.revisionNumericUpDown.TabIndex = NumberLookup.bxr(60);
            this.revisionNumericUpDown.TextAlign = HorizontalAlignment.Right;
            this.revisionNumericUpDown.Value = new decimal(new int[] { 1, 0, 0, 0 });
            //
            // revisionLabel
            //
            this.revisionLabel.AutoSize = true;
            this.revisionLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.revisionLabel.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(266));
            this.revisionLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.revisionLabel.Name = StringLookup.bxn(1835);
            this.revisionLabel.Size = new Size(NumberLookup.bxr(267), NumberLookup.bxr(77));
            this.revisionLabel.TabIndex = NumberLookup.bxr(76);
            this.revisionLabel.Text = StringLookup.bxn(1827);
            //
            // unlockStringIsHexCheckBox
            //
            this.unlockStringIsHexCheckBox.AutoSize = true;
            this.unlockStringIsHexCheckBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(18), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.unlockStringIsHexCheckBox.Location = new Point(NumberLookup.bxr(262), NumberLookup.bxr(268));
            this.unlockStringIsHexCheckBox.Name = StringLookup.bxn(1853);
            this.unlockStringIsHexCheckBox.Size = new Size(NumberLookup.bxr(204), NumberLookup.bxr(81));
            this.unlockStringIsHexCheckBox.TabIndex = NumberLookup.bxr(75);
            this.unlockStringIsHexCheckBox.Text = StringLookup.bxn(1757);
            this.unlockStringIsHexCheckBox.UseVisualStyleBackColor = true;
            //
            // expectedFirmwareVersionLabel
            //
            this.expectedFirmwareVersionLabel.AutoSize = true;
            this.expectedFirmwareVersionLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.expectedFirmwareVersionLabel.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(269));
            this.expectedFirmwareVersionLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.expectedFirmwareVersionLabel.Name = StringLookup.bxn(1750);
            this.expectedFirmwareVersionLabel.Size = new Size(NumberLookup.bxr(270), NumberLookup.bxr(77));
            this.expectedFirmwareVersionLabel.TabIndex = NumberLookup.bxr(74);
            this.expectedFirmwareVersionLabel.Text = StringLookup.bxn(1774);
            //
            // expectedFirmwareVersionTextBox
            //
            this.expectedFirmwareVersionTextBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.expectedFirmwareVersionTextBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.expectedFirmwareVersionTextBox.Location = new Point(NumberLookup.bxr(262), NumberLookup.bxr(271));
            this.expectedFirmwareVersionTextBox.Margin = new Padding(0, NumberLookup.bxr(11), NumberLookup.bxr(11), 3);
            this.expectedFirmwareVersionTextBox.Name = StringLookup.bxn(1784);
            this.expectedFirmwareVersionTextBox.Size = new Size(NumberLookup.bxr(263), NumberLookup.bxr(71));
            this.expectedFirmwareVersionTextBox.TabIndex = NumberLookup.bxr(82);
            //
            // unlockStringLabel
            //
            this.unlockStringLabel.AutoSize = true;
            this.unlockStringLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.unlockStringLabel.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(148));
            this.unlockStringLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.unlockStringLabel.Name = StringLookup.bxn(1689);
            this.unlockStringLabel.Size = new Size(NumberLookup.bxr(249), NumberLookup.bxr(77));
            this.unlockStringLabel.TabIndex = NumberLookup.bxr(1);
            this.unlockStringLabel.Text = StringLookup.bxn(1681);
            //
            // unlockStringTextBox
            //
            this.unlockStringTextBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.unlockStringTextBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.unlockStringTextBox.Location = new Point(NumberLookup.bxr(262), NumberLookup.bxr(272));
            this.unlockStringTextBox.Margin = new Padding(0, NumberLookup.bxr(11), NumberLookup.bxr(11), 1);
            this.unlockStringTextBox.Name = StringLookup.bxn(1704);
            this.unlockStringTextBox.Size = new Size(NumberLookup.bxr(263), NumberLookup.bxr(71));
            this.unlockStringTextBox.TabIndex = NumberLookup.bxr(7);
            //
            // workerGroupBox
            //
            this.workerGroupBox.Controls.Add(this.workerLabel);
            this.workerGroupBox.Controls.Add(this.workerComboBox);
            this.workerGroupBox.Location = new Point(NumberLookup.bxr(82), NumberLookup.bxr(7));
            this.workerGroupBox.Margin = new Padding(NumberLookup.bxr(11), 3, NumberLookup.bxr(11), 3);
            this.workerGroupBox.Name = StringLookup.bxn(1715);
            this.workerGroupBox.Size = new Size(NumberLookup.bxr(273), NumberLookup.bxr(274));
            this.workerGroupBox.TabIndex = 4;
            this.workerGroupBox.TabStop = false;
            //
            // workerLabel
            //
            this.workerLabel.AutoSize = true;
            this.workerLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.workerLabel.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(258));
            this.workerLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.workerLabel.Name = StringLookup.bxn(1613);
            this.workerLabel.Size = new Size(NumberLookup.bxr(35), NumberLookup.bxr(77));
            this.workerLabel.TabIndex = NumberLookup.bxr(9);
            this.workerLabel.Text = StringLookup.bxn(1605);
            //
            // workerComboBox
            //
            this.workerComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.workerComboBox.FormattingEnabled = true;
            this.workerComboBox.Location = new Point(NumberLookup.bxr(82), NumberLookup.bxr(275));
            this.workerComboBox.Margin = new Padding(NumberLookup.bxr(11), 3, NumberLookup.bxr(11), 3);
            this.workerComboBox.Name = StringLookup.bxn(1629);
            this.workerComboBox.Size = new Size(NumberLookup.bxr(276), NumberLookup.bxr(71));
            this.workerComboBox.TabIndex = NumberLookup.bxr(8);
            //
            // checksumGroupBox
            //
            this.checksumGroupBox.Controls.Add(this.revMotoRadioButton);
            this.checksumGroupBox.Controls.Add(this.ccittRadioButton);
            this.checksumGroupBox.Font = new Font(StringLookup.bxn(28350), NumberLookup.bxt(18), FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.checksumGroupBox.Location = new Point(NumberLookup.bxr(82), NumberLookup.bxr(44));
            this.checksumGroupBox.Margin = new Padding(NumberLookup.bxr(11), 3, NumberLookup.bxr(11), 3);
            this.checksumGroupBox.Name = StringLookup.bxn(1645);
            this.checksumGroupBox.Size = new Size(NumberLookup.bxr(273), NumberLookup.bxr(41));
            this.checksumGroupBox.TabIndex = 3;
            this.checksumGroupBox.TabStop = false;
            this.checksumGroupBox.Text = StringLookup.bxn(1639);
            //
            // revMotoRadioButton
            //
            this.revMotoRadioButton.AutoSize = true;
            this.revMotoRadioButton.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.revMotoRadioButton.Location = new Point(NumberLookup.bxr(242), NumberLookup.bxr(71));
            this.revMotoRadioButton.Margin = new Padding(NumberLookup.bxr(11), NumberLookup.bxr(56), 0, 0);
            this.revMotoRadioButton.Name = StringLookup.bxn(1536);
            this.revMotoRadioButton.Size = new Size(NumberLookup.bxr(149), NumberLookup.bxr(156));
            this.revMotoRadioButton.TabIndex = 4;
            this.revMotoRadioButton.Text = StringLookup.bxn(1557);
            this.revMotoRadioButton.UseVisualStyleBackColor = true;
            //
            // ccittRadioButton
            //
            this.ccittRadioButton.AutoSize = true;
            this.ccittRadioButton.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.ccittRadioButton.Location = new Point(NumberLookup.bxr(82), NumberLookup.bxr(71));
            this.ccittRadioButton.Margin = new Padding(NumberLookup.bxr(11), NumberLookup.bxr(56), 0, 0);
            this.ccittRadioButton.Name = StringLookup.bxn(1581);
            this.ccittRadioButton.Size = new Size(NumberLookup.bxr(174), NumberLookup.bxr(156));
            this.ccittRadioButton.TabIndex = 3;
            this.ccittRadioButton.Text = StringLookup.bxn(1596);
            this.ccittRadioButton.UseVisualStyleBackColor = true;
            //
            // mainModuleTabPage
            //
            this.mainModuleTabPage.Controls.Add(this.mainModuleHintLabel);
            this.mainModuleTabPage.Controls.Add(this.mainModuleLabel);
            this.mainModuleTabPage.Controls.Add(this.mainModuleTextBox);
            this.mainModuleTabPage.Controls.Add(this.leastSignificantByteFirstCheckBox);
            this.mainModuleTabPage.Controls.Add(this.adapterHintLabel);
            this.mainModuleTabPage.Location = new Point(4, NumberLookup.bxr(258));
            this.mainModuleTabPage.Name = StringLookup.bxn(1586);
            this.mainModuleTabPage.Size = new Size(NumberLookup.bxr(259), NumberLookup.bxr(260));
            this.mainModuleTabPage.TabIndex = 3;
            this.mainModuleTabPage.Text = StringLookup.bxn(463);
            this.mainModuleTabPage.UseVisualStyleBackColor = true;
            //
            // communicationTabPage
            //
            this.communicationTabPage.Controls.Add(this.readBufferUnitLabel);
            this.communicationTabPage.Controls.Add(this.readBufferNumericUpDown);
            this.communicationTabPage.Controls.Add(this.readBufferLabel);
            this.communicationTabPage.Controls.Add(this.firmwareVersionLengthUnitLabel);
            this.communicationTabPage.Controls.Add(this.firmwareVersionLengthNumericUpDown);
            this.communicationTabPage.Controls.Add(this.firmwareVersionLengthLabel);
            this.communicationTabPage.Controls.Add(this.idMessageHintLabel);
            this.communicationTabPage.Controls.Add(this.idMessageLabel);
            this.communicationTabPage.Controls.Add(this.idMessageTextBox);
            this.communicationTabPage.Controls.Add(this.readMultiBufferUnitLabel);
            this.communicationTabPage.Controls.Add(this.readMultiBufferNumericUpDown);
            this.communicationTabPage.Controls.Add(this.readMultiBufferLabel);
            this.communicationTabPage.Controls.Add(this.maxSerialReadErrorsNumericUpDown);
            this.communicationTabPage.Controls.Add(this.maxSerialReadErrorsLabel);
            this.communicationTabPage.Controls.Add(this.fourByteAddressCheckBox);
            this.communicationTabPage.Controls.Add(this.writeBufferUnitLabel);
            this.communicationTabPage.Controls.Add(this.defaultBaudRateComboBox);
            this.communicationTabPage.Controls.Add(this.writeBufferNumericUpDown);
            this.communicationTabPage.Controls.Add(this.maxBaudRateNumericUpDown);
            this.communicationTabPage.Controls.Add(this.writeBufferLabel);
            this.communicationTabPage.Controls.Add(this.baudRateHeaderLabel);
            this.communicationTabPage.Controls.Add(this.maxBaudRateResultLabel);
            this.communicationTabPage.Controls.Add(this.defaultBaudRateLabel);
            this.communicationTabPage.Controls.Add(this.maxBaudRateUnitLabel);
            this.communicationTabPage.Controls.Add(this.maxBaudRateLabel);
            this.communicationTabPage.Controls.Add(this.changeBaudRateCheckBox);
            this.communicationTabPage.Controls.Add(this.optionsLabel);
            this.communicationTabPage.Location = new Point(4, NumberLookup.bxr(258));
            this.communicationTabPage.Name = StringLookup.bxn(451);
            this.communicationTabPage.Size = new Size(NumberLookup.bxr(259), NumberLookup.bxr(260));
            this.communicationTabPage.TabIndex = 2;
            this.communicationTabPage.Text = StringLookup.bxn(465);
            this.communicationTabPage.UseVisualStyleBackColor = true;
            //
            // readBufferUnitLabel
            //
            this.readBufferUnitLabel.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.readBufferUnitLabel.AutoSize = true;
            this.readBufferUnitLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.readBufferUnitLabel.Location = new Point(NumberLookup.bxr(253), NumberLookup.bxr(277));
            this.readBufferUnitLabel.Margin = new Padding(0, 0, 3, 0);
            this.readBufferUnitLabel.Name = StringLookup.bxn(470);
            this.readBufferUnitLabel.Size = new Size(NumberLookup.bxr(241), NumberLookup.bxr(77));
            this.readBufferUnitLabel.TabIndex = NumberLookup.bxr(97);
            this.readBufferUnitLabel.Text = StringLookup.bxn(1938);
            //
            // readBufferNumericUpDown
            //
            this.readBufferNumericUpDown.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.readBufferNumericUpDown.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.readBufferNumericUpDown.Location = new Point(NumberLookup.bxr(229), NumberLookup.bxr(278));
            this.readBufferNumericUpDown.Margin = new Padding(0, 3, 0, 3);
            this.readBufferNumericUpDown.Maximum = new decimal(new int[] { 0, 0, 0, 0 });
            this.readBufferNumericUpDown.Name = StringLookup.bxn(494);
            this.readBufferNumericUpDown.Size = new Size(NumberLookup.bxr(35), NumberLookup.bxr(71));
            this.readBufferNumericUpDown.TabIndex = NumberLookup.bxr(94);
            this.readBufferNumericUpDown.TextAlign = HorizontalAlignment.Right;
            //
            // readBufferLabel
            //
            this.readBufferLabel.AutoSize = true;
            this.readBufferLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.readBufferLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(277));
            this.readBufferLabel.Name = StringLookup.bxn(385);
            this.readBufferLabel.Size = new Size(NumberLookup.bxr(44), NumberLookup.bxr(77));
            this.readBufferLabel.TabIndex = NumberLookup.bxr(24);
            this.readBufferLabel.Text = StringLookup.bxn(409);
            //
            // firmwareVersionLengthUnitLabel
            //
            this.firmwareVersionLengthUnitLabel.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.firmwareVersionLengthUnitLabel.AutoSize = true;
            this.firmwareVersionLengthUnitLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.firmwareVersionLengthUnitLabel.Location = new Point(NumberLookup.bxr(253), NumberLookup.bxr(279));
            this.firmwareVersionLengthUnitLabel.Margin = new Padding(0, 0, 3, 0);
            this.firmwareVersionLengthUnitLabel.Name = StringLookup.bxn(407);
            this.firmwareVersionLengthUnitLabel.Size = new Size(NumberLookup.bxr(241), NumberLookup.bxr(77));
            this.firmwareVersionLengthUnitLabel.TabIndex = NumberLookup.bxr(89);
            this.firmwareVersionLengthUnitLabel.Text = StringLookup.bxn(1938);
            //
            // firmwareVersionLengthNumericUpDown
            //
            this.firmwareVersionLengthNumericUpDown.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.firmwareVersionLengthNumericUpDown.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.firmwareVersionLengthNumericUpDown.Location = new Point(NumberLookup.bxr(229), NumberLookup.bxr(280));
            this.firmwareVersionLengthNumericUpDown.Margin = new Padding(0, 3, 0, 3);
            this.firmwareVersionLengthNumericUpDown.Maximum = new decimal(new int[] { NumberLookup.bxr(40), 0, 0, 0 });
            this.firmwareVersionLengthNumericUpDown.Name = StringLookup.bxn(428);
            this.firmwareVersionLengthNumericUpDown.Size = new Size(NumberLookup.bxr(35), NumberLookup.bxr(71));
            this.firmwareVersionLengthNumericUpDown.TabIndex = NumberLookup.bxr(258);
            this.firmwareVersionLengthNumericUpDown.TextAlign = HorizontalAlignment.Right;
            //
            // firmwareVersionLengthLabel
            //
            this.firmwareVersionLengthLabel.AutoSize = true;
            this.firmwareVersionLengthLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.firmwareVersionLengthLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(279));
            this.firmwareVersionLengthLabel.Name = StringLookup.bxn(322);
            this.firmwareVersionLengthLabel.Size = new Size(NumberLookup.bxr(281), NumberLookup.bxr(77));
            this.firmwareVersionLengthLabel.TabIndex = NumberLookup.bxr(71);
            this.firmwareVersionLengthLabel.Text = StringLookup.bxn(346);
            //
            // idMessageHintLabel
            //
            this.idMessageHintLabel.AutoSize = true;
            this.idMessageHintLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(1), FontStyle.Italic, GraphicsUnit.Point, ((byte)(0)));
            this.idMessageHintLabel.ForeColor = Color.DimGray;
            this.idMessageHintLabel.Location = new Point(NumberLookup.bxr(7), NumberLookup.bxr(159));
            this.idMessageHintLabel.Name = StringLookup.bxn(367);
            this.idMessageHintLabel.Size = new Size(NumberLookup.bxr(282), NumberLookup.bxr(81));
            this.idMessageHintLabel.TabIndex = NumberLookup.bxr(40);
            this.idMessageHintLabel.Text = StringLookup.bxn(359);
            //
            // idMessageLabel
            //
            this.idMessageLabel.AutoSize = true;
            this.idMessageLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.idMessageLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(64));
            this.idMessageLabel.Name = StringLookup.bxn(267);
            this.idMessageLabel.Size = new Size(NumberLookup.bxr(163), NumberLookup.bxr(77));
            this.idMessageLabel.TabIndex = NumberLookup.bxr(283);
            this.idMessageLabel.Text = StringLookup.bxn(259);
            //
            // idMessageTextBox
            //
            this.idMessageTextBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.idMessageTextBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.idMessageTextBox.Location = new Point(NumberLookup.bxr(229), NumberLookup.bxr(241));
            this.idMessageTextBox.Multiline = true;
            this.idMessageTextBox.Name = StringLookup.bxn(287);
            this.idMessageTextBox.ScrollBars = ScrollBars.Vertical;
            this.idMessageTextBox.Size = new Size(NumberLookup.bxr(231), NumberLookup.bxr(248));
            this.idMessageTextBox.TabIndex = NumberLookup.bxr(176);
            //
            // readMultiBufferUnitLabel
            //
            this.readMultiBufferUnitLabel.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.readMultiBufferUnitLabel.AutoSize = true;
            this.readMultiBufferUnitLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.readMultiBufferUnitLabel.Location = new Point(NumberLookup.bxr(253), NumberLookup.bxr(284));
            this.readMultiBufferUnitLabel.Margin = new Padding(0, 0, 3, 0);
            this.readMultiBufferUnitLabel.Name = StringLookup.bxn(313);
            this.readMultiBufferUnitLabel.Size = new Size(NumberLookup.bxr(241), NumberLookup.bxr(77));
            this.readMultiBufferUnitLabel.TabIndex = NumberLookup.bxr(156);
            this.readMultiBufferUnitLabel.Text = StringLookup.bxn(1938);
            //
            // readMultiBufferNumericUpDown
            //
            this.readMultiBufferNumericUpDown.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.readMultiBufferNumericUpDown.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.readMultiBufferNumericUpDown.Location = new Point(NumberLookup.bxr(229), NumberLookup.bxr(128));
            this.readMultiBufferNumericUpDown.Margin = new Padding(0, 3, 0, 3);
            this.readMultiBufferNumericUpDown.Maximum = new decimal(new int[] { 0, 0, 0, 0 });
            this.readMultiBufferNumericUpDown.Name = StringLookup.bxn(305);
            this.readMultiBufferNumericUpDown.Size = new Size(NumberLookup.bxr(35), NumberLookup.bxr(71));
            this.readMultiBufferNumericUpDown.TabIndex = NumberLookup.bxr(109);
            this.readMultiBufferNumericUpDown.TextAlign = HorizontalAlignment.Right;
            //
            // readMultiBufferLabel
            //
            this.readMultiBufferLabel.AutoSize = true;
            this.readMultiBufferLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.readMultiBufferLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(284));
            this.readMultiBufferLabel.Name = StringLookup.bxn(215);
            this.readMultiBufferLabel.Size = new Size(NumberLookup.bxr(285), NumberLookup.bxr(77));
            this.readMultiBufferLabel.TabIndex = NumberLookup.bxr(153);
            this.readMultiBufferLabel.Text = StringLookup.bxn(239);
            //
            // maxSerialReadErrorsNumericUpDown
            //
            this.maxSerialReadErrorsNumericUpDown.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.maxSerialReadErrorsNumericUpDown.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.maxSerialReadErrorsNumericUpDown.Location = new Point(NumberLookup.bxr(229), NumberLookup.bxr(286));
            this.maxSerialReadErrorsNumericUpDown.Margin = new Padding(0, 3, 0, 3);
            this.maxSerialReadErrorsNumericUpDown.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.maxSerialReadErrorsNumericUpDown.Name = StringLookup.bxn(240);
            this.maxSerialReadErrorsNumericUpDown.Size = new Size(NumberLookup.bxr(35), NumberLookup.bxr(71));
            this.maxSerialReadErrorsNumericUpDown.TabIndex = NumberLookup.bxr(70);
            this.maxSerialReadErrorsNumericUpDown.TextAlign = HorizontalAlignment.Right;
            this.maxSerialReadErrorsNumericUpDown.Value = new decimal(new int[] { 3, 0, 0, 0 });
            //
            // maxSerialReadErrorsLabel
            //
            this.maxSerialReadErrorsLabel.AutoSize = true;
            this.maxSerialReadErrorsLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.maxSerialReadErrorsLabel.Location = new Point(NumberLookup.bxr(1), NumberLookup.bxr(287));
            this.maxSerialReadErrorsLabel.Name = StringLookup.bxn(157);
            this.maxSerialReadErrorsLabel.Size = new Size(NumberLookup.bxr(288), NumberLookup.bxr(77));
            this.maxSerialReadErrorsLabel.TabIndex = NumberLookup.bxr(77);
            this.maxSerialReadErrorsLabel.Text = StringLookup.bxn(149);
            //
            // ccpTabPage
            //
            this.ccpTabPage.Controls.Add(this.resetInterfaceLabel);
            this.ccpTabPage.Controls.Add(this.resetInterfaceCheckBox);
            this.ccpTabPage.Controls.Add(this.ccpBaudRateLabel);
            this.ccpTabPage.Controls.Add(this.ccpBaudRateComboBox);
            this.ccpTabPage.Controls.Add(this.ccpGroupBox);
            this.ccpTabPage.Location = new Point(4, NumberLookup.bxr(258));
            this.ccpTabPage.Name = StringLookup.bxn(164);
            this.ccpTabPage.Padding = new Padding(3);
            this.ccpTabPage.Size = new Size(NumberLookup.bxr(259), NumberLookup.bxr(260));
            this.ccpTabPage.TabIndex = 1;
            this.ccpTabPage.Text = StringLookup.bxn(177);
            this.ccpTabPage.UseVisualStyleBackColor = true;
            //
            // resetInterfaceLabel
            //
            this.resetInterfaceLabel.AutoSize = true;
            this.resetInterfaceLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.resetInterfaceLabel.Location = new Point(NumberLookup.bxr(81), NumberLookup.bxr(289));
            this.resetInterfaceLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.resetInterfaceLabel.Name = StringLookup.bxn(181);
            this.resetInterfaceLabel.Size = new Size(NumberLookup.bxr(290), NumberLookup.bxr(77));
            this.resetInterfaceLabel.TabIndex = NumberLookup.bxr(87);
            this.resetInterfaceLabel.Text = StringLookup.bxn(77);
            //
            // resetInterfaceCheckBox
            //
            this.resetInterfaceCheckBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(18), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.resetInterfaceCheckBox.Location = new Point(NumberLookup.bxr(232), NumberLookup.bxr(162));
            this.resetInterfaceCheckBox.Name = StringLookup.bxn(105);
            this.resetInterfaceCheckBox.Size = new Size(NumberLookup.bxr(255), NumberLookup.bxr(71));
            this.resetInterfaceCheckBox.TabIndex = NumberLookup.bxr(170);
            this.resetInterfaceCheckBox.UseVisualStyleBackColor = true;
            //
            // ccpBaudRateLabel
            //
            this.ccpBaudRateLabel.AutoSize = true;
            this.ccpBaudRateLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.ccpBaudRateLabel.Location = new Point(NumberLookup.bxr(81), NumberLookup.bxr(164));
            this.ccpBaudRateLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.ccpBaudRateLabel.Name = StringLookup.bxn(9);
            this.ccpBaudRateLabel.Size = new Size(NumberLookup.bxr(182), NumberLookup.bxr(77));
            this.ccpBaudRateLabel.TabIndex = NumberLookup.bxr(89);
            this.ccpBaudRateLabel.Text = StringLookup.bxn(1);
            //
            // ccpBaudRateComboBox
            //
            this.ccpBaudRateComboBox.DropDownStyle = ComboBoxStyle.DropDownList;
            this.ccpBaudRateComboBox.FormattingEnabled = true;
            this.ccpBaudRateComboBox.Location = new Point(NumberLookup.bxr(232), NumberLookup.bxr(291));
            this.ccpBaudRateComboBox.Name = StringLookup.bxn(27);
            this.ccpBaudRateComboBox.Size = new Size(NumberLookup.bxr(255), NumberLookup.bxr(71));
            this.ccpBaudRateComboBox.TabIndex = NumberLookup.bxr(97);
            //
            // ccpGroupBox
            //
            this.ccpGroupBox.Controls.Add(this.croTextBox);
            this.ccpGroupBox.Controls.Add(this.dtoTextBox);
            this.ccpGroupBox.Controls.Add(this.dtoLabel);
            this.ccpGroupBox.Controls.Add(this.stationIdBootTextBox);
            this.ccpGroupBox.Controls.Add(this.stationIdBootLabel);
            this.ccpGroupBox.Controls.Add(this.stationIdTextBox);
            this.ccpGroupBox.Controls.Add(this.stationIdLabel);
            this.ccpGroupBox.Controls.Add(this.croLabel);
            this.ccpGroupBox.Location = new Point(NumberLookup.bxr(82), NumberLookup.bxr(7));
            this.ccpGroupBox.Margin = new Padding(NumberLookup.bxr(11), 3, NumberLookup.bxr(11), 3);
            this.ccpGroupBox.Name = StringLookup.bxn(46);
            this.ccpGroupBox.Size = new Size(NumberLookup.bxr(273), NumberLookup.bxr(292));
            this.ccpGroupBox.TabIndex = NumberLookup.bxr(94);
            this.ccpGroupBox.TabStop = false;
            //
            // dtoTextBox
            //
            this.dtoTextBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.dtoTextBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.dtoTextBox.Location = new Point(NumberLookup.bxr(254), NumberLookup.bxr(293));
            this.dtoTextBox.Margin = new Padding(0, 3, NumberLookup.bxr(11), 3);
            this.dtoTextBox.Name = StringLookup.bxn(56);
            this.dtoTextBox.Size = new Size(NumberLookup.bxr(255), NumberLookup.bxr(71));
            this.dtoTextBox.TabIndex = NumberLookup.bxr(156);
            this.dtoTextBox.Text = StringLookup.bxn(969);
            this.dtoTextBox.TextAlign = HorizontalAlignment.Right;
            //
            // dtoLabel
            //
            this.dtoLabel.AutoSize = true;
            this.dtoLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.dtoLabel.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(235));
            this.dtoLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.dtoLabel.Name = StringLookup.bxn(974);
            this.dtoLabel.Size = new Size(NumberLookup.bxr(294), NumberLookup.bxr(77));
            this.dtoLabel.TabIndex = NumberLookup.bxr(258);
            this.dtoLabel.Text = StringLookup.bxn(982);
            //
            // stationIdBootTextBox
            //
            this.stationIdBootTextBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.stationIdBootTextBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.stationIdBootTextBox.Location = new Point(NumberLookup.bxr(254), NumberLookup.bxr(194));
            this.stationIdBootTextBox.Margin = new Padding(0, 3, NumberLookup.bxr(11), 3);
            this.stationIdBootTextBox.Name = StringLookup.bxn(1022);
            this.stationIdBootTextBox.Size = new Size(NumberLookup.bxr(255), NumberLookup.bxr(71));
            this.stationIdBootTextBox.TabIndex = NumberLookup.bxr(71);
            this.stationIdBootTextBox.Text = StringLookup.bxn(924);
            this.stationIdBootTextBox.TextAlign = HorizontalAlignment.Right;
            //
            // stationIdBootLabel
            //
            this.stationIdBootLabel.AutoSize = true;
            this.stationIdBootLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.stationIdBootLabel.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(163));
            this.stationIdBootLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.stationIdBootLabel.Name = StringLookup.bxn(917);
            this.stationIdBootLabel.Size = new Size(NumberLookup.bxr(194), NumberLookup.bxr(77));
            this.stationIdBootLabel.TabIndex = NumberLookup.bxr(40);
            this.stationIdBootLabel.Text = StringLookup.bxn(953);
            //
            // stationIdTextBox
            //
            this.stationIdTextBox.Anchor = (AnchorStyles)NumberLookup.bxr(10);
            this.stationIdTextBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.stationIdTextBox.Location = new Point(NumberLookup.bxr(254), NumberLookup.bxr(295));
            this.stationIdTextBox.Margin = new Padding(0, 3, NumberLookup.bxr(11), 3);
            this.stationIdTextBox.Name = StringLookup.bxn(840);
            this.stationIdTextBox.Size = new Size(NumberLookup.bxr(255), NumberLookup.bxr(71));
            this.stationIdTextBox.TabIndex = NumberLookup.bxr(283);
            this.stationIdTextBox.Text = StringLookup.bxn(850);
            this.stationIdTextBox.TextAlign = HorizontalAlignment.Right;
            //
            // stationIdLabel
            //
            this.stationIdLabel.AutoSize = true;
            this.stationIdLabel.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(17), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.stationIdLabel.Location = new Point(NumberLookup.bxr(9), NumberLookup.bxr(296));
            this.stationIdLabel.Margin = new Padding(NumberLookup.bxr(1), NumberLookup.bxr(56), 0, 0);
            this.stationIdLabel.Name = StringLookup.bxn(875);
            this.stationIdLabel.Size = new Size(NumberLookup.bxr(297), NumberLookup.bxr(77));
            this.stationIdLabel.TabIndex = NumberLookup.bxr(176);
            this.stationIdLabel.Text = StringLookup.bxn(866);
            //
            // memoryTabPage
            //
            this.memoryTabPage.Controls.Add(this.memoryMapGroupBox);
            this.memoryTabPage.Controls.Add(this.removeMemoryMapButton);
            this.memoryTabPage.Controls.Add(this.removeRangeButton);
            this.memoryTabPage.Controls.Add(this.addRangeButton);
            this.memoryTabPage.Controls.Add(this.rangesLabel);
            this.memoryTabPage.Controls.Add(this.memoryMapsLabel);
            this.memoryTabPage.Controls.Add(this.rangesListBox);
            this.memoryTabPage.Controls.Add(this.addMemoryMapButton);
            this.memoryTabPage.Controls.Add(this.memoryMapsListBox);
            this.memoryTabPage.Location = new Point(4, NumberLookup.bxr(258));
            this.memoryTabPage.Name = StringLookup.bxn(889);
            this.memoryTabPage.Padding = new Padding(3);
            this.memoryTabPage.Size = new Size(NumberLookup.bxr(259), NumberLookup.bxr(260));
            this.memoryTabPage.TabIndex = 4;
            this.memoryTabPage.Text = StringLookup.bxn(887);
            this.memoryTabPage.UseVisualStyleBackColor = true;
            //
            // memoryMapGroupBox
            //
            this.memoryMapGroupBox.Anchor = (AnchorStyles)NumberLookup.bxr(7);
            this.memoryMapGroupBox.Controls.Add(this.skipEmptyBlocksCheckBox);
            this.memoryMapGroupBox.Controls.Add(this.byteToSkipTextBox);
            this.memoryMapGroupBox.Controls.Add(this.skipByteCheckBox);
            this.memoryMapGroupBox.Controls.Add(this.nonVolatileMemoryCheckBox);
            this.memoryMapGroupBox.Enabled = false;
            this.memoryMapGroupBox.Font = new Font(StringLookup.bxn(28350), NumberLookup.bxt(15), FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.memoryMapGroupBox.Location = new Point(NumberLookup.bxr(56), NumberLookup.bxr(298));
            this.memoryMapGroupBox.Name = StringLookup.bxn(775);
            this.memoryMapGroupBox.Size = new Size(NumberLookup.bxr(299), NumberLookup.bxr(68));
            this.memoryMapGroupBox.TabIndex = NumberLookup.bxr(10);
            this.memoryMapGroupBox.TabStop = false;
            this.memoryMapGroupBox.Text = StringLookup.bxn(787);
            //
            // skipEmptyBlocksCheckBox
            //
            this.skipEmptyBlocksCheckBox.AutoSize = true;
            this.skipEmptyBlocksCheckBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(15), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.skipEmptyBlocksCheckBox.Location = new Point(NumberLookup.bxr(42), NumberLookup.bxr(46));
            this.skipEmptyBlocksCheckBox.Name = StringLookup.bxn(814);
            this.skipEmptyBlocksCheckBox.Size = new Size(NumberLookup.bxr(196), NumberLookup.bxr(80));
            this.skipEmptyBlocksCheckBox.TabIndex = NumberLookup.bxr(42);
            this.skipEmptyBlocksCheckBox.Text = StringLookup.bxn(822);
            this.skipEmptyBlocksCheckBox.UseVisualStyleBackColor = true;
            this.skipEmptyBlocksCheckBox.CheckedChanged += new System.EventHandler(this.SkipEmptyBlocksCheckBox_CheckedChanged);
            //
            // byteToSkipTextBox
            //
            this.byteToSkipTextBox.Location = new Point(NumberLookup.bxr(270), NumberLookup.bxr(300));
            this.byteToSkipTextBox.Margin = new Padding(3, 3, NumberLookup.bxr(42), 3);
            this.byteToSkipTextBox.Name = StringLookup.bxn(728);
            this.byteToSkipTextBox.Size = new Size(NumberLookup.bxr(170), NumberLookup.bxr(73));
            this.byteToSkipTextBox.TabIndex = NumberLookup.bxr(11);
            this.byteToSkipTextBox.Text = StringLookup.bxn(736);
            this.byteToSkipTextBox.TextAlign = HorizontalAlignment.Center;
            this.byteToSkipTextBox.TextChanged += new System.EventHandler(this.ByteToSkipTextBox_TextChanged);
            this.byteToSkipTextBox.KeyUp += new KeyEventHandler(this.ByteToSkipTextBox_KeyUp);
            //
            // skipByteCheckBox
            //
            this.skipByteCheckBox.AutoSize = true;
            this.skipByteCheckBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(15), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.skipByteCheckBox.Location = new Point(NumberLookup.bxr(42), NumberLookup.bxr(301));
            this.skipByteCheckBox.Name = StringLookup.bxn(743);
            this.skipByteCheckBox.Size = new Size(NumberLookup.bxr(41), NumberLookup.bxr(80));
            this.skipByteCheckBox.TabIndex = NumberLookup.bxr(3);
            this.skipByteCheckBox.Text = StringLookup.bxn(652);
            this.skipByteCheckBox.UseVisualStyleBackColor = true;
            this.skipByteCheckBox.CheckedChanged += new System.EventHandler(this.SkipByteCheckBox_CheckedChanged);
            //
            // nonVolatileMemoryCheckBox
            //
            this.nonVolatileMemoryCheckBox.AutoSize = true;
            this.nonVolatileMemoryCheckBox.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(15), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.nonVolatileMemoryCheckBox.Location = new Point(NumberLookup.bxr(42), NumberLookup.bxr(77));
            this.nonVolatileMemoryCheckBox.Name = StringLookup.bxn(665);
            this.nonVolatileMemoryCheckBox.Size = new Size(NumberLookup.bxr(238), NumberLookup.bxr(80));
            this.nonVolatileMemoryCheckBox.TabIndex = NumberLookup.bxr(11);
            this.nonVolatileMemoryCheckBox.Text = StringLookup.bxn(673);
            this.nonVolatileMemoryCheckBox.UseVisualStyleBackColor = true;
            this.nonVolatileMemoryCheckBox.CheckedChanged += new System.EventHandler(this.NonVolatileMemoryCheckBox_CheckedChanged);
            //
            // removeMemoryMapButton
            //
            this.removeMemoryMapButton.FlatAppearance.BorderSize = 0;
            this.removeMemoryMapButton.FlatStyle = FlatStyle.Flat;
            this.removeMemoryMapButton.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(20), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.removeMemoryMapButton.Image = ((Image)(resources.GetObject(StringLookup.bxn(693))));
            this.removeMemoryMapButton.Location = new Point(NumberLookup.bxr(240), 3);
            this.removeMemoryMapButton.Name = StringLookup.bxn(603);
            this.removeMemoryMapButton.Size = new Size(NumberLookup.bxr(258), NumberLookup.bxr(258));
            this.removeMemoryMapButton.TabIndex = NumberLookup.bxr(9);
            this.removeMemoryMapButton.UseVisualStyleBackColor = true;
            this.removeMemoryMapButton.Click += new System.EventHandler(this.RemoveMemoryMapButton_Click);
            //
            // removeRangeButton
            //
            this.removeRangeButton.FlatAppearance.BorderSize = 0;
            this.removeRangeButton.FlatStyle = FlatStyle.Flat;
            this.removeRangeButton.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(20), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.removeRangeButton.Image = ((Image)(resources.GetObject(StringLookup.bxn(619))));
            this.removeRangeButton.Location = new Point(NumberLookup.bxr(302), 3);
            this.removeRangeButton.Name = StringLookup.bxn(627);
            this.removeRangeButton.Size = new Size(NumberLookup.bxr(258), NumberLookup.bxr(258));
            this.removeRangeButton.TabIndex = NumberLookup.bxr(8);
            this.removeRangeButton.UseVisualStyleBackColor = true;
            this.removeRangeButton.Click += new System.EventHandler(this.RemoveRangeButton_Click);
            //
            // addRangeButton
            //
            this.addRangeButton.FlatAppearance.BorderSize = 0;
            this.addRangeButton.FlatStyle = FlatStyle.Flat;
            this.addRangeButton.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(20), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.addRangeButton.Image = ((Image)(resources.GetObject(StringLookup.bxn(517))));
            this.addRangeButton.Location = new Point(NumberLookup.bxr(303), 3);
            this.addRangeButton.Name = StringLookup.bxn(552);
            this.addRangeButton.Size = new Size(NumberLookup.bxr(258), NumberLookup.bxr(258));
            this.addRangeButton.TabIndex = NumberLookup.bxr(7);
            this.addRangeButton.UseVisualStyleBackColor = true;
            this.addRangeButton.Click += new System.EventHandler(this.AddRangeButton_Click);
            //
            // rangesLabel
            //
            this.rangesLabel.AutoSize = true;
            this.rangesLabel.Location = new Point(NumberLookup.bxr(294), NumberLookup.bxr(42));
            this.rangesLabel.Margin = new Padding(3, 0, 3, 3);
            this.rangesLabel.Name = StringLookup.bxn(569);
            this.rangesLabel.Size = new Size(NumberLookup.bxr(35), NumberLookup.bxr(77));
            this.rangesLabel.TabIndex = NumberLookup.bxr(1);
            this.rangesLabel.Text = StringLookup.bxn(565);
            //
            // memoryMapsLabel
            //
            this.memoryMapsLabel.AutoSize = true;
            this.memoryMapsLabel.Location = new Point(NumberLookup.bxr(75), NumberLookup.bxr(42));
            this.memoryMapsLabel.Name = StringLookup.bxn(3533);
            this.memoryMapsLabel.Size = new Size(NumberLookup.bxr(275), NumberLookup.bxr(77));
            this.memoryMapsLabel.TabIndex = 4;
            this.memoryMapsLabel.Text = StringLookup.bxn(3527);
            //
            // rangesListBox
            //
            this.rangesListBox.Anchor = (AnchorStyles)NumberLookup.bxr(8);
            this.rangesListBox.FormattingEnabled = true;
            this.rangesListBox.IntegralHeight = false;
            this.rangesListBox.ItemHeight = NumberLookup.bxr(77);
            this.rangesListBox.Location = new Point(NumberLookup.bxr(304), NumberLookup.bxr(87));
            this.rangesListBox.Name = StringLookup.bxn(3549);
            this.rangesListBox.Size = new Size(NumberLookup.bxr(88), NumberLookup.bxr(277));
            this.rangesListBox.TabIndex = 3;
            this.rangesListBox.DoubleClick += new System.EventHandler(this.RangesListBox_DoubleClick);
            //
            // addMemoryMapButton
            //
            this.addMemoryMapButton.FlatAppearance.BorderSize = 0;
            this.addMemoryMapButton.FlatStyle = FlatStyle.Flat;
            this.addMemoryMapButton.Font = new Font(StringLookup.bxn(16852), NumberLookup.bxt(20), FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.addMemoryMapButton.Image = ((Image)(resources.GetObject(StringLookup.bxn(3563))));
            this.addMemoryMapButton.Location = new Point(NumberLookup.bxr(186), 3);
            this.addMemoryMapButton.Name = StringLookup.bxn(3580);
            this.addMemoryMapButton.Size = new Size(NumberLookup.bxr(258), NumberLookup.bxr(258));
            this.addMemoryMapButton.TabIndex = 2;
            this.addMemoryMapButton.UseVisualStyleBackColor = true;
            this.addMemoryMapButton.Click += new System.EventHandler(this.AddMemoryMapButton_Click);
            //
            // memoryMapsListBox
            //
            this.memoryMapsListBox.Anchor = (AnchorStyles)NumberLookup.bxr(8);
            this.memoryMapsListBox.FormattingEnabled = true;
            this.memoryMapsListBox.IntegralHeight = false;
            this.memoryMapsListBox.ItemHeight = NumberLookup.bxr(77);
            this.memoryMapsListBox.Location = new Point(NumberLookup.bxr(56), NumberLookup.bxr(87));
            this.memoryMapsListBox.Name = StringLookup.bxn(3467);
            this.memoryMapsListBox.Size = new Size(NumberLookup.bxr(299), NumberLookup.bxr(305));
            this.memoryMapsListBox.TabIndex = 0;
            this.memoryMapsListBox.SelectedIndexChanged += new System.EventHandler(this.MemoryMapsListBox_SelectedIndexChanged);
            this.memoryMapsListBox.DoubleClick += new System.EventHandler(this.MemoryMapsListBox_DoubleClick);
            //
            // SettingsForm
            //
            this.AutoScaleDimensions = new SizeF(NumberLookup.bxt(12), NumberLookup.bxt(13));
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new Size(NumberLookup.bxr(306), NumberLookup.bxr(165));
            this.Controls.Add(this.tabControl);
            this.Controls.Add(this.buttonTableLayoutPanel);
            this.FormBorderStyle = (System.Windows.Forms.FormBorderStyle)NumberLookup.bxr(1);
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = StringLookup.bxn(3463);
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.Text = StringLookup.bxn(3474);
            this.Load += new System.EventHandler(this.SettingsForm_Load);
            this.KeyUp += new KeyEventHandler(this.SettingsForm_KeyUp);
            ((System.ComponentModel.ISupportInitialize)(this.maxBaudRateNumericUpDown)).EndInit();
            this.buttonTableLayoutPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.writeBufferNumericUpDown)).EndInit();
            this.tabControl.ResumeLayout(false);
            this.generalTabPage.ResumeLayout(false);
            this.generalTabPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.revisionNumericUpDown)).EndInit();
            this.workerGroupBox.ResumeLayout(false);
            this.workerGroupBox.PerformLayout();
            this.checksumGroupBox.ResumeLayout(false);
            this.checksumGroupBox.PerformLayout();
            this.mainModuleTabPage.ResumeLayout(false);
            this.mainModuleTabPage.PerformLayout();
            this.communicationTabPage.ResumeLayout(false);
            this.communicationTabPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.readBufferNumericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.firmwareVersionLengthNumericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.readMultiBufferNumericUpDown)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.maxSerialReadErrorsNumericUpDown)).EndInit();
            this.ccpTabPage.ResumeLayout(false);
            this.ccpTabPage.PerformLayout();
            this.ccpGroupBox.ResumeLayout(false);
            this.ccpGroupBox.PerformLayout();
            this.memoryTabPage.ResumeLayout(false);
            this.memoryTabPage.PerformLayout();
            this.memoryMapGroupBox.ResumeLayout(false);
            this.memoryMapGroupBox.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion

        #endregion
    }
}
