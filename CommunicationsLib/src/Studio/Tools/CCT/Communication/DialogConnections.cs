/*
 * Edits one communication scheme in a modal form. Serial, modem, Ethernet and transaction-timing
 * fields are loaded from a ConnectionParameters object by SetupMembersFromConnection and written
 * back by GetConnectionFromMembers. The constructor fills the COM port list, localizes the texts,
 * applies the scheme's Type* flags to visibility and editability through PrepareComponents, and
 * then loads the values. That order matters because each step selects from lists or reads state
 * that an earlier step built. Picking another scheme in the schema combo fetches it from
 * ConnectionManager and repeats the prepare-and-load pass; mInitializationState suppresses this
 * while the constructor runs. Framing, parity, data bits and stop bits keep each other in step
 * through their SelectedIndexChanged handlers, the two RTS boxes share mOldActivateRTSState, and
 * key, mouse, text, leave and closing handlers keep the numeric boxes to digits and in range.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using UserCurveTool.Languages;
using CCTSettingsLib;

namespace Studio.Tools.CCT.Communication
{
    /// <summary>
    /// Dialog that edits one ConnectionParametersAsSettings scheme. The Type* flags of the scheme
    /// decide which fields are visible and editable. Values go in through
    /// SetupMembersFromConnection and come out through GetConnectionFromMembers.
    /// </summary>
    public class DialogConnections : Form, Studio.Tools.CCT.Interface.IView
    {
        #region Variables
        /// <summary>
        /// The scheme being edited. Its Type* flags drive field visibility. It is replaced when
        /// another scheme is picked.
        /// </summary>
        private ConnectionParametersAsSettings mDefaultConn = null;

        /// <summary>
        /// Must match the designer MaxLength of boxConnectionName (25). CheckName truncates to this
        /// value.
        /// </summary>
        public const int boxConnectionNameLength = 25;
        /// <summary>
        /// Written into the fixed-port box at construction. SetupMembersFromConnection then
        /// replaces it with the connection's own port.
        /// </summary>
        public const int FixedPortNumber = 49152;

        /// <summary>
        /// Container the designer creates for non-control components; errorProvider is built with
        /// it, and Dispose releases it when the form is disposed.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button buttonConfigure;
        private System.Windows.Forms.Button buttonModems;
        private System.Windows.Forms.ComboBox boxConnectTo;
        private System.Windows.Forms.ComboBox boxLineAddress;
        private System.Windows.Forms.ComboBox boxConnectUsing;
        private System.Windows.Forms.Label labelConnectTo;
        private System.Windows.Forms.Label labelLineAddress;
        /// <summary>
        /// Shows the marks set by IsDataValidate and CheckName next to the offending box. The
        /// designer makes it blink always and ties it to this form as its container.
        /// </summary>
        private System.Windows.Forms.ErrorProvider errorProvider;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel;
        private System.Windows.Forms.TabControl tabControl;
        private System.Windows.Forms.TabPage tabPageSerial;
        private System.Windows.Forms.TextBox boxPassword;
        private System.Windows.Forms.GroupBox groupBoxMainSettings;
        private System.Windows.Forms.ComboBox boxComPort;
        /// <summary>
        /// Serial relay address box with a 1 to 254 range from the designer. RelayAddress reads
        /// only this box, and boxRelayAddressEth copies every change into it.
        /// </summary>
        private System.Windows.Forms.NumericUpDown boxRelayAddress;
        private System.Windows.Forms.ComboBox boxBaudRate;
        private System.Windows.Forms.Label labelComPort;
        private System.Windows.Forms.Label labelRelayAddress;
        private System.Windows.Forms.Label labelBaudRate;
        private System.Windows.Forms.Label labelPassword;
        private System.Windows.Forms.Label labelConnectionName;
        private System.Windows.Forms.TextBox boxConnectionName;
        private System.Windows.Forms.GroupBox groupBoxFraming;
        private System.Windows.Forms.ComboBox boxStopBits;
        private System.Windows.Forms.ComboBox boxDataBits;
        private System.Windows.Forms.ComboBox boxParity;
        private System.Windows.Forms.Label labelStopBits;
        private System.Windows.Forms.Label labelDataBits;
        private System.Windows.Forms.Label labelParity;
        private System.Windows.Forms.TabPage tabPageTransactionValues;
        private System.Windows.Forms.Label labelBusyHoldoffTime;
        private System.Windows.Forms.TextBox boxGlobalTransmitTime;
        private System.Windows.Forms.Label labelBusyCount;
        private System.Windows.Forms.Label labelGlobalTransmitTime;
        private System.Windows.Forms.TextBox boxTransmitDelay;
        private System.Windows.Forms.TextBox boxBusyHoldoffTime;
        private System.Windows.Forms.TextBox boxTryCount;
        private System.Windows.Forms.Label labelTransmitDelay;
        private System.Windows.Forms.TextBox boxBusyCount;
        private System.Windows.Forms.TextBox boxResponseTime;
        private System.Windows.Forms.Label labelResetResponseTime;
        private System.Windows.Forms.Label labelTryCount;
        private System.Windows.Forms.TextBox boxResetResponseTime;
        private System.Windows.Forms.Label labelResponseTime;
        private System.Windows.Forms.Panel panelButtons;
        private System.Windows.Forms.Button buttonHelp;
        private System.Windows.Forms.Panel panelHints;
        private System.Windows.Forms.Label labelHint1;
        private System.Windows.Forms.TabPage tabPageModem;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel2;
        private System.Windows.Forms.Label labelConnectUsing;
        private System.Windows.Forms.ComboBox comboBoxConnectUsing;
        private System.Windows.Forms.Label labelPhoneNumber;
        private System.Windows.Forms.TextBox textBoxPhoneNumber;
        private System.Windows.Forms.TabPage tabPageEthernet;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel3;
        /// <summary>
        /// Decides two things: whether EthernetPort returns the typed fixed port or mPortNumberTmp,
        /// and, through UpdateIPControls, whether mFixedPort can be edited.
        /// </summary>
        private System.Windows.Forms.CheckBox mCBFixedPort;
        /// <summary>
        /// Fixed incoming port text, MaxLength 6 in the designer and disabled until its checkbox
        /// allows it. Its KeyPress and TextChanged handlers keep it to a positive number with no
        /// leading zero.
        /// </summary>
        private System.Windows.Forms.TextBox mFixedPort;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel4;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel5;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel6;
        /// <summary>
        /// OnFormClosing scans the direct TextBox children of this panel for empty text. A
        /// transaction box moved out of this panel is no longer part of that check.
        /// </summary>
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel8;
        private System.Windows.Forms.CheckBox checkRTS;
        private System.Windows.Forms.CheckBox checkDTR;
        private System.Windows.Forms.Label labelFraming;
        /// <summary>
        /// Starts with only the items 10 and 11; the Framing setter appends the discrete item on
        /// first use, and the other framing handlers test the item count to see whether it is there
        /// yet.
        /// </summary>
        private System.Windows.Forms.ComboBox boxFraming;
        private System.Windows.Forms.CheckBox checkRTSOnSend;
        private System.Windows.Forms.Label mLblIPAddress;
        private MyControlLib.IPAddressControl mIPAddress;
        private System.Windows.Forms.CheckBox mCBDeviceAttached;
        /// <summary>
        /// Holds the strings "1" to "254" once PrepareComponents has run with a scheme; before that
        /// it has no items.
        /// </summary>
        private System.Windows.Forms.ComboBox mBayAddress;
        private System.Windows.Forms.Label mLblBayAddress;
        private System.Windows.Forms.Label mLblFixedPort;
        /// <summary>
        /// Ethernet copy of the relay address, with the same 1 to 254 range. Its ValueChanged
        /// handler pushes each change into boxRelayAddress.
        /// </summary>
        private System.Windows.Forms.NumericUpDown boxRelayAddressEth;
        private System.Windows.Forms.Label labelRelayAddressEth;
        /// <summary>
        /// Each item's index equals its ConnectionType value, because ChangeLanguage inserts it at
        /// that index. The schema handler casts the selected index back to the type.
        /// </summary>
        private System.Windows.Forms.ComboBox comboBox_Schemas;
        private System.Windows.Forms.Button button_ResetSchemaParameters;
        private System.Windows.Forms.GroupBox groupBox_Schemas;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel_GroupBoxSchemas;
        private int mDeviceType = -1;
        /// <summary>
        /// Set by OnKeyDown for a Ctrl+V with non-digit clipboard text, and consumed by the next
        /// OnNumberKeyPressed.
        /// </summary>
        private bool mKeyValid = true;
        /// <summary>
        /// Set only while textBoxFixedPort_TextChanged clears the box itself.
        /// </summary>
        private bool mStopPerformeFixedPort = false;
        /// <summary>
        /// The Ethernet port returned when no fixed incoming port is used.
        /// </summary>
        private int mPortNumberTmp = 2000;
        /// <summary>
        /// When true, every field is shown and enabled, whatever the scheme flags say.
        /// </summary>
        private bool mShowAll = false;
        /// <summary>
        /// Text the transaction boxes revert to when a non-digit appears. It is empty until
        /// OnMouseDown sets it on a right-click.
        /// </summary>
        private string backUpText = string.Empty;
        /// <summary>
        /// Holds the RTS choice while checkRTS is disabled, so ActivateRTS still reports it.
        /// Unticking RTS-on-send restores it.
        /// </summary>
        private bool mOldActivateRTSState = false;
        #endregion

        #region Properties
        /// <summary>
        /// Plain pass-through to boxConnectionName. Setting it raises TextChanged, which runs
        /// CheckName, so a value over 25 characters is cut to 25 in the box and the too-long mark
        /// is shown.
        /// </summary>
        public string ConnectionName
        {
            get
            {
                return boxConnectionName.Text;
            }
            set
            {
                boxConnectionName.Text = value;
            }

		}
		/// <summary>
		/// Upper-cased both when stored and when read back. A null value leaves the box unchanged.
		/// Input is limited to letters by OnPasswordKeyPressed.
		/// </summary>
		public string Password
		{
			get
			{
				return boxPassword.Text.ToUpper();
			}
			set
			{
				if (value != null)
				{
					boxPassword.Text = value.ToUpper();
				}
			}
		}
        /// <summary>
        /// Only a port in the list is accepted; any other value leaves the selection as it was. The
        /// list is the machine's ports from SerialPort.GetPortNames.
        /// </summary>
        public string COMPort
        {
            // With the DropDownList style this is the selected item's text, or empty text when
            // nothing is selected.
            get
            {
                return boxComPort.Text;
            }
            set
            {
                // Compares the item text exactly and with case, so "com1" does not match "COM1". A
                // null value matches no item and leaves the selection alone.
                foreach (object item in boxComPort.Items)
                {
                    if (item.ToString().Equals(value))
                    {
                        boxComPort.Text = value;
                    }
                    
                }
            }
        }
        /// <summary>
        /// The setter selects the rate only when it appears in the list; otherwise the previous
        /// rate stays.
        /// </summary>
        public int BaudRate
        {
            // Parses the selected text with Convert.ToInt32. With no rate selected the text is
            // empty and the conversion throws FormatException.
            get
            {
                return Convert.ToInt32(boxBaudRate.Text);
            }
            set
            {
                // Compares decimal text: 9600 becomes "9600" and matches the designer item of that
                // text. A rate such as 14400 has no item and changes nothing.
                foreach (object item in boxBaudRate.Items)
                {
                    if (item.ToString().Equals(value.ToString()))
                    {
                        boxBaudRate.Text = value.ToString();
                    }
                    
                }
                
            }
        }
        /// <summary>
        /// Maps the framing index to a value and back: index 0 is 10, index 1 is 11, and
        /// "&lt;discrete&gt;" or no selection is 0. For example, Framing = 11 selects index 1, and
        /// Framing = 0 or 9 selects "&lt;discrete&gt;".
        /// </summary>
        public int Framing
        {
            get
            {
                switch (boxFraming.SelectedIndex)
                {
                    case 0:
                        return 10;
                    case 1:
                        return 11;
                    default:
                        // Covers both index 2, the discrete item, and -1, meaning no selection;
                        // either way the value 0 tells the caller that parity, data bits and stop
                        // bits carry the real setting.
                        return 0;
                }
            }
            set
            {
                // The "<discrete>" item is added only here, the first time a value is set, and
                // never twice. Until then the parity, data bits and stop bits handlers see only
                // two items and leave framing alone.
                if (boxFraming.Items.Count < 3)
                {
                    boxFraming.Items.Add("<discrete>");
                }
                switch (value)
                {
                    case 10:
                        boxFraming.SelectedIndex = 0;
                        break;
                    case 11:
                        boxFraming.SelectedIndex = 1;
                        break;
                    default:
                        // Any value other than 10 or 11, such as 0 or 9, selects the discrete
                        // item. boxFraming_SelectedIndexChanged then applies no preset and leaves
                        // the other three boxes as loaded.
                        boxFraming.SelectedIndex = 2;
                        break;
                }
            }
        }
        /// <summary>
        /// Returns false for a null box without touching the errorProvider. Empty text sets the
        /// "cannot be empty" error, and other text clears it.
        /// </summary>
        public bool IsDataValidate(TextBox dataBox)
        {
            if (dataBox == null)
                return false;
            if (string.IsNullOrEmpty(dataBox.Text))
            {
                // The message comes from LanguageResources at the time of the call, so it follows
                // the current language.
                errorProvider.SetError(dataBox, LanguageResources.GetString("ThisFieldCannotBeEmpty"));
                return false;
            }
            else
            {
                errorProvider.SetError(dataBox, string.Empty);
                return true;
            }
        }
        /// <summary>
        /// While checkRTS is disabled, the box shows unticked, so the remembered state is returned
        /// instead. The setter updates both the box and the remembered state.
        /// </summary>
        public bool ActivateRTS
        {
            get
            {
                if (checkRTS.Enabled)
                    return checkRTS.Checked;
                else
                    return mOldActivateRTSState;
            }
            set
            {
                checkRTS.Checked = value;
                mOldActivateRTSState = value;
            }
        }
        /// <summary>
        /// Plain read of the box. Setting it also runs UpdateActivateRTSSignals, which locks or
        /// unlocks checkRTS to match.
        /// </summary>
        public bool ActivateRTSOnSend
        {
            get
            {
                return checkRTSOnSend.Checked;
            }
            set
            {
                checkRTSOnSend.Checked = value;
                // Runs the RTS lock even when Checked did not change, because CheckedChanged, and
                // so checkRTSOnSend_CheckedChanged, fires only when the value actually changes.
                UpdateActivateRTSSignals();
            }
        }
        /// <summary>
        /// Plain checkbox state with no link to the RTS boxes or to the scheme flags.
        /// </summary>
        public bool ActivateDTR
        {
            get
            {
                return checkDTR.Checked;
            }
            set
            {
                checkDTR.Checked = value;
            }
        }
        /// <summary>
        /// The index is the parity value: 0 None, 1 Odd, 2 Even. The framing presets rely on this
        /// order.
        /// </summary>
        public int Parity
        {
            get
            {
                return boxParity.SelectedIndex;
            }
            set
            {
                // The value is used as the index: -1 clears the selection, and a value above 2
                // makes the ComboBox throw ArgumentOutOfRangeException. A change raises
                // boxParity_SelectedIndexChanged, which may switch framing to discrete.
                boxParity.SelectedIndex = value;
            }

        }
        /// <summary>
        /// Index 0 is 7 bits and index 1 is 8 bits. No selection reads as 8.
        /// </summary>
        public int DataBits
        {
            get
            {
                // For example index 0 gives 7 and index 1 gives 8, following the item order that
                // ReinitDataBitsBox builds.
                if (boxDataBits.SelectedItem != null)
                    return boxDataBits.SelectedIndex + 7;
                else
                    return 8;

            }
            // Matches the text "<n> <Bits>" against items that ReinitDataBitsBox builds from the
            // "Bits" resource. With no match, the selection is left as it was.
            set
            {
                // For example 7 builds "7 " plus the Bits resource text, which equals item 0 as
                // ReinitDataBitsBox builds it. A language change between building and matching
                // would make the texts differ.
                string str = value.ToString() + " " + LanguageResources.GetString("Bits");
                foreach (object item in boxDataBits.Items)
                {
                    if (item.ToString().Equals(str))
                    {
                        // A change raises boxDataBits_SelectedIndexChanged, which may switch
                        // framing to discrete.
                        boxDataBits.SelectedItem = str;
                    }
                }
            }
        }
        /// <summary>
        /// Index 0 is 1 stop bit and index 1 is 2. No selection reads as 1.
        /// </summary>
        public int StopBits
        {
            get
            {
                // For example index 1 gives 2 stop bits.
                if (boxStopBits.SelectedItem != null)
                    return boxStopBits.SelectedIndex + 1;
                else
                    return 1;
            }
            // Tries the singular "<n> <Bit>" form first, then the plural. The items come from the
            // "Bit" and "Bits" resources; with no match, the selection is unchanged.
            set
            {
                // For example 1 builds "1 " plus the Bit resource text, which equals item 0 as
                // ReinitStopBitsBox builds it.
                string str = value.ToString() + " " + LanguageResources.GetString("Bit");
                foreach (object item in boxStopBits.Items)
                {
                    if (item.ToString().Equals(str))
                    {
                        boxStopBits.SelectedItem = str;
                        // Returns at the first match so the plural pass below cannot select a
                        // second item.
                        return;
                    } 
                }
                str = value.ToString() + " " + LanguageResources.GetString("Bits");
                foreach (object item in boxStopBits.Items)
                {
                    if (item.ToString().Equals(str))
                    {
                        boxStopBits.SelectedItem = str;
                    }
                }
            }
        }
        /// <summary>
        /// Values outside the box range (1 to 254 from the designer) fall back to the minimum. For
        /// example, 0 or 300 becomes 1. The Ethernet copy is set to the same value. Reads always
        /// come from the serial box.
        /// </summary>
        public int RelayAddress
        {
            get
            {
                // Cast from the decimal Value; the designer range keeps it between 1 and 254.
                return (int)boxRelayAddress.Value;
            }
            set
            {
                if ((value <= boxRelayAddress.Maximum) &&
                    (value >= boxRelayAddress.Minimum))
                {
                    boxRelayAddress.Value = (decimal)value;
                }
                else
                {
                    boxRelayAddress.Value = boxRelayAddress.Minimum;
                }
                // Setting the Ethernet box raises its ValueChanged handler, which writes the same
                // value back into the serial box, so the pair stays equal without looping.
                boxRelayAddressEth.Value = boxRelayAddress.Value;
            }
        }
        /// <summary>
        /// Same match-or-keep rule as COMPort. The designer gives boxConnectUsing no items, so the
        /// setter changes nothing unless items are added elsewhere.
        /// </summary>
        public string ConnectUsing
        {
            get
            {
                return boxConnectUsing.Text;
            }
            set
            {
                foreach (object item in boxConnectUsing.Items)
                {
                    if (item.ToString().Equals(value))
                    {
                        boxConnectUsing.Text = value;
                    }
                    
                }
            }
        }
        /// <summary>
        /// Same match-or-keep rule; boxLineAddress also gets no items from the designer.
        /// </summary>
        public string LineAddress
        {
            get
            {
                return boxLineAddress.Text;
            }
            set
            {
                foreach (object item in boxLineAddress.Items)
                {
                    if (item.ToString().Equals(value))
                    {
                        boxLineAddress.Text = value;
                    }
                }
            }
        }
        /// <summary>
        /// Same match-or-keep rule; boxConnectTo also gets no items from the designer.
        /// </summary>
        public string ConnectTo
        {
            get
            {
                return boxConnectTo.Text;
            }
            set
            {
                foreach (object item in boxConnectTo.Items)
                {
                    if (item.ToString().Equals(value))
                    {
                        boxConnectTo.Text = value;
                    }
                }
            }
        }
        /// <summary>
        /// The transaction value getters parse the box text with Convert.ToInt32. Empty text makes
        /// it throw FormatException, which is why OnFormClosing refuses OK while any of these boxes
        /// is empty. The boxes accept digits only, at most 5, and are capped at 65535 on leave.
        /// </summary>
        public int BusyHoldoffTime
        {
            get
            {
                return Convert.ToInt32(boxBusyHoldoffTime.Text);
            }
            set
            {
                // Writing the text raises TextChanged and so boxesTransactionValues_TextChanged. A
                // negative value brings a '-' that this handler replaces with backUpText.
                boxBusyHoldoffTime.Text = value.ToString();
            }
        }
        public int BusyCount
        {
            get
            {
                return Convert.ToInt32(boxBusyCount.Text);
            }
            set
            {
                boxBusyCount.Text = value.ToString();
            }
        }
        public int ResetResponseTime
        {
            get
            {
                return Convert.ToInt32(boxResetResponseTime.Text);
            }
            set
            {
                boxResetResponseTime.Text = value.ToString();
            }
        }
        public int ResponseTime
        {
            get
            {
                return Convert.ToInt32(boxResponseTime.Text);
            }
            set
            {
                boxResponseTime.Text = value.ToString();
            }
        }
        public int TryCount
        {
            get
            {
                return Convert.ToInt32(boxTryCount.Text);
            }
            set
            {
                boxTryCount.Text = value.ToString();
            }
        }
        public int TransmitDelay
        {
            get
            {
                return Convert.ToInt32(boxTransmitDelay.Text);
            }
            set
            {
                boxTransmitDelay.Text = value.ToString();
            }
        }
        public int GlobalTransmitTime
        {
            get
            {
                return Convert.ToInt32(boxGlobalTransmitTime.Text);
            }
            set
            {
                boxGlobalTransmitTime.Text = value.ToString();
            }
        }
        public bool UseFixedIncomingTCPPort
        {
            get
            {
                // Setting it raises CheckedChanged when the value changes, which runs
                // UpdateIPControls to enable or disable mFixedPort and its label.
                return mCBFixedPort.Checked;
            }
            set
            {
                this.mCBFixedPort.Checked = value;
            }
        }
        /// <summary>
        /// An empty box reads as 0. The box is emptied when its value is 0.
        /// </summary>
        public int FixedIncomingTCPPort
        {
            get
            {
                // Tests the length first because Convert.ToInt32 would throw FormatException on
                // empty text.
                if (mFixedPort.TextLength > 0)
                    return Convert.ToInt32((mFixedPort.Text));
                else
                    return 0;
            }
            set
            {
                // A zero or negative value fails the port > 0 test in textBoxFixedPort_TextChanged
                // and leaves the box empty, so reading it back gives 0.
                this.mFixedPort.Text = value.ToString();
            }
        }
        public bool DeviceAttachedToBayUnit
        {
            get
            {
                // Setting it raises CheckedChanged when the value changes, which relabels the IP
                // field and enables or disables the bay combo through UpdateIPControls.
                return this.mCBDeviceAttached.Checked;
            }
            set
            {
                this.mCBDeviceAttached.Checked = value;
            }
        }
        /// <summary>
        /// Reading has a side effect: with nothing selected, the first item (1) is selected. The
        /// result is 0 whenever the device is not attached to a bay unit, whatever is selected.
        /// </summary>
        public int BayAddress
        {
            get
            {
                if (mBayAddress.SelectedItem == null)
                {
                    mBayAddress.SelectedIndex = 0;
                }
                if (!this.mCBDeviceAttached.Checked)
                    return 0;
                else
                    return Convert.ToInt32(mBayAddress.SelectedItem);
            }
            set
            {
                // Values outside 1 to 254 are ignored. A value in range with no matching item
                // selects the first item.
                if ((value >= 1) && (value < 255))
                {
                    // Selection is by string equality with the items built in PrepareComponents,
                    // so 12 selects "12".
                    mBayAddress.SelectedItem = value.ToString();
                    if (mBayAddress.SelectedItem == null)
                    {
                        mBayAddress.SelectedIndex = 0;
                    }
                }
            }
        }
        public string IPAddress
        {
            get
            {
                // Returns whatever text the control holds; no address format check is made here.
                return mIPAddress.Text;
            }
            set
            {
                if ((value == null) || (value.Trim().Length == 0))
                {
                    mIPAddress.Text = "0.0.0.0";
                    return;
                }
                mIPAddress.Text = value;
            }
        }
        /// <summary>
        /// The page objects stay referenced by their fields after SetTabsVisibility clears them
        /// from the tab control; these getters hand them back so they can be added again.
        /// </summary>
        public TabPage SerialPage
        {
            get { return this.tabPageSerial; }
        }
		public TabPage ModemPage
		{
			get { return this.tabPageModem; }
		}
		public TabPage EthernetPage
		{
			get { return this.tabPageEthernet; }
		}
		public TabPage TransactionValuesPage
		{
			get { return this.tabPageTransactionValues; }
		}
        /// <summary>
        /// Uses the fixed port text while the fixed-port box is ticked, otherwise the stored
        /// fallback (2000 until set).
        /// </summary>
        public int EthernetPort
        {
            get
            {
                // With the box ticked but empty, Convert.ToInt32 throws FormatException.
                if (mCBFixedPort.Checked)
                    return Convert.ToInt32(mFixedPort.Text);
                else
                    return mPortNumberTmp;

            }
            set
            {
                // Stores the port returned while the fixed-port box is unticked.
                if (value <= int.MaxValue)
                    mPortNumberTmp = value;
            }


        }
        /// <summary>
        /// Follows mDefaultConn, so the answer changes when another scheme is picked in the schema
        /// combo.
        /// </summary>
        public ConnectionParametersAsSettings.ConnectionType ConnectionType
        {
            get
            {
                return this.mDefaultConn.Type;
            }
        }
        
        #endregion

        #region CTor
        /// <summary>
        /// connParams may be null, as the parameterless overload passes. Then PrepareComponents and
        /// SetupMembersFromConnection return at once, the bay list stays empty, and no schema item
        /// is selected.
        /// </summary>
        public DialogConnections(ConnectionParametersAsSettings connParams, int deviceType, bool showAll)
        {
            // The flag stays true until the end of the constructor. Selecting the scheme item
            // below then does not trigger comboBox_Schemas_SelectedIndexChanged, which would
            // reload the scheme from ConnectionManager over connParams.
            mInitializationState = true;
            mDeviceType = deviceType;
            // Must be set before PrepareComponents and UpdateActivateRTSSignals read it below.
            mShowAll = showAll;

            // Creates the controls and wires their handlers; every later step in the constructor
            // relies on it.
            InitializeComponent();
            // Replaces the designer's English parity, data bits and stop bits items with localized
            // ones; ChangeLanguage repeats the same rebuild a few lines later.
            InitializeComponentEx();
            // Must be set before ChangeLanguage and PrepareComponents, because UpdateIPControls
            // and PrepareComponents return early while it is null.
            mDefaultConn = connParams;
            boxComPort.Items.Clear();
            // The system's port names replace the designer's placeholder items, sorted with
            // ComComparer.
            string[] ports = System.IO.Ports.SerialPort.GetPortNames();
            IComparer myComparer = new ComComparer();
            Array.Sort(ports, myComparer);
            boxComPort.Items.AddRange(ports);
            // ChangeLanguage rebuilds the schema list and clears the parity, data bits and stop
            // bits items. It must run before the values are loaded below and before the scheme
            // item is selected.
            ChangeLanguage(LanguageResources.Manager);
            // Placeholder port text, shown when no scheme is given; SetupMembersFromConnection
            // replaces it with the scheme's own port.
            mFixedPort.Text = FixedPortNumber.ToString();
            // PrepareComponents fills the bay address list (1 to 254) and sets visibility from the
            // scheme flags. It must run before SetupMembersFromConnection, because the BayAddress
            // setter selects from that list.
            PrepareComponents();
            SetupMembersFromConnection(connParams);
            // The schema item index equals (int)ConnectionType, because ChangeLanguage inserts
            // each item at that index. The guard skips the selection without a scheme or when a
            // type has no item.
            if (connParams != null && comboBox_Schemas.Items.Count > (int)connParams.Type)
                comboBox_Schemas.SelectedItem = comboBox_Schemas.Items[(int)connParams.Type];
            // From here on a pick in the schema combo fetches that scheme from ConnectionManager
            // and replaces the dialog's values.
            mInitializationState = false;
        }

        /// <summary>
        /// Rebuilds the three framing-related lists, which clears their selections.
        /// </summary>
        private void InitializeComponentEx()
        {
            ReinitParityBox();
            ReinitDataBitsBox();
            ReinitStopBitsBox();
        }

        /// <summary>
        /// Builds the form with no scheme, device type -1 and the scheme flags honoured; most of
        /// the setup then returns early for lack of a scheme.
        /// </summary>
        public DialogConnections() : this(null, -1, false)
        {
        }
        
        #endregion

        #region TabPages Visibility

        /// <summary>
        /// Show or hide tab pages correspond to connection interface.
        /// </summary>
        /// <param name="conn"></param>
        public void SetTabsVisibility(ConnectionParameters conn)
        {
            // A null connection leaves the current pages as they are.
            if (conn == null)
                return;
            this.SetTabsVisibility(conn.PortType);
        }
        /// <summary>
        /// Show or hide tab pages correspond to connection interface.
        /// </summary>
        public void SetTabsVisibility(PortTypeEnum portType)
        {
            // Casts to int so that the int overload holds the one mapping from port type to pages.
            this.SetTabsVisibility((int)portType);
        }
        /// <summary>
        /// Show or hide tab pages correspond to connection interface.
        /// </summary>
        public void SetTabsVisibility(int portType)
        {
            bool enableSerial = false;
            bool enableModem = false;
            bool enableEthernet = false;
            bool enableTransaction = false;

            // The transaction page is shown for every port type. Network types add the Ethernet
            // page, the serial types add the serial page, and automatic phone adds the modem page.
            // Any other value shows serial, Ethernet and transaction together, but never the modem
            // page.
            switch (portType)
            {
                case ((int)PortTypeEnum.VPN):
                case ((int)PortTypeEnum.LIP):
                case ((int)PortTypeEnum.IPv4):
                    enableTransaction = true;
                    enableEthernet = true;
                    break;
                case ((int)PortTypeEnum.RS232_Front_Port):
                case ((int)PortTypeEnum.RS232_LIU_Port):
                case ((int)PortTypeEnum.RS232_OS2_block):
                case ((int)PortTypeEnum.RS232):
                    enableSerial = true;
                    enableTransaction = true;
                    break;
                case ((int)PortTypeEnum.AUTO_Phone_Connection):
                    enableTransaction = true;
                    enableModem = true;
                    break;
                default:
                    enableSerial = true;
                    enableTransaction = true;
                    enableEthernet = true;
                    break;
            }

            // Finds the tab control by position and name. It must stay the "tabControl" child of
            // the form's first control (tableLayoutPanel), or the cast yields null.
            TabControl tabControl = this.Controls[0].Controls["tabControl"] as TabControl;
            // Clearing only detaches the pages. The page objects live on in their fields, so they
            // can be added again.
            tabControl.TabPages.Clear();

            // Pages are added back in a fixed order, serial, modem, Ethernet, transaction, which
            // differs from the designer's serial, transaction, modem, Ethernet.
            if (enableSerial)
                tabControl.TabPages.Add(SerialPage);
            if (enableModem)
                tabControl.TabPages.Add(ModemPage);
            if (enableEthernet)
                tabControl.TabPages.Add(EthernetPage);
            if (enableTransaction)
                tabControl.TabPages.Add(TransactionValuesPage);
        }
        #endregion
        #region Update components from ConnParams

        /// <summary>
        /// Does nothing while no scheme is set. In that case the bay address list also stays empty.
        /// With mShowAll, every field is shown and enabled. Otherwise visibility is tested with
        /// TestOrConnectionParameterType and editability of the serial and transaction fields with
        /// TestConnectionParameterType. The Ethernet fields use TestOrConnectionParameterType for
        /// both.
        /// </summary>
        void PrepareComponents()
        {
            if (mDefaultConn == null)
                return;

            // In this branch every flag is ignored; the bay and fixed-port fields are still
            // narrowed afterwards by UpdateIPControls.
            if (mShowAll)
            {
                boxRelayAddress.Visible = true;
                boxRelayAddressEth.Visible = true;
                labelRelayAddress.Visible = true;
                labelRelayAddressEth.Visible = true;
                boxRelayAddress.Enabled = true;
                boxRelayAddressEth.Enabled = true;
                labelRelayAddress.Enabled = true;
                labelRelayAddressEth.Enabled = true;

                boxComPort.Visible = true;
                labelComPort.Visible = true;
                boxComPort.Enabled = true;
                labelComPort.Enabled = true;

                boxBaudRate.Visible = true;
                labelBaudRate.Visible = true;
                boxBaudRate.Enabled = true;
                labelBaudRate.Enabled = true;

                labelFraming.Visible = true;
                boxFraming.Visible = true;
                labelFraming.Enabled = true;
                boxFraming.Enabled = true;

                labelBusyHoldoffTime.Visible = true;
                boxBusyHoldoffTime.Visible = true;
                labelBusyHoldoffTime.Enabled = true;
                boxBusyHoldoffTime.Enabled = true;

                labelBusyCount.Visible = true;
                boxBusyCount.Visible = true;
                labelBusyCount.Enabled = true;
                boxBusyCount.Enabled = true;

                labelResetResponseTime.Visible = true;
                boxResetResponseTime.Visible = true;
                labelResetResponseTime.Enabled = true;
                boxResetResponseTime.Enabled = true;

                boxResponseTime.Visible = true;
                labelResponseTime.Visible = true;
                boxResponseTime.Enabled = true;
                labelResponseTime.Enabled = true;

                boxTryCount.Visible = true;
                labelTryCount.Visible = true;
                boxTryCount.Enabled = true;
                labelTryCount.Enabled = true;

                labelTransmitDelay.Visible = true;
                boxTransmitDelay.Visible = true;
                labelTransmitDelay.Enabled = true;
                boxTransmitDelay.Enabled = true;

                boxGlobalTransmitTime.Visible = true;
                labelGlobalTransmitTime.Visible = true;
                boxGlobalTransmitTime.Enabled = true;
                labelGlobalTransmitTime.Enabled = true;

                boxParity.Visible = true;
                labelParity.Visible = true;
                boxParity.Enabled = true;
                labelParity.Enabled = true;

                checkRTS.Visible = true;
                checkRTSOnSend.Visible = true;
                checkDTR.Visible = true;
                checkRTS.Enabled = true;
                checkRTSOnSend.Enabled = true;
                checkDTR.Enabled = true;

                boxStopBits.Visible = true;
                labelStopBits.Visible = true;
                boxStopBits.Enabled = true;
                labelStopBits.Enabled = true;

                boxDataBits.Visible = true;
                labelDataBits.Visible = true;
                boxDataBits.Enabled = true;
                labelDataBits.Enabled = true;
                // The framing group itself must be visible or its children stay hidden even when
                // they are visible.
                groupBoxFraming.Visible = true;

                mLblBayAddress.Visible = true;
                mLblIPAddress.Visible = true;
                mLblFixedPort.Visible = true;
                mLblBayAddress.Enabled = true;
                mLblIPAddress.Enabled = true;
                mLblFixedPort.Enabled = true;

                mIPAddress.Visible = true;
                mBayAddress.Visible = true;
                mFixedPort.Visible = true;
                mIPAddress.Enabled = true;
                mBayAddress.Enabled = true;
                mFixedPort.Enabled = true;
                mCBDeviceAttached.Visible = true;
                mCBDeviceAttached.Enabled = true;

            }
            else
            {
                // The serial and Ethernet relay boxes share the TypeDeviceAddress flag, so both
                // show or hide together.
                boxRelayAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelRelayAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxRelayAddress.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDeviceAddress, ConnectionParameters.ParameterRequestType.EditableInProperties);
                labelRelayAddress.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDeviceAddress, ConnectionParameters.ParameterRequestType.EditableInProperties);

                boxRelayAddressEth.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelRelayAddressEth.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAddress, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxRelayAddressEth.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDeviceAddress, ConnectionParameters.ParameterRequestType.EditableInProperties);
                labelRelayAddressEth.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDeviceAddress, ConnectionParameters.ParameterRequestType.EditableInProperties);

                boxComPort.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeComPort, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelComPort.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeComPort, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxComPort.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeComPort, ConnectionParameters.ParameterRequestType.EditableInProperties);
                labelComPort.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeComPort, ConnectionParameters.ParameterRequestType.EditableInProperties);

                boxBaudRate.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBaudRate, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelBaudRate.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBaudRate, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxBaudRate.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBaudRate, ConnectionParameters.ParameterRequestType.EditableInProperties);
                labelBaudRate.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBaudRate, ConnectionParameters.ParameterRequestType.EditableInProperties);

                labelFraming.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFraming, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxFraming.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFraming, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelFraming.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeFraming, ConnectionParameters.ParameterRequestType.EditableInProperties);
                boxFraming.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeFraming, ConnectionParameters.ParameterRequestType.EditableInProperties);

                labelBusyHoldoffTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBussHoldOff, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxBusyHoldoffTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBussHoldOff, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelBusyHoldoffTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBussHoldOff, ConnectionParameters.ParameterRequestType.EditableInProperties);
                boxBusyHoldoffTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBussHoldOff, ConnectionParameters.ParameterRequestType.EditableInProperties);

                labelBusyCount.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBusyCount, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxBusyCount.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBusyCount, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelBusyCount.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBusyCount, ConnectionParameters.ParameterRequestType.EditableInProperties);
                boxBusyCount.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeBusyCount, ConnectionParameters.ParameterRequestType.EditableInProperties);

                labelResetResponseTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeResetResponse, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxResetResponseTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeResetResponse, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelResetResponseTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeResetResponse, ConnectionParameters.ParameterRequestType.EditableInProperties);
                boxResetResponseTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeResetResponse, ConnectionParameters.ParameterRequestType.EditableInProperties);

                boxResponseTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeResponseTime, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelResponseTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeResponseTime, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxResponseTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeResponseTime, ConnectionParameters.ParameterRequestType.EditableInProperties);
                labelResponseTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeResponseTime, ConnectionParameters.ParameterRequestType.EditableInProperties);

                boxTryCount.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeTryCount, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelTryCount.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeTryCount, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxTryCount.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeTryCount, ConnectionParameters.ParameterRequestType.EditableInProperties);
                labelTryCount.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeTryCount, ConnectionParameters.ParameterRequestType.EditableInProperties);

                labelTransmitDelay.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeTransmitDelayTime, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxTransmitDelay.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeTransmitDelayTime, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelTransmitDelay.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeTransmitDelayTime, ConnectionParameters.ParameterRequestType.EditableInProperties);
                boxTransmitDelay.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeTransmitDelayTime, ConnectionParameters.ParameterRequestType.EditableInProperties);

                boxGlobalTransmitTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeGlobalTransmitTime, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelGlobalTransmitTime.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeGlobalTransmitTime, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxGlobalTransmitTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeGlobalTransmitTime, ConnectionParameters.ParameterRequestType.EditableInProperties);
                labelGlobalTransmitTime.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeGlobalTransmitTime, ConnectionParameters.ParameterRequestType.EditableInProperties);

                boxParity.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeParity, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelParity.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeParity, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxParity.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeParity, ConnectionParameters.ParameterRequestType.EditableInProperties);
                labelParity.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeParity, ConnectionParameters.ParameterRequestType.EditableInProperties);

                // Each of the RTS, RTS-on-send and DTR boxes has its own flag. checkRTS.Enabled
                // set here may be overridden at the end by UpdateActivateRTSSignals.
                checkRTS.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeActiveRTS, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                checkRTSOnSend.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeActiveRTSOnSend, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                checkDTR.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeActiveDTR, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                checkRTS.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeActiveRTS, ConnectionParameters.ParameterRequestType.EditableInProperties);
                checkRTSOnSend.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeActiveRTSOnSend, ConnectionParameters.ParameterRequestType.EditableInProperties);
                checkDTR.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeActiveDTR, ConnectionParameters.ParameterRequestType.EditableInProperties);

                boxStopBits.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeStopBits, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelStopBits.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeStopBits, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxStopBits.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeStopBits, ConnectionParameters.ParameterRequestType.EditableInProperties);
                labelStopBits.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeStopBits, ConnectionParameters.ParameterRequestType.EditableInProperties);

                boxDataBits.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDataBits, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                labelDataBits.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDataBits, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                boxDataBits.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDataBits, ConnectionParameters.ParameterRequestType.EditableInProperties);
                labelDataBits.Enabled = ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeDataBits, ConnectionParameters.ParameterRequestType.EditableInProperties);

                mLblBayAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                mLblIPAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeIPAddress, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                mLblFixedPort.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                mLblBayAddress.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, ConnectionParameters.ParameterRequestType.EditableInProperties);
                mLblIPAddress.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeIPAddress, ConnectionParameters.ParameterRequestType.EditableInProperties);
                mLblFixedPort.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, ConnectionParameters.ParameterRequestType.EditableInProperties);

                mIPAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeIPAddress, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                mBayAddress.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                mFixedPort.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                mIPAddress.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeIPAddress, ConnectionParameters.ParameterRequestType.EditableInProperties);
                mBayAddress.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, ConnectionParameters.ParameterRequestType.EditableInProperties);
                mFixedPort.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, ConnectionParameters.ParameterRequestType.EditableInProperties);
                mCBDeviceAttached.Visible = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAttachedToBay, ConnectionParameters.ParameterRequestType.VisibleInProperties);
                mCBDeviceAttached.Enabled = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDeviceAttachedToBay, ConnectionParameters.ParameterRequestType.EditableInProperties);

                // The framing group is hidden only when none of framing, parity, data bits or stop
                // bits is visible.
                bool visibleGroupBox = ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFraming, ConnectionParameters.ParameterRequestType.VisibleInProperties) ||
                                       ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeParity, ConnectionParameters.ParameterRequestType.VisibleInProperties) ||
                                       ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeDataBits, ConnectionParameters.ParameterRequestType.VisibleInProperties) ||
                                       ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeStopBits, ConnectionParameters.ParameterRequestType.VisibleInProperties);


                groupBoxFraming.Visible = visibleGroupBox;
            }

            // Bay addresses 1 to 254 as strings. BayAddress matches its value against these
            // strings and accepts the same range.
            mBayAddress.Items.Clear();
            for (int i = 1; i < 255; ++i)
            {
                mBayAddress.Items.Add(i.ToString());
            }
            // Selects "1" so the BayAddress getter finds a selection even before a value is
            // loaded.
            mBayAddress.SelectedIndex = 0;
            // The visibility pass above may have re-enabled checkRTS. This reapplies the
            // RTS-on-send lock.
            UpdateActivateRTSSignals();
            // The flags above enable the bay and fixed-port fields wholesale. This narrows them to
            // the state of their checkboxes.
            UpdateIPControls();
        }

        /// <summary>
        /// Loads all fields from conn, and does nothing for null. The order matters: Framing last
        /// (see that line), and tab visibility after the values. Setters that find no matching list
        /// item keep the control's previous value.
        /// </summary>
        public void SetupMembersFromConnection(ConnectionParameters conn)
        {
            if (conn == null)
                return;
                
            //
            // General
            //
            this.ConnectionName = conn.Name;
            this.Password = conn.Password;
            this.IPAddress = conn.IPAddress;
            this.UseFixedIncomingTCPPort = conn.UseFixedIncomingTCPPort;
            // A stored port of 0 leaves the box empty, and FixedIncomingTCPPort then reads 0
            // again.
            this.FixedIncomingTCPPort = conn.FixedIncomingPort;
            // Ticking the bay box here runs UpdateIPControls, which relabels the IP field and
            // enables the bay combo before its value is set on the next line.
            this.DeviceAttachedToBayUnit = conn.DeviceAttachedToBay;
            this.BayAddress = conn.BayAddres;
            //
            // Serial transmission settings
            //
            this.COMPort = conn.ComPort;
            this.RelayAddress = conn.DeviceAddress;
            this.BaudRate = conn.BaudRate;
            // Parity selects directly by index, for example 2 selects Even. Each of these three
            // setters may switch framing to discrete, which the Framing line further down
            // corrects.
            this.Parity = conn.Parity;
            this.DataBits = conn.DataBits;
            this.StopBits = conn.StopBits;
            // Each transaction value goes through its box text and so through the digit check in
            // boxesTransactionValues_TextChanged.
            this.BusyCount = conn.BusyCount;
            this.BusyHoldoffTime = conn.BussHoldOff;
            this.TryCount = conn.TryCount;
            this.ResetResponseTime = conn.ResetResponse;
            this.ResponseTime = conn.ResponseTime;
            this.TransmitDelay = conn.TransmitDelayTime;
            this.GlobalTransmitTime = conn.GlobalTransmitTime;
            // ActivateRTS is set before ActivateRTSOnSend. When RTS-on-send is ticked, its setter
            // saves this fresh RTS value into mOldActivateRTSState before clearing and locking
            // checkRTS, so the stored value is kept.
            this.ActivateRTS = conn.ActiveRTS;
            this.ActivateRTSOnSend = conn.ActiveRTSOnSend;
            this.ActivateDTR = conn.ActiveDTR;
            // Framing must be set after Parity, DataBits and StopBits. Setting those three
            // switches framing to "<discrete>" once that item exists. Setting framing last lets a
            // 10 or 11 value win and reapply its preset.
            this.Framing = conn.Framing;
            // Pages follow conn.PortType; values loaded into fields on a hidden page stay in their
            // controls and are still written back.
            this.SetTabsVisibility(conn);
        }
        
        /// <summary>
        /// Writes every field back into conn, whatever the scheme shows. BayAddress is written as 0
        /// when the device is not attached to a bay unit.
        /// </summary>
        public void GetConnectionFromMembers(ConnectionParameters conn)
        {
            if (conn == null)
                return;
            //
            // General
            //
            conn.Name = this.ConnectionName;
            conn.Password = this.Password;
            conn.IPAddress = this.IPAddress;
            conn.UseFixedIncomingTCPPort = this.UseFixedIncomingTCPPort;
            // An empty port box gives 0 here.
            conn.FixedIncomingPort = this.FixedIncomingTCPPort;
            conn.DeviceAttachedToBay = this.DeviceAttachedToBayUnit;
            // For example, with the bay box unticked this writes 0 even when "12" is selected in
            // the combo.
            conn.BayAddres = this.BayAddress;
            //
            // Serial transmission settings
            //
            conn.DeviceAddress = this.RelayAddress;
            conn.ComPort = this.COMPort;
            conn.BaudRate = this.BaudRate;
            conn.Parity = this.Parity;
            conn.DataBits = this.DataBits;
            conn.StopBits = this.StopBits;
            conn.BusyCount = this.BusyCount;
            conn.BussHoldOff = this.BusyHoldoffTime;
            conn.TryCount = this.TryCount;
            conn.ResetResponse = this.ResetResponseTime;
            conn.ResponseTime = this.ResponseTime;
            conn.TransmitDelayTime = this.TransmitDelay;
            conn.GlobalTransmitTime = this.GlobalTransmitTime;
            conn.ActiveRTS = this.ActivateRTS;
            conn.ActiveRTSOnSend = this.ActivateRTSOnSend;
            conn.ActiveDTR = this.ActivateDTR;
            // 0 stands for the discrete choice; parity, data bits and stop bits written above then
            // hold the actual setting.
            conn.Framing = this.Framing;
        }

        #endregion
        #region Event handlers

        private void boxUseModem_CheckedChanged(object sender, System.EventArgs e)
        {
           
        }
		/// <summary>
		/// Provides validation of parameters entered to this dialog.
		/// </summary>
		/// <param name="e">Event parameters</param>
		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			// Validation runs only when closing with OK; Cancel and the close box skip it. Closing
			// is cancelled while any TextBox in the transaction values table is empty. The
			// errorProvider marks from IsDataValidate show the user which one.
			if (DialogResult == DialogResult.OK)
			{
				string name = ConnectionName;
				// Only direct TextBox children count; labels in the panel fail the as-cast and are
				// skipped.
				foreach (Control control in this.tableLayoutPanel8.Controls)
				{
					TextBox dataBox = control as TextBox;
					if (dataBox != null && string.IsNullOrEmpty(dataBox.Text))
					{
						// Keeps the form open; the loop stops at the first empty box.
						e.Cancel = true;
						break;
					}
				}
			}
			// Runs in every case so FormClosing subscribers still get the event and see e.Cancel.
			base.OnFormClosing(e);
		}
        /// <summary>
        /// Empty text only shows the errorProvider mark here. OnFormClosing blocks OK for that
        /// case. Any non-digit character (for example from a context-menu paste) replaces the text
        /// with backUpText, which raises TextChanged once more.
        /// </summary>
        private void boxesTransactionValues_TextChanged(object sender, EventArgs e)
        {
            // A sender that is not a TextBox becomes null; IsDataValidate then returns false and
            // nothing changes.
            TextBox box = sender as TextBox;
            if (IsDataValidate(box))
            {
                string text = box.Text;
                // Checks each character; for example "12a" fails at the third character and the
                // box reverts to backUpText.
                for (int i = 0; i < text.Length; i++)
                {
                    if (!(char.IsDigit(text[i])))
                    {
                        box.Text = backUpText;
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Truncates the name to boxConnectionNameLength and returns false with a "too long" error.
        /// MaxLength stops typing past 25 but not text set in code. The truncation raises
        /// TextChanged and a nested check that clears the error. The outer call then sets it again,
        /// so the "too long" message stays. The empty-name error is checked only when the length
        /// was acceptable.
        /// </summary>
        private bool CheckName()
        {
            bool result = true;
            if (boxConnectionName.Text.Length > boxConnectionNameLength)
            {
                boxConnectionName.Text = boxConnectionName.Text.Substring(0, boxConnectionNameLength);
                errorProvider.SetError(boxConnectionName, LanguageResources.GetString("ThisFieldCannotBeSoLong"));
                // Puts the caret after the kept text so typing continues at the end.
                boxConnectionName.SelectionStart = boxConnectionNameLength;
                boxConnectionName.SelectionLength = 0;
                result = false;
            }
            else
            {
                errorProvider.SetError(boxConnectionName, string.Empty);
            }
            if (result)
            {
                if (string.IsNullOrEmpty(ConnectionName))
                {
                    errorProvider.SetError(boxConnectionName, LanguageResources.GetString("ThisFieldCannotBeEmpty"));
                    result = false;
                }
            }
            return result;
        }

        private void boxConnectionName_TextChanged(object sender, EventArgs e)
        {
            // The result is not used here; the errorProvider mark is the only visible effect.
            CheckName();
        }
        #region Localization
        /// <summary>
        /// A null manager leaves all texts unchanged. Running this again clears the parity, data
        /// bits and stop bits selections and rebuilds the schema list, so those values must be set
        /// again afterwards. It ends with UpdateIPControls because the IP label text depends on the
        /// bay checkbox.
        /// </summary>
        public void ChangeLanguage(System.Resources.ResourceManager rm)
        {
            if (rm == null)
                return;
            // ResourceManager.GetString returns null for a missing key; the labels that append ":"
            // then show just the colon.
            this.Text = rm.GetString("EditConnection");
            this.labelConnectionName.Text = rm.GetString("&ConnectionName") + ":";
            this.labelPassword.Text = rm.GetString("&Password") + ":";
            this.groupBox_Schemas.Text = rm.GetString("_Schemas");
            this.button_ResetSchemaParameters.Text = rm.GetString("_RestoreDefault");
            // Clearing drops the current scheme selection; the constructor reselects the scheme
            // after this call.
            this.comboBox_Schemas.Items.Clear();
            // Added in ascending type order, so each item lands at the index equal to its type
            // value.
            this.AddSchemaItemToSchemasComboBox(rm, ConnectionParametersAsSettings.ConnectionType.FrontSerial, "FrontSerial");
            this.AddSchemaItemToSchemasComboBox(rm, ConnectionParametersAsSettings.ConnectionType.RearSerial, "RearSerial");
            this.AddSchemaItemToSchemasComboBox(rm, ConnectionParametersAsSettings.ConnectionType.Ethernet, "Ethernet");
            this.tabPageSerial.Text = rm.GetString("Serial");
            this.groupBoxMainSettings.Text = " " + rm.GetString("MainSettings") + " ";
            this.labelComPort.Text = rm.GetString("&COMPort") + ":";
            this.labelRelayAddress.Text = rm.GetString("&RelayAddress") + ":";
            this.labelBaudRate.Text = rm.GetString("&BaudRate") + ":";

            this.groupBoxFraming.Text = " " + rm.GetString("&Framing") + " ";
            this.labelParity.Text = rm.GetString("&Parity") + ":";
            ReinitParityBox();
            this.labelDataBits.Text = rm.GetString("&DataBits") + ":";
            ReinitDataBitsBox();
            this.labelStopBits.Text = rm.GetString("&StopBits") + ":";
            ReinitStopBitsBox();

            this.buttonConfigure.Text = rm.GetString("Configure") + "...";
            this.buttonModems.Text = rm.GetString("Modems") + "...";
            this.labelConnectTo.Text = rm.GetString("ConnectTo") + ":";
            this.labelLineAddress.Text = rm.GetString("LineAddress") + ":";
            this.labelConnectUsing.Text = rm.GetString("ConnectUsing") + ":";

            this.tabPageTransactionValues.Text = rm.GetString("TransactionValues");
            this.labelBusyHoldoffTime.Text = rm.GetString("&BusyHoldoffTime") + " (ms):";
            this.labelBusyCount.Text = rm.GetString("&BusyCount") + ":";
            this.labelTryCount.Text = rm.GetString("&TryCount") + ":";
            this.labelResetResponseTime.Text = rm.GetString("&ResetResponseTime") + " (ms):";
            this.labelResponseTime.Text = rm.GetString("&ResponseTime") + " (ms):";
            this.labelTransmitDelay.Text = rm.GetString("&TransmitDelay") + " (ms):";
            this.labelGlobalTransmitTime.Text = rm.GetString("&GlobalTransmitTime") + " (ms):";

            this.tabPageEthernet.Text = rm.GetString("Ethernet");
            this.mCBDeviceAttached.Text = rm.GetString("&DeviceIsAttachedToABayUnit") + ":";
            this.mLblBayAddress.Text = rm.GetString("&BayAddress") + ":";
            this.mLblFixedPort.Text = rm.GetString("FixedIncomingPortNumber") + ":";
            this.mCBFixedPort.Text = rm.GetString("UseFixedIncomingTCPport") + ":";
            this.labelRelayAddressEth.Text = rm.GetString("&RelayAddress") + ":";

            this.buttonHelp.Text = rm.GetString("&Help");
            this.buttonCancel.Text = rm.GetString("&Cancel");

            this.labelFraming.Text = rm.GetString("&Framing") + ":";
            this.checkRTS.Text = rm.GetString("&ActivateRTSSignal");
            this.checkRTSOnSend.Text = rm.GetString("&ActivateRTSOnSendSignal");
            this.checkDTR.Text = rm.GetString("&ActivateDTRSignal");
            this.labelHint1.Text = rm.GetString("ToModifyTheConnectionSetAll");
            this.groupBoxFraming.Text = string.Format(" {0} ", rm.GetString("&Framing"));
            this.buttonOK.Text = rm.GetString("OK");
            this.UpdateIPControls();
        }

        /// <summary>
        /// Inserts the item at the position equal to its ConnectionType value, so the combo index
        /// can be cast back to the type. Items must be added in ascending type order. Any exception
        /// from Insert is ignored, and that item is left out.
        /// </summary>
        private void AddSchemaItemToSchemasComboBox(System.Resources.ResourceManager rm, ConnectionParametersAsSettings.ConnectionType type, string resourceKey)
        {
            try
            {
                this.comboBox_Schemas.Items.Insert((int)type, " " + rm.GetString(resourceKey));
            }
            catch (Exception)
            {
                
            }
            
        }
        #endregion
        #region Event handlers

        /// <summary>
        /// Applies a preset to the other framing boxes, using their item order: data bits index 1
        /// is 8 bits, parity index 0 is None and 2 is Even, stop bits index 0 is 1 bit. Preset 10
        /// gives 1 start + 8 data + 1 stop = 10 bits. Preset 11 adds the even parity bit, giving
        /// 11. "&lt;discrete&gt;" (index 2) leaves the boxes as they are.
        /// </summary>
        private void boxFraming_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            int selectedIndex = boxFraming.SelectedIndex;
            // Index 2, the discrete item, and -1 match no case and apply no preset.
            switch (boxFraming.SelectedIndex)
            {
                case 0:
                    boxDataBits.SelectedIndex = 1;
                    boxParity.SelectedIndex = 0;
                    boxStopBits.SelectedIndex = 0;
                    break;
                case 1:
                    boxDataBits.SelectedIndex = 1;
                    boxParity.SelectedIndex = 2;
                    boxStopBits.SelectedIndex = 0;
                    break;
            }
            // Setting parity, data bits and stop bits above raises their SelectedIndexChanged
            // handlers, and each of those switches framing to "<discrete>". This line puts back
            // the preset the user picked. Without it, choosing 10 or 11 would always end on
            // "<discrete>".
            boxFraming.SelectedIndex = selectedIndex;
        }
        
        /// <summary>
        /// Wired to checkRTSOnSend.CheckedChanged, so a tick by the user or by code relocks or
        /// unlocks checkRTS.
        /// </summary>
        private void checkRTSOnSend_CheckedChanged(object sender, System.EventArgs e)
        {
            UpdateActivateRTSSignals();
        }

        /// <summary>
        /// Marshals to the UI thread when called from another thread. With RTS-on-send ticked, the
        /// RTS tick is saved in mOldActivateRTSState, then cleared and locked. Unticking restores
        /// the saved tick and unlocks the box where the scheme lets it be edited.
        /// </summary>
        private void UpdateActivateRTSSignals()
        {
            if (checkRTS.InvokeRequired)
            {
                // Invoke blocks until the UI thread has run this same method.
                checkRTS.Invoke(new System.Windows.Forms.MethodInvoker(this.UpdateActivateRTSSignals));
            }
            else
            {
                if (checkRTSOnSend.Checked)
                {
                    // A disabled box is already cleared; its state is the one remembered.
                    if (checkRTS.Enabled)
                        mOldActivateRTSState = checkRTS.Checked;
                    checkRTS.Enabled = false;
                    // Cleared after being disabled, so ActivateRTS reads the remembered tick
                    // instead of this false.
                    checkRTS.Checked = false;
                }
                else
                {
                    checkRTS.Checked = mOldActivateRTSState;
                    // A missing scheme counts as editable, as mShowAll does.
                    checkRTS.Enabled = mShowAll || mDefaultConn == null || ConnectionParameters.TestConnectionParameterType(mDefaultConn.TypeActiveRTS, ConnectionParameters.ParameterRequestType.EditableInProperties);
                }
            }
        }

        /// <summary>
        /// Only digits and control characters such as Backspace get through. A Ctrl+V flagged by
        /// OnKeyDown (clipboard holds a non-digit) is also marked handled. The flag is then reset,
        /// so it affects only that one key press.
        /// </summary>
        private void OnNumberKeyPressed(object sender, KeyPressEventArgs e)
        {
            // Ctrl+V arrives as a control character and would pass this test; the flag from
            // OnKeyDown is what stops a non-digit paste.
            e.Handled = !char.IsDigit(e.KeyChar) &&
                        !char.IsControl(e.KeyChar);
            if (!mKeyValid)
            {
                e.Handled = !mKeyValid;
            }
            mKeyValid = true;
        }

        /// <summary>
        /// Letters and control keys only. The Password property upper-cases the text, and the
        /// designer limits the box to 4 characters with shortcuts turned off.
        /// </summary>
        private void OnPasswordKeyPressed(object sender, KeyPressEventArgs e)
        {
            e.Handled = !char.IsLetter(e.KeyChar) &&
                        !char.IsControl(e.KeyChar);
        }

        /// <summary>
        /// Flags a keyboard paste whose clipboard text has any non-digit. OnNumberKeyPressed, which
        /// runs next for the same Ctrl+V, then marks it handled.
        /// </summary>
        private void OnKeyDown(object sender, KeyEventArgs e)
        {
            // Only the keyboard shortcut is checked here; a context-menu paste is handled by
            // OnMouseDown and the TextChanged check instead.
            if (e.Control && e.KeyCode == Keys.V)
            {
                // Clipboard.GetText returns an empty string when the clipboard holds no text, so
                // the loop does not run and the flag stays true.
                string text = Clipboard.GetText();
                for (int i = 0; i < text.Length; i++)
                {
                    if (!(char.IsDigit(text[i])))
                    {
                        mKeyValid = false;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// A right-click may lead to a context-menu paste. backUpText becomes the clipboard text
        /// when it is all digits, otherwise the box's current text.
        /// boxesTransactionValues_TextChanged reverts to it when a non-digit arrives.
        /// </summary>
        private void OnMouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                backUpText = Clipboard.GetText();
                string text = Clipboard.GetText();
                for (int i = 0; i < text.Length; i++)
                {
                    if (!(char.IsDigit(text[i])))
                    {
                        backUpText = ((TextBox)sender).Text;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Caps the value at 65535 when focus leaves. For example, 70000 (MaxLength 5 allows up to
        /// 99999) becomes 65535. Empty or non-numeric text makes int.Parse throw, which is ignored,
        /// and the text stays as it is.
        /// </summary>
        private void BoxLeave(object sender, EventArgs e)
        {
            // A sender that is not a TextBox leaves str null; int.Parse then throws
            // ArgumentNullException, which the catch ignores.
            TextBox box = sender as TextBox;
            string str = null;
            if (box != null)
                str = box.Text;
            try
            {
                if (int.Parse(str) > 65535)
                {
                    box.Text = ((ushort)65535).ToString();
                }
            }
            catch (Exception)
            {

            }
        }
        #endregion
        #region Event handlers EthFixedPort

        /// <summary>
        /// Digits and control keys only. A '0' is refused while the box is empty, so a typed port
        /// cannot begin with zero.
        /// </summary>
        private void textBoxFixedPort_KeyPress(object sender, KeyPressEventArgs e)
        {
            bool handled = false;
            if (!(char.IsDigit(e.KeyChar) || char.IsControl(e.KeyChar)))
            {
                handled = true;
            }
            // For example, typing 0 into an empty box is refused, while 1 followed by 0 gives 10.
            if (e.KeyChar == '0')
            {
                if (mFixedPort.TextLength <= 0)
                    handled = true;
            }
            e.Handled = handled;
        }

        /// <summary>
        /// A value of 0 (for example pasted "00") empties the box. The guard stops the TextChanged
        /// raised by that clearing from running this check again.
        /// </summary>
        private void textBoxFixedPort_TextChanged(object sender, System.EventArgs e)
        {
            if (mStopPerformeFixedPort)
                return;

            if (mFixedPort.TextLength == 0)
                return;
            // Text that is not a whole number, or is zero or negative, such as "00", empties the
            // box.
            if (!int.TryParse(mFixedPort.Text, out int port) || port <= 0)
            {
                mStopPerformeFixedPort = true;
                mFixedPort.Text = "";
                mStopPerformeFixedPort = false;
            }
        }

        /// <summary>
        /// Does nothing without a scheme. With the device attached to a bay unit, the IP field's
        /// label reads as a bay address. The bay combo follows the attached checkbox, and the
        /// fixed-port box follows its checkbox, each only when the scheme flags allow.
        /// </summary>
        private void UpdateIPControls()
        {

            if (mDefaultConn == null)
                return;

            // Relabels the IP field only when the scheme flags allow that field.
            if (ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeIPAddress, ConnectionParameters.ParameterRequestType.Enabled | ConnectionParameters.ParameterRequestType.Visible))
            {
                if (mCBDeviceAttached.Checked)
                    mLblIPAddress.Text = LanguageResources.GetString("&BayAddress") + ":";
                else
                    mLblIPAddress.Text = LanguageResources.GetString("&IPAddress") + ":";
            }
            // Runs after the wholesale enable in PrepareComponents, so here the checkbox state
            // decides last.
            if (ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeBayAddres, ConnectionParameters.ParameterRequestType.Enabled))
            {
                mBayAddress.Enabled = mCBDeviceAttached.Checked;
                mLblBayAddress.Enabled = mCBDeviceAttached.Checked;
            }
            if (ConnectionParameters.TestOrConnectionParameterType(mDefaultConn.TypeFixedIncomingPort, ConnectionParameters.ParameterRequestType.Enabled))
            {
                mFixedPort.Enabled = mCBFixedPort.Checked;
                mLblFixedPort.Enabled = mCBFixedPort.Checked;
            }

        }

        /// <summary>
        /// Wired to the bay checkbox in the designer; each tick relabels the IP field and toggles
        /// the bay combo.
        /// </summary>
        private void mCBDeviceAttached_CheckedChanged(object sender, System.EventArgs e)
        {
            UpdateIPControls();
        }
        #endregion

        #region Controls disabling/enabling

        /// <summary>
        /// Wired to mCBFixedPort in the designer; each tick toggles mFixedPort and its label.
        /// </summary>
        private void checkBoxFixedPort_CheckedChanged(object sender, System.EventArgs e)
        {
            UpdateIPControls();
        }

        #endregion

        /// <summary>
        /// Keeps the serial box equal to the Ethernet box, because RelayAddress reads only the
        /// serial box.
        /// </summary>
        private void boxRelayAddressEth_ValueChanged(object sender, EventArgs e)
        {
            // boxRelayAddress has no ValueChanged handler, so this copy does not echo back.
            boxRelayAddress.Value = boxRelayAddressEth.Value;
        }

        private void comboBox_Schemas_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this.mInitializationState)
                return;
            // The combo is the only control wired to this handler.
            ComboBox scheme = sender as ComboBox;
            if (scheme == null)
                return;
            // Relies on item index == ConnectionType value, as built by
            // AddSchemaItemToSchemasComboBox. Picking a scheme loads its stored settings and
            // replaces whatever was edited in the dialog.
            ConnectionParametersAsSettings.ConnectionType type = (ConnectionParametersAsSettings.ConnectionType)scheme.SelectedIndex;
            UpdateOnConnectionTypeChange(CCTCommunicationsLib.ConnectionManager.GetConnectionParameters(type));

        }

        /// <summary>
        /// LoadSettings runs before the swap, and mDefaultConn is replaced before
        /// PrepareComponents. PrepareComponents reads the new scheme's Type* flags to decide
        /// visibility, then the values are shown.
        /// </summary>
        private void UpdateOnConnectionTypeChange(ConnectionParametersAsSettings commParams)
        {
            commParams.LoadSettings();
            this.mDefaultConn = commParams;
            PrepareComponents();
            this.SetupMembersFromConnection(commParams);
        }


        private void button_ResetSchemaParameters_Click(object sender, EventArgs e)
        {
            // Restores the current scheme object's own defaults, then redisplays them. The
            // selected scheme does not change.
            mDefaultConn.RestoreSettings();
            // Redisplaying runs every setter again, including the tab visibility from the scheme's
            // port type.
            this.SetupMembersFromConnection(this.mDefaultConn);
        }



        /// <summary>
        /// A manual parity change no longer matches a preset, so framing switches to
        /// "&lt;discrete&gt;". The count check skips this until the Framing setter has added the
        /// third item.
        /// </summary>
        private void boxParity_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (boxFraming.Items.Count > 2)
                boxFraming.SelectedIndex = 2;
        }

        /// <summary>
        /// Same rule as for parity: a manual data bits change no longer matches a preset.
        /// </summary>
        private void boxDataBits_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (boxFraming.Items.Count > 2)
                boxFraming.SelectedIndex = 2;
        }

        /// <summary>
        /// Same rule as for parity: a manual stop bits change no longer matches a preset.
        /// </summary>
        private void boxStopBits_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (boxFraming.Items.Count > 2)
                boxFraming.SelectedIndex = 2;
        }


        /// <summary>
        /// True only while the constructor runs. It keeps scheme selection from reloading settings.
        /// </summary>
        private bool mInitializationState;
        /// <summary>
        /// Rebuilding the item lists clears the current selection. Their order gives the meaning of
        /// each index, which the getters and framing presets use.
        /// </summary>
        private void ReinitStopBitsBox()
        {
            boxStopBits.Items.Clear();
            boxStopBits.Items.AddRange(new object[] {
                 string.Format("1 {0}", LanguageResources.GetString("Bit")),
                 string.Format("2 {0}", LanguageResources.GetString("Bits"))
            });
        }

        /// <summary>
        /// The order 7 then 8 is what the DataBits getter's +7 and the framing presets rely on.
        /// </summary>
        private void ReinitDataBitsBox()
        {
            // The leading space gives the "7 <Bits>" shape that the DataBits setter builds for
            // matching.
            string bits = string.Format(" {0}", LanguageResources.GetString("Bits"));
            boxDataBits.Items.Clear();
            boxDataBits.Items.AddRange(new object[] {
                "7" + bits,
                "8" + bits
            });
        }

        /// <summary>
        /// The order None, Odd, Even is the parity value itself and the index the framing presets
        /// select.
        /// </summary>
        private void ReinitParityBox()
        {
            boxParity.Items.Clear();
            boxParity.Items.AddRange(new object[] {
                LanguageResources.GetString("ParityNone"),
                LanguageResources.GetString("ParityOdd"),
                LanguageResources.GetString("ParityEven")
            });
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Disposes the designer container, which holds errorProvider, then lets the base form
        /// dispose its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates every control, lays them out and wires the event handlers used above. It sets
        /// ranges such as 1 to 254 for the relay boxes, MaxLength 5 for the transaction boxes and 6
        /// for the fixed port. The parity, data bits, stop bits and schema items set here are
        /// replaced at run time.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.buttonConfigure = new System.Windows.Forms.Button();
            this.buttonModems = new System.Windows.Forms.Button();
            this.boxConnectTo = new System.Windows.Forms.ComboBox();
            this.boxLineAddress = new System.Windows.Forms.ComboBox();
            this.boxConnectUsing = new System.Windows.Forms.ComboBox();
            this.labelConnectTo = new System.Windows.Forms.Label();
            this.labelLineAddress = new System.Windows.Forms.Label();
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.panelHints = new System.Windows.Forms.Panel();
            this.labelHint1 = new System.Windows.Forms.Label();
            this.panelButtons = new System.Windows.Forms.Panel();
            this.tableLayoutPanel4 = new System.Windows.Forms.TableLayoutPanel();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.buttonHelp = new System.Windows.Forms.Button();
            this.buttonOK = new System.Windows.Forms.Button();
            this.tabControl = new System.Windows.Forms.TabControl();
            this.tabPageSerial = new System.Windows.Forms.TabPage();
            this.groupBoxMainSettings = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel5 = new System.Windows.Forms.TableLayoutPanel();
            this.checkRTSOnSend = new System.Windows.Forms.CheckBox();
            this.labelBaudRate = new System.Windows.Forms.Label();
            this.boxBaudRate = new System.Windows.Forms.ComboBox();
            this.checkDTR = new System.Windows.Forms.CheckBox();
            this.checkRTS = new System.Windows.Forms.CheckBox();
            this.labelComPort = new System.Windows.Forms.Label();
            this.labelRelayAddress = new System.Windows.Forms.Label();
            this.boxComPort = new System.Windows.Forms.ComboBox();
            this.boxRelayAddress = new System.Windows.Forms.NumericUpDown();
            this.groupBoxFraming = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel6 = new System.Windows.Forms.TableLayoutPanel();
            this.labelFraming = new System.Windows.Forms.Label();
            this.labelParity = new System.Windows.Forms.Label();
            this.boxStopBits = new System.Windows.Forms.ComboBox();
            this.boxParity = new System.Windows.Forms.ComboBox();
            this.labelStopBits = new System.Windows.Forms.Label();
            this.labelDataBits = new System.Windows.Forms.Label();
            this.boxDataBits = new System.Windows.Forms.ComboBox();
            this.boxFraming = new System.Windows.Forms.ComboBox();
            this.tabPageTransactionValues = new System.Windows.Forms.TabPage();
            this.tableLayoutPanel8 = new System.Windows.Forms.TableLayoutPanel();
            this.boxGlobalTransmitTime = new System.Windows.Forms.TextBox();
            this.labelBusyHoldoffTime = new System.Windows.Forms.Label();
            this.labelGlobalTransmitTime = new System.Windows.Forms.Label();
            this.labelBusyCount = new System.Windows.Forms.Label();
            this.boxTransmitDelay = new System.Windows.Forms.TextBox();
            this.boxBusyHoldoffTime = new System.Windows.Forms.TextBox();
            this.labelTransmitDelay = new System.Windows.Forms.Label();
            this.boxResetResponseTime = new System.Windows.Forms.TextBox();
            this.boxBusyCount = new System.Windows.Forms.TextBox();
            this.boxResponseTime = new System.Windows.Forms.TextBox();
            this.labelResetResponseTime = new System.Windows.Forms.Label();
            this.labelTryCount = new System.Windows.Forms.Label();
            this.boxTryCount = new System.Windows.Forms.TextBox();
            this.labelResponseTime = new System.Windows.Forms.Label();
            this.tabPageModem = new System.Windows.Forms.TabPage();
            this.tableLayoutPanel2 = new System.Windows.Forms.TableLayoutPanel();
            this.labelConnectUsing = new System.Windows.Forms.Label();
            this.comboBoxConnectUsing = new System.Windows.Forms.ComboBox();
            this.labelPhoneNumber = new System.Windows.Forms.Label();
            this.textBoxPhoneNumber = new System.Windows.Forms.TextBox();
            this.tabPageEthernet = new System.Windows.Forms.TabPage();
            this.tableLayoutPanel3 = new System.Windows.Forms.TableLayoutPanel();
            this.boxRelayAddressEth = new System.Windows.Forms.NumericUpDown();
            this.labelRelayAddressEth = new System.Windows.Forms.Label();
            this.mLblFixedPort = new System.Windows.Forms.Label();
            this.mBayAddress = new System.Windows.Forms.ComboBox();
            this.mFixedPort = new System.Windows.Forms.TextBox();
            this.mLblBayAddress = new System.Windows.Forms.Label();
            this.mCBDeviceAttached = new System.Windows.Forms.CheckBox();
            this.mCBFixedPort = new System.Windows.Forms.CheckBox();
            this.mLblIPAddress = new System.Windows.Forms.Label();
            this.mIPAddress = new MyControlLib.IPAddressControl();
            this.boxPassword = new System.Windows.Forms.TextBox();
            this.labelPassword = new System.Windows.Forms.Label();
            this.labelConnectionName = new System.Windows.Forms.Label();
            this.boxConnectionName = new System.Windows.Forms.TextBox();
            this.tableLayoutPanel = new System.Windows.Forms.TableLayoutPanel();
            this.groupBox_Schemas = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanel_GroupBoxSchemas = new System.Windows.Forms.TableLayoutPanel();
            this.button_ResetSchemaParameters = new System.Windows.Forms.Button();
            this.comboBox_Schemas = new System.Windows.Forms.ComboBox();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.panelHints.SuspendLayout();
            this.panelButtons.SuspendLayout();
            this.tableLayoutPanel4.SuspendLayout();
            this.tabControl.SuspendLayout();
            this.tabPageSerial.SuspendLayout();
            this.groupBoxMainSettings.SuspendLayout();
            this.tableLayoutPanel5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxRelayAddress)).BeginInit();
            this.groupBoxFraming.SuspendLayout();
            this.tableLayoutPanel6.SuspendLayout();
            this.tabPageTransactionValues.SuspendLayout();
            this.tableLayoutPanel8.SuspendLayout();
            this.tabPageModem.SuspendLayout();
            this.tableLayoutPanel2.SuspendLayout();
            this.tabPageEthernet.SuspendLayout();
            this.tableLayoutPanel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxRelayAddressEth)).BeginInit();
            this.tableLayoutPanel.SuspendLayout();
            this.groupBox_Schemas.SuspendLayout();
            this.tableLayoutPanel_GroupBoxSchemas.SuspendLayout();
            this.SuspendLayout();
            // 
            // buttonConfigure
            // 
            this.buttonConfigure.Enabled = false;
            this.buttonConfigure.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonConfigure.Location = new System.Drawing.Point(374, 124);
            this.buttonConfigure.Name = "buttonConfigure";
            this.buttonConfigure.Size = new System.Drawing.Size(86, 23);
            this.buttonConfigure.TabIndex = 7;
            this.buttonConfigure.Text = "Configure...";
            this.buttonConfigure.UseVisualStyleBackColor = true;
            // 
            // buttonModems
            // 
            this.buttonModems.Enabled = false;
            this.buttonModems.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buttonModems.Location = new System.Drawing.Point(374, 40);
            this.buttonModems.Name = "buttonModems";
            this.buttonModems.Size = new System.Drawing.Size(86, 23);
            this.buttonModems.TabIndex = 6;
            this.buttonModems.Text = "Modems...";
            this.buttonModems.UseVisualStyleBackColor = true;
            // 
            // boxConnectTo
            // 
            this.boxConnectTo.Enabled = false;
            this.boxConnectTo.FormattingEnabled = true;
            this.boxConnectTo.Location = new System.Drawing.Point(175, 126);
            this.boxConnectTo.Name = "boxConnectTo";
            this.boxConnectTo.Size = new System.Drawing.Size(170, 21);
            this.boxConnectTo.TabIndex = 5;
            // 
            // boxLineAddress
            // 
            this.boxLineAddress.Enabled = false;
            this.boxLineAddress.FormattingEnabled = true;
            this.boxLineAddress.Location = new System.Drawing.Point(175, 84);
            this.boxLineAddress.Name = "boxLineAddress";
            this.boxLineAddress.Size = new System.Drawing.Size(170, 21);
            this.boxLineAddress.TabIndex = 4;
            // 
            // boxConnectUsing
            // 
            this.boxConnectUsing.Enabled = false;
            this.boxConnectUsing.FormattingEnabled = true;
            this.boxConnectUsing.Location = new System.Drawing.Point(175, 42);
            this.boxConnectUsing.Name = "boxConnectUsing";
            this.boxConnectUsing.Size = new System.Drawing.Size(170, 21);
            this.boxConnectUsing.TabIndex = 3;
            // 
            // labelConnectTo
            // 
            this.labelConnectTo.AutoSize = true;
            this.labelConnectTo.Location = new System.Drawing.Point(38, 129);
            this.labelConnectTo.Name = "labelConnectTo";
            this.labelConnectTo.Size = new System.Drawing.Size(62, 13);
            this.labelConnectTo.TabIndex = 2;
            this.labelConnectTo.Text = "Connect to:";
            // 
            // labelLineAddress
            // 
            this.labelLineAddress.AutoSize = true;
            this.labelLineAddress.Location = new System.Drawing.Point(38, 87);
            this.labelLineAddress.Name = "labelLineAddress";
            this.labelLineAddress.Size = new System.Drawing.Size(70, 13);
            this.labelLineAddress.TabIndex = 1;
            this.labelLineAddress.Text = "Line address:";
            // 
            // errorProvider
            // 
            this.errorProvider.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.AlwaysBlink;
            this.errorProvider.ContainerControl = this;
            // 
            // panelHints
            // 
            this.panelHints.BackColor = System.Drawing.SystemColors.Window;
            this.tableLayoutPanel.SetColumnSpan(this.panelHints, 5);
            this.panelHints.Controls.Add(this.labelHint1);
            this.panelHints.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelHints.Location = new System.Drawing.Point(0, 0);
            this.panelHints.Margin = new System.Windows.Forms.Padding(0);
            this.panelHints.Name = "panelHints";
            this.panelHints.Size = new System.Drawing.Size(533, 43);
            this.panelHints.TabIndex = 0;
            // 
            // labelHint1
            // 
            this.labelHint1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelHint1.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelHint1.Location = new System.Drawing.Point(6, 9);
            this.labelHint1.Name = "labelHint1";
            this.labelHint1.Size = new System.Drawing.Size(521, 26);
            this.labelHint1.TabIndex = 0;
            this.labelHint1.Text = "To modify the connection, set all of its parameters, then click OK.";
            this.labelHint1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // panelButtons
            // 
            this.tableLayoutPanel.SetColumnSpan(this.panelButtons, 5);
            this.panelButtons.Controls.Add(this.tableLayoutPanel4);
            this.panelButtons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelButtons.Location = new System.Drawing.Point(3, 367);
            this.panelButtons.Name = "panelButtons";
            this.panelButtons.Size = new System.Drawing.Size(527, 30);
            this.panelButtons.TabIndex = 2;
            // 
            // tableLayoutPanel4
            // 
            this.tableLayoutPanel4.ColumnCount = 4;
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel4.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel4.Controls.Add(this.buttonCancel, 3, 0);
            this.tableLayoutPanel4.Controls.Add(this.buttonHelp, 0, 0);
            this.tableLayoutPanel4.Controls.Add(this.buttonOK, 2, 0);
            this.tableLayoutPanel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel4.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel4.Name = "tableLayoutPanel4";
            this.tableLayoutPanel4.RowCount = 1;
            this.tableLayoutPanel4.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel4.Size = new System.Drawing.Size(527, 30);
            this.tableLayoutPanel4.TabIndex = 0;
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(449, 3);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 2;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            // 
            // buttonHelp
            // 
            this.buttonHelp.Enabled = false;
            this.buttonHelp.Location = new System.Drawing.Point(3, 3);
            this.buttonHelp.Name = "buttonHelp";
            this.buttonHelp.Size = new System.Drawing.Size(75, 23);
            this.buttonHelp.TabIndex = 0;
            this.buttonHelp.Text = "&Help";
            this.buttonHelp.UseVisualStyleBackColor = true;
            this.buttonHelp.Visible = false;
            // 
            // buttonOK
            // 
            this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonOK.Location = new System.Drawing.Point(368, 3);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 1;
            this.buttonOK.Text = "OK";
            this.buttonOK.UseVisualStyleBackColor = true;
            // 
            // tabControl
            // 
            this.tableLayoutPanel.SetColumnSpan(this.tabControl, 5);
            this.tabControl.Controls.Add(this.tabPageSerial);
            this.tabControl.Controls.Add(this.tabPageTransactionValues);
            this.tabControl.Controls.Add(this.tabPageModem);
            this.tabControl.Controls.Add(this.tabPageEthernet);
            this.tabControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.tabControl.Location = new System.Drawing.Point(3, 155);
            this.tabControl.Name = "tabControl";
            this.tabControl.SelectedIndex = 0;
            this.tabControl.Size = new System.Drawing.Size(527, 206);
            this.tabControl.TabIndex = 6;
            this.tabControl.TabStop = false;
            // 
            // tabPageSerial
            // 
            this.tabPageSerial.Controls.Add(this.groupBoxMainSettings);
            this.tabPageSerial.Controls.Add(this.groupBoxFraming);
            this.tabPageSerial.Location = new System.Drawing.Point(4, 22);
            this.tabPageSerial.Name = "tabPageSerial";
            this.tabPageSerial.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageSerial.Size = new System.Drawing.Size(519, 180);
            this.tabPageSerial.TabIndex = 0;
            this.tabPageSerial.Text = "Serial";
            this.tabPageSerial.UseVisualStyleBackColor = true;
            // 
            // groupBoxMainSettings
            // 
            this.groupBoxMainSettings.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBoxMainSettings.Controls.Add(this.tableLayoutPanel5);
            this.groupBoxMainSettings.ForeColor = System.Drawing.SystemColors.ControlText;
            this.groupBoxMainSettings.Location = new System.Drawing.Point(6, 3);
            this.groupBoxMainSettings.Name = "groupBoxMainSettings";
            this.groupBoxMainSettings.Size = new System.Drawing.Size(253, 143);
            this.groupBoxMainSettings.TabIndex = 0;
            this.groupBoxMainSettings.TabStop = false;
            this.groupBoxMainSettings.Text = " Main Settings ";
            // 
            // tableLayoutPanel5
            // 
            this.tableLayoutPanel5.ColumnCount = 2;
            this.tableLayoutPanel5.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel5.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel5.Controls.Add(this.checkRTSOnSend, 0, 4);
            this.tableLayoutPanel5.Controls.Add(this.labelBaudRate, 0, 2);
            this.tableLayoutPanel5.Controls.Add(this.boxBaudRate, 1, 2);
            this.tableLayoutPanel5.Controls.Add(this.checkDTR, 0, 6);
            this.tableLayoutPanel5.Controls.Add(this.checkRTS, 0, 5);
            this.tableLayoutPanel5.Controls.Add(this.labelComPort, 0, 1);
            this.tableLayoutPanel5.Controls.Add(this.labelRelayAddress, 0, 0);
            this.tableLayoutPanel5.Controls.Add(this.boxComPort, 1, 1);
            this.tableLayoutPanel5.Controls.Add(this.boxRelayAddress, 1, 0);
            this.tableLayoutPanel5.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel5.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanel5.Name = "tableLayoutPanel5";
            this.tableLayoutPanel5.RowCount = 8;
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 4F));
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel5.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel5.Size = new System.Drawing.Size(247, 123);
            this.tableLayoutPanel5.TabIndex = 0;
            // 
            // checkRTSOnSend
            // 
            this.checkRTSOnSend.AutoSize = true;
            this.tableLayoutPanel5.SetColumnSpan(this.checkRTSOnSend, 2);
            this.checkRTSOnSend.Location = new System.Drawing.Point(23, 88);
            this.checkRTSOnSend.Margin = new System.Windows.Forms.Padding(23, 3, 3, 3);
            this.checkRTSOnSend.Name = "checkRTSOnSend";
            this.checkRTSOnSend.Size = new System.Drawing.Size(163, 17);
            this.checkRTSOnSend.TabIndex = 6;
            this.checkRTSOnSend.Text = "Activate RTS Signal On Send";
            this.checkRTSOnSend.UseVisualStyleBackColor = true;
            this.checkRTSOnSend.CheckedChanged += new System.EventHandler(this.checkRTSOnSend_CheckedChanged);
            // 
            // labelBaudRate
            // 
            this.labelBaudRate.AutoSize = true;
            this.labelBaudRate.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelBaudRate.Location = new System.Drawing.Point(13, 54);
            this.labelBaudRate.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelBaudRate.Name = "labelBaudRate";
            this.labelBaudRate.Size = new System.Drawing.Size(80, 27);
            this.labelBaudRate.TabIndex = 4;
            this.labelBaudRate.Text = "Baud Rate:";
            this.labelBaudRate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxBaudRate
            // 
            this.boxBaudRate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxBaudRate.FormattingEnabled = true;
            this.boxBaudRate.Items.AddRange(new object[] {
            "115200",
            "57600",
            "38400",
            "19200",
            "9600",
            "4800",
            "2400",
            "1200",
            "600",
            "300"});
            this.boxBaudRate.Location = new System.Drawing.Point(99, 57);
            this.boxBaudRate.Name = "boxBaudRate";
            this.boxBaudRate.Size = new System.Drawing.Size(76, 21);
            this.boxBaudRate.TabIndex = 5;
            // 
            // checkDTR
            // 
            this.checkDTR.AutoSize = true;
            this.tableLayoutPanel5.SetColumnSpan(this.checkDTR, 2);
            this.checkDTR.Location = new System.Drawing.Point(23, 134);
            this.checkDTR.Margin = new System.Windows.Forms.Padding(23, 3, 3, 3);
            this.checkDTR.Name = "checkDTR";
            this.checkDTR.Size = new System.Drawing.Size(120, 17);
            this.checkDTR.TabIndex = 8;
            this.checkDTR.Text = "Activate DTR Signal";
            this.checkDTR.UseVisualStyleBackColor = true;
            // 
            // checkRTS
            // 
            this.checkRTS.AutoSize = true;
            this.tableLayoutPanel5.SetColumnSpan(this.checkRTS, 2);
            this.checkRTS.Location = new System.Drawing.Point(23, 111);
            this.checkRTS.Margin = new System.Windows.Forms.Padding(23, 3, 3, 3);
            this.checkRTS.Name = "checkRTS";
            this.checkRTS.Size = new System.Drawing.Size(119, 17);
            this.checkRTS.TabIndex = 7;
            this.checkRTS.Text = "Activate RTS Signal";
            this.checkRTS.UseVisualStyleBackColor = true;
            // 
            // labelComPort
            // 
            this.labelComPort.AutoSize = true;
            this.labelComPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelComPort.Location = new System.Drawing.Point(13, 27);
            this.labelComPort.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelComPort.Name = "labelComPort";
            this.labelComPort.Size = new System.Drawing.Size(80, 27);
            this.labelComPort.TabIndex = 2;
            this.labelComPort.Text = "COM Port:";
            this.labelComPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelRelayAddress
            // 
            this.labelRelayAddress.AutoSize = true;
            this.labelRelayAddress.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelRelayAddress.Location = new System.Drawing.Point(13, 0);
            this.labelRelayAddress.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelRelayAddress.Name = "labelRelayAddress";
            this.labelRelayAddress.Size = new System.Drawing.Size(80, 27);
            this.labelRelayAddress.TabIndex = 0;
            this.labelRelayAddress.Text = "Relay Address:";
            this.labelRelayAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxComPort
            // 
            this.boxComPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxComPort.FormattingEnabled = true;
            this.boxComPort.Items.AddRange(new object[] {
            "COM1",
            "COM2"});
            this.boxComPort.Location = new System.Drawing.Point(99, 30);
            this.boxComPort.Name = "boxComPort";
            this.boxComPort.Size = new System.Drawing.Size(76, 21);
            this.boxComPort.TabIndex = 3;
            // 
            // boxRelayAddress
            // 
            this.boxRelayAddress.Location = new System.Drawing.Point(99, 3);
            this.boxRelayAddress.Maximum = new decimal(new int[] {
            254,
            0,
            0,
            0});
            this.boxRelayAddress.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.boxRelayAddress.Name = "boxRelayAddress";
            this.boxRelayAddress.Size = new System.Drawing.Size(76, 21);
            this.boxRelayAddress.TabIndex = 1;
            this.boxRelayAddress.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // groupBoxFraming
            // 
            this.groupBoxFraming.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.groupBoxFraming.Controls.Add(this.tableLayoutPanel6);
            this.groupBoxFraming.ForeColor = System.Drawing.SystemColors.ControlText;
            this.groupBoxFraming.Location = new System.Drawing.Point(261, 3);
            this.groupBoxFraming.Name = "groupBoxFraming";
            this.groupBoxFraming.Size = new System.Drawing.Size(253, 143);
            this.groupBoxFraming.TabIndex = 1;
            this.groupBoxFraming.TabStop = false;
            this.groupBoxFraming.Text = " Framing ";
            // 
            // tableLayoutPanel6
            // 
            this.tableLayoutPanel6.ColumnCount = 2;
            this.tableLayoutPanel6.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel6.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel6.Controls.Add(this.labelFraming, 0, 0);
            this.tableLayoutPanel6.Controls.Add(this.labelParity, 0, 1);
            this.tableLayoutPanel6.Controls.Add(this.boxStopBits, 1, 3);
            this.tableLayoutPanel6.Controls.Add(this.boxParity, 1, 1);
            this.tableLayoutPanel6.Controls.Add(this.labelStopBits, 0, 3);
            this.tableLayoutPanel6.Controls.Add(this.labelDataBits, 0, 2);
            this.tableLayoutPanel6.Controls.Add(this.boxDataBits, 1, 2);
            this.tableLayoutPanel6.Controls.Add(this.boxFraming, 1, 0);
            this.tableLayoutPanel6.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel6.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanel6.Name = "tableLayoutPanel6";
            this.tableLayoutPanel6.RowCount = 5;
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel6.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel6.Size = new System.Drawing.Size(247, 123);
            this.tableLayoutPanel6.TabIndex = 0;
            // 
            // labelFraming
            // 
            this.labelFraming.AutoSize = true;
            this.labelFraming.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelFraming.Location = new System.Drawing.Point(13, 0);
            this.labelFraming.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelFraming.Name = "labelFraming";
            this.labelFraming.Size = new System.Drawing.Size(91, 27);
            this.labelFraming.TabIndex = 0;
            this.labelFraming.Text = "Framing:";
            this.labelFraming.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelParity
            // 
            this.labelParity.AutoSize = true;
            this.labelParity.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelParity.Location = new System.Drawing.Point(13, 27);
            this.labelParity.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelParity.Name = "labelParity";
            this.labelParity.Size = new System.Drawing.Size(91, 27);
            this.labelParity.TabIndex = 2;
            this.labelParity.Text = "Parity:";
            this.labelParity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxStopBits
            // 
            this.boxStopBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxStopBits.FormattingEnabled = true;
            this.boxStopBits.Items.AddRange(new object[] {
            "1 bit",
            "2 bits"});
            this.boxStopBits.Location = new System.Drawing.Point(110, 84);
            this.boxStopBits.Name = "boxStopBits";
            this.boxStopBits.Size = new System.Drawing.Size(76, 21);
            this.boxStopBits.TabIndex = 7;
            this.boxStopBits.SelectedIndexChanged += new System.EventHandler(this.boxStopBits_SelectedIndexChanged);
            // 
            // boxParity
            // 
            this.boxParity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxParity.FormattingEnabled = true;
            this.boxParity.Items.AddRange(new object[] {
            "None",
            "Odd",
            "Even"});
            this.boxParity.Location = new System.Drawing.Point(110, 30);
            this.boxParity.Name = "boxParity";
            this.boxParity.Size = new System.Drawing.Size(76, 21);
            this.boxParity.TabIndex = 3;
            this.boxParity.SelectedIndexChanged += new System.EventHandler(this.boxParity_SelectedIndexChanged);
            // 
            // labelStopBits
            // 
            this.labelStopBits.AutoSize = true;
            this.labelStopBits.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelStopBits.Location = new System.Drawing.Point(13, 81);
            this.labelStopBits.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelStopBits.Name = "labelStopBits";
            this.labelStopBits.Size = new System.Drawing.Size(91, 27);
            this.labelStopBits.TabIndex = 6;
            this.labelStopBits.Text = "Stop Bits:";
            this.labelStopBits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelDataBits
            // 
            this.labelDataBits.AutoSize = true;
            this.labelDataBits.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelDataBits.Location = new System.Drawing.Point(13, 54);
            this.labelDataBits.Margin = new System.Windows.Forms.Padding(13, 0, 3, 0);
            this.labelDataBits.Name = "labelDataBits";
            this.labelDataBits.Size = new System.Drawing.Size(91, 27);
            this.labelDataBits.TabIndex = 4;
            this.labelDataBits.Text = "CurrentData Bits:";
            this.labelDataBits.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxDataBits
            // 
            this.boxDataBits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxDataBits.FormattingEnabled = true;
            this.boxDataBits.Items.AddRange(new object[] {
            "7 bits",
            "8 bits"});
            this.boxDataBits.Location = new System.Drawing.Point(110, 57);
            this.boxDataBits.Name = "boxDataBits";
            this.boxDataBits.Size = new System.Drawing.Size(76, 21);
            this.boxDataBits.TabIndex = 5;
            this.boxDataBits.SelectedIndexChanged += new System.EventHandler(this.boxDataBits_SelectedIndexChanged);
            // 
            // boxFraming
            // 
            this.boxFraming.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.boxFraming.FormattingEnabled = true;
            this.boxFraming.Items.AddRange(new object[] {
            "10",
            "11"});
            this.boxFraming.Location = new System.Drawing.Point(110, 3);
            this.boxFraming.Name = "boxFraming";
            this.boxFraming.Size = new System.Drawing.Size(76, 21);
            this.boxFraming.TabIndex = 1;
            this.boxFraming.SelectedIndexChanged += new System.EventHandler(this.boxFraming_SelectedIndexChanged);
            // 
            // tabPageTransactionValues
            // 
            this.tabPageTransactionValues.Controls.Add(this.tableLayoutPanel8);
            this.tabPageTransactionValues.Location = new System.Drawing.Point(4, 22);
            this.tabPageTransactionValues.Name = "tabPageTransactionValues";
            this.tabPageTransactionValues.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageTransactionValues.Size = new System.Drawing.Size(519, 181);
            this.tabPageTransactionValues.TabIndex = 2;
            this.tabPageTransactionValues.Text = "Transaction Values";
            this.tabPageTransactionValues.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanel8
            // 
            this.tableLayoutPanel8.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.tableLayoutPanel8.ColumnCount = 2;
            this.tableLayoutPanel8.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel8.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel8.Controls.Add(this.boxGlobalTransmitTime, 1, 6);
            this.tableLayoutPanel8.Controls.Add(this.labelBusyHoldoffTime, 0, 0);
            this.tableLayoutPanel8.Controls.Add(this.labelGlobalTransmitTime, 0, 6);
            this.tableLayoutPanel8.Controls.Add(this.labelBusyCount, 0, 1);
            this.tableLayoutPanel8.Controls.Add(this.boxTransmitDelay, 1, 5);
            this.tableLayoutPanel8.Controls.Add(this.boxBusyHoldoffTime, 1, 0);
            this.tableLayoutPanel8.Controls.Add(this.labelTransmitDelay, 0, 5);
            this.tableLayoutPanel8.Controls.Add(this.boxResetResponseTime, 1, 2);
            this.tableLayoutPanel8.Controls.Add(this.boxBusyCount, 1, 1);
            this.tableLayoutPanel8.Controls.Add(this.boxResponseTime, 1, 3);
            this.tableLayoutPanel8.Controls.Add(this.labelResetResponseTime, 0, 2);
            this.tableLayoutPanel8.Controls.Add(this.labelTryCount, 0, 4);
            this.tableLayoutPanel8.Controls.Add(this.boxTryCount, 1, 4);
            this.tableLayoutPanel8.Controls.Add(this.labelResponseTime, 0, 3);
            this.tableLayoutPanel8.Location = new System.Drawing.Point(13, 16);
            this.tableLayoutPanel8.Name = "tableLayoutPanel8";
            this.tableLayoutPanel8.RowCount = 8;
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel8.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel8.Size = new System.Drawing.Size(393, 209);
            this.tableLayoutPanel8.TabIndex = 2;
            // 
            // boxGlobalTransmitTime
            // 
            this.boxGlobalTransmitTime.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxGlobalTransmitTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxGlobalTransmitTime.Location = new System.Drawing.Point(127, 152);
            this.boxGlobalTransmitTime.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxGlobalTransmitTime.MaxLength = 5;
            this.boxGlobalTransmitTime.Name = "boxGlobalTransmitTime";
            this.boxGlobalTransmitTime.Size = new System.Drawing.Size(85, 21);
            this.boxGlobalTransmitTime.TabIndex = 13;
            this.boxGlobalTransmitTime.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxGlobalTransmitTime.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxGlobalTransmitTime.Leave += new System.EventHandler(this.BoxLeave);
            this.boxGlobalTransmitTime.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            this.boxGlobalTransmitTime.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            // 
            // labelBusyHoldoffTime
            // 
            this.labelBusyHoldoffTime.AutoSize = true;
            this.labelBusyHoldoffTime.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelBusyHoldoffTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelBusyHoldoffTime.Location = new System.Drawing.Point(3, 0);
            this.labelBusyHoldoffTime.Name = "labelBusyHoldoffTime";
            this.labelBusyHoldoffTime.Size = new System.Drawing.Size(118, 25);
            this.labelBusyHoldoffTime.TabIndex = 0;
            this.labelBusyHoldoffTime.Text = "Busy holdoff time (ms):";
            this.labelBusyHoldoffTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelGlobalTransmitTime
            // 
            this.labelGlobalTransmitTime.AutoSize = true;
            this.labelGlobalTransmitTime.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelGlobalTransmitTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelGlobalTransmitTime.Location = new System.Drawing.Point(3, 150);
            this.labelGlobalTransmitTime.Name = "labelGlobalTransmitTime";
            this.labelGlobalTransmitTime.Size = new System.Drawing.Size(118, 25);
            this.labelGlobalTransmitTime.TabIndex = 12;
            this.labelGlobalTransmitTime.Text = "Global transmit time:";
            this.labelGlobalTransmitTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelBusyCount
            // 
            this.labelBusyCount.AutoSize = true;
            this.labelBusyCount.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelBusyCount.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelBusyCount.Location = new System.Drawing.Point(3, 25);
            this.labelBusyCount.Name = "labelBusyCount";
            this.labelBusyCount.Size = new System.Drawing.Size(118, 25);
            this.labelBusyCount.TabIndex = 2;
            this.labelBusyCount.Text = "Busy count:";
            this.labelBusyCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxTransmitDelay
            // 
            this.boxTransmitDelay.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxTransmitDelay.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxTransmitDelay.Location = new System.Drawing.Point(127, 127);
            this.boxTransmitDelay.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxTransmitDelay.MaxLength = 5;
            this.boxTransmitDelay.Name = "boxTransmitDelay";
            this.boxTransmitDelay.Size = new System.Drawing.Size(85, 21);
            this.boxTransmitDelay.TabIndex = 11;
            this.boxTransmitDelay.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxTransmitDelay.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxTransmitDelay.Leave += new System.EventHandler(this.BoxLeave);
            this.boxTransmitDelay.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            this.boxTransmitDelay.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            // 
            // boxBusyHoldoffTime
            // 
            this.boxBusyHoldoffTime.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxBusyHoldoffTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxBusyHoldoffTime.Location = new System.Drawing.Point(127, 2);
            this.boxBusyHoldoffTime.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxBusyHoldoffTime.MaxLength = 5;
            this.boxBusyHoldoffTime.Name = "boxBusyHoldoffTime";
            this.boxBusyHoldoffTime.Size = new System.Drawing.Size(85, 21);
            this.boxBusyHoldoffTime.TabIndex = 1;
            this.boxBusyHoldoffTime.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxBusyHoldoffTime.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxBusyHoldoffTime.Leave += new System.EventHandler(this.BoxLeave);
            this.boxBusyHoldoffTime.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            this.boxBusyHoldoffTime.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            // 
            // labelTransmitDelay
            // 
            this.labelTransmitDelay.AutoSize = true;
            this.labelTransmitDelay.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelTransmitDelay.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelTransmitDelay.Location = new System.Drawing.Point(3, 125);
            this.labelTransmitDelay.Name = "labelTransmitDelay";
            this.labelTransmitDelay.Size = new System.Drawing.Size(118, 25);
            this.labelTransmitDelay.TabIndex = 10;
            this.labelTransmitDelay.Text = "Transmit delay (ms):";
            this.labelTransmitDelay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxResetResponseTime
            // 
            this.boxResetResponseTime.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxResetResponseTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxResetResponseTime.Location = new System.Drawing.Point(127, 52);
            this.boxResetResponseTime.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxResetResponseTime.MaxLength = 5;
            this.boxResetResponseTime.Name = "boxResetResponseTime";
            this.boxResetResponseTime.Size = new System.Drawing.Size(85, 21);
            this.boxResetResponseTime.TabIndex = 5;
            this.boxResetResponseTime.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxResetResponseTime.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxResetResponseTime.Leave += new System.EventHandler(this.BoxLeave);
            this.boxResetResponseTime.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            this.boxResetResponseTime.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            // 
            // boxBusyCount
            // 
            this.boxBusyCount.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxBusyCount.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxBusyCount.Location = new System.Drawing.Point(127, 27);
            this.boxBusyCount.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxBusyCount.MaxLength = 5;
            this.boxBusyCount.Name = "boxBusyCount";
            this.boxBusyCount.Size = new System.Drawing.Size(85, 21);
            this.boxBusyCount.TabIndex = 3;
            this.boxBusyCount.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxBusyCount.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxBusyCount.Leave += new System.EventHandler(this.BoxLeave);
            this.boxBusyCount.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            this.boxBusyCount.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            // 
            // boxResponseTime
            // 
            this.boxResponseTime.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxResponseTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxResponseTime.Location = new System.Drawing.Point(127, 77);
            this.boxResponseTime.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxResponseTime.MaxLength = 5;
            this.boxResponseTime.Name = "boxResponseTime";
            this.boxResponseTime.Size = new System.Drawing.Size(85, 21);
            this.boxResponseTime.TabIndex = 7;
            this.boxResponseTime.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxResponseTime.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxResponseTime.Leave += new System.EventHandler(this.BoxLeave);
            this.boxResponseTime.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            this.boxResponseTime.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            // 
            // labelResetResponseTime
            // 
            this.labelResetResponseTime.AutoSize = true;
            this.labelResetResponseTime.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelResetResponseTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelResetResponseTime.Location = new System.Drawing.Point(3, 50);
            this.labelResetResponseTime.Name = "labelResetResponseTime";
            this.labelResetResponseTime.Size = new System.Drawing.Size(118, 25);
            this.labelResetResponseTime.TabIndex = 6;
            this.labelResetResponseTime.Text = "Reset response time:";
            this.labelResetResponseTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // labelTryCount
            // 
            this.labelTryCount.AutoSize = true;
            this.labelTryCount.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelTryCount.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelTryCount.Location = new System.Drawing.Point(3, 100);
            this.labelTryCount.Name = "labelTryCount";
            this.labelTryCount.Size = new System.Drawing.Size(118, 25);
            this.labelTryCount.TabIndex = 4;
            this.labelTryCount.Text = "Try count:";
            this.labelTryCount.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // boxTryCount
            // 
            this.boxTryCount.Anchor = System.Windows.Forms.AnchorStyles.Left;
            this.boxTryCount.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxTryCount.Location = new System.Drawing.Point(127, 102);
            this.boxTryCount.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.boxTryCount.MaxLength = 5;
            this.boxTryCount.Name = "boxTryCount";
            this.boxTryCount.Size = new System.Drawing.Size(85, 21);
            this.boxTryCount.TabIndex = 9;
            this.boxTryCount.TextChanged += new System.EventHandler(this.boxesTransactionValues_TextChanged);
            this.boxTryCount.KeyDown += new System.Windows.Forms.KeyEventHandler(this.OnKeyDown);
            this.boxTryCount.Leave += new System.EventHandler(this.BoxLeave);
            this.boxTryCount.MouseDown += new System.Windows.Forms.MouseEventHandler(this.OnMouseDown);
            this.boxTryCount.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnNumberKeyPressed);
            // 
            // labelResponseTime
            // 
            this.labelResponseTime.AutoSize = true;
            this.labelResponseTime.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelResponseTime.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelResponseTime.Location = new System.Drawing.Point(3, 75);
            this.labelResponseTime.Name = "labelResponseTime";
            this.labelResponseTime.Size = new System.Drawing.Size(118, 25);
            this.labelResponseTime.TabIndex = 8;
            this.labelResponseTime.Text = "Response time (ms):";
            this.labelResponseTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabPageModem
            // 
            this.tabPageModem.Controls.Add(this.tableLayoutPanel2);
            this.tabPageModem.Location = new System.Drawing.Point(4, 22);
            this.tabPageModem.Name = "tabPageModem";
            this.tabPageModem.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageModem.Size = new System.Drawing.Size(519, 181);
            this.tabPageModem.TabIndex = 3;
            this.tabPageModem.Text = "Modem";
            this.tabPageModem.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanel2
            // 
            this.tableLayoutPanel2.ColumnCount = 4;
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel2.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.Controls.Add(this.labelConnectUsing, 1, 1);
            this.tableLayoutPanel2.Controls.Add(this.comboBoxConnectUsing, 2, 1);
            this.tableLayoutPanel2.Controls.Add(this.labelPhoneNumber, 1, 2);
            this.tableLayoutPanel2.Controls.Add(this.textBoxPhoneNumber, 2, 2);
            this.tableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel2.Location = new System.Drawing.Point(3, 3);
            this.tableLayoutPanel2.Name = "tableLayoutPanel2";
            this.tableLayoutPanel2.RowCount = 4;
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 6F));
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel2.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel2.Size = new System.Drawing.Size(513, 175);
            this.tableLayoutPanel2.TabIndex = 0;
            // 
            // labelConnectUsing
            // 
            this.labelConnectUsing.AutoSize = true;
            this.labelConnectUsing.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelConnectUsing.Location = new System.Drawing.Point(10, 6);
            this.labelConnectUsing.Name = "labelConnectUsing";
            this.labelConnectUsing.Size = new System.Drawing.Size(80, 27);
            this.labelConnectUsing.TabIndex = 0;
            this.labelConnectUsing.Text = "Connect using:";
            this.labelConnectUsing.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // comboBoxConnectUsing
            // 
            this.comboBoxConnectUsing.Dock = System.Windows.Forms.DockStyle.Fill;
            this.comboBoxConnectUsing.FormattingEnabled = true;
            this.comboBoxConnectUsing.Location = new System.Drawing.Point(96, 9);
            this.comboBoxConnectUsing.Name = "comboBoxConnectUsing";
            this.comboBoxConnectUsing.Size = new System.Drawing.Size(121, 21);
            this.comboBoxConnectUsing.TabIndex = 1;
            // 
            // labelPhoneNumber
            // 
            this.labelPhoneNumber.AutoSize = true;
            this.labelPhoneNumber.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelPhoneNumber.Location = new System.Drawing.Point(10, 33);
            this.labelPhoneNumber.Name = "labelPhoneNumber";
            this.labelPhoneNumber.Size = new System.Drawing.Size(80, 27);
            this.labelPhoneNumber.TabIndex = 2;
            this.labelPhoneNumber.Text = "Phone number:";
            this.labelPhoneNumber.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // textBoxPhoneNumber
            // 
            this.textBoxPhoneNumber.Dock = System.Windows.Forms.DockStyle.Fill;
            this.textBoxPhoneNumber.Location = new System.Drawing.Point(96, 36);
            this.textBoxPhoneNumber.Name = "textBoxPhoneNumber";
            this.textBoxPhoneNumber.Size = new System.Drawing.Size(121, 21);
            this.textBoxPhoneNumber.TabIndex = 3;
            // 
            // tabPageEthernet
            // 
            this.tabPageEthernet.Controls.Add(this.tableLayoutPanel3);
            this.tabPageEthernet.Location = new System.Drawing.Point(4, 22);
            this.tabPageEthernet.Name = "tabPageEthernet";
            this.tabPageEthernet.Padding = new System.Windows.Forms.Padding(3);
            this.tabPageEthernet.Size = new System.Drawing.Size(519, 181);
            this.tabPageEthernet.TabIndex = 4;
            this.tabPageEthernet.Text = "Ethernet";
            this.tabPageEthernet.UseVisualStyleBackColor = true;
            // 
            // tableLayoutPanel3
            // 
            this.tableLayoutPanel3.ColumnCount = 4;
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 7F));
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel3.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel3.Controls.Add(this.boxRelayAddressEth, 3, 2);
            this.tableLayoutPanel3.Controls.Add(this.labelRelayAddressEth, 3, 1);
            this.tableLayoutPanel3.Controls.Add(this.mLblFixedPort, 1, 8);
            this.tableLayoutPanel3.Controls.Add(this.mBayAddress, 2, 5);
            this.tableLayoutPanel3.Controls.Add(this.mFixedPort, 2, 8);
            this.tableLayoutPanel3.Controls.Add(this.mLblBayAddress, 1, 5);
            this.tableLayoutPanel3.Controls.Add(this.mCBDeviceAttached, 1, 4);
            this.tableLayoutPanel3.Controls.Add(this.mCBFixedPort, 1, 7);
            this.tableLayoutPanel3.Controls.Add(this.mLblIPAddress, 1, 1);
            this.tableLayoutPanel3.Controls.Add(this.mIPAddress, 1, 2);
            this.tableLayoutPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel3.Location = new System.Drawing.Point(3, 3);
            this.tableLayoutPanel3.Name = "tableLayoutPanel3";
            this.tableLayoutPanel3.RowCount = 10;
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel3.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel3.Size = new System.Drawing.Size(513, 175);
            this.tableLayoutPanel3.TabIndex = 0;
            // 
            // boxRelayAddressEth
            // 
            this.boxRelayAddressEth.Location = new System.Drawing.Point(246, 32);
            this.boxRelayAddressEth.Margin = new System.Windows.Forms.Padding(13, 3, 3, 3);
            this.boxRelayAddressEth.Maximum = new decimal(new int[] {
            254,
            0,
            0,
            0});
            this.boxRelayAddressEth.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.boxRelayAddressEth.Name = "boxRelayAddressEth";
            this.boxRelayAddressEth.Size = new System.Drawing.Size(76, 21);
            this.boxRelayAddressEth.TabIndex = 17;
            this.boxRelayAddressEth.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.boxRelayAddressEth.ValueChanged += new System.EventHandler(this.boxRelayAddressEth_ValueChanged);
            // 
            // labelRelayAddressEth
            // 
            this.labelRelayAddressEth.AutoSize = true;
            this.labelRelayAddressEth.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelRelayAddressEth.Location = new System.Drawing.Point(236, 13);
            this.labelRelayAddressEth.Margin = new System.Windows.Forms.Padding(3);
            this.labelRelayAddressEth.Name = "labelRelayAddressEth";
            this.labelRelayAddressEth.Size = new System.Drawing.Size(274, 13);
            this.labelRelayAddressEth.TabIndex = 16;
            this.labelRelayAddressEth.Text = "Relay Address";
            this.labelRelayAddressEth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mLblFixedPort
            // 
            this.mLblFixedPort.AutoSize = true;
            this.mLblFixedPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblFixedPort.Location = new System.Drawing.Point(20, 150);
            this.mLblFixedPort.Margin = new System.Windows.Forms.Padding(13, 3, 3, 3);
            this.mLblFixedPort.Name = "mLblFixedPort";
            this.mLblFixedPort.Size = new System.Drawing.Size(104, 21);
            this.mLblFixedPort.TabIndex = 15;
            this.mLblFixedPort.Text = "Fixed incoming port:";
            this.mLblFixedPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mLblFixedPort.Visible = false;
            // 
            // mBayAddress
            // 
            this.mBayAddress.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mBayAddress.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.mBayAddress.FormattingEnabled = true;
            this.mBayAddress.Location = new System.Drawing.Point(130, 91);
            this.mBayAddress.Margin = new System.Windows.Forms.Padding(3, 2, 2, 2);
            this.mBayAddress.Name = "mBayAddress";
            this.mBayAddress.Size = new System.Drawing.Size(101, 21);
            this.mBayAddress.TabIndex = 14;
            this.mBayAddress.Visible = false;
            // 
            // mFixedPort
            // 
            this.mFixedPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mFixedPort.Enabled = false;
            this.mFixedPort.Location = new System.Drawing.Point(130, 150);
            this.mFixedPort.MaxLength = 6;
            this.mFixedPort.Name = "mFixedPort";
            this.mFixedPort.Size = new System.Drawing.Size(100, 21);
            this.mFixedPort.TabIndex = 1;
            this.mFixedPort.TextChanged += new System.EventHandler(this.textBoxFixedPort_TextChanged);
            this.mFixedPort.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBoxFixedPort_KeyPress);
            // 
            // mLblBayAddress
            // 
            this.mLblBayAddress.AutoSize = true;
            this.mLblBayAddress.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblBayAddress.Location = new System.Drawing.Point(20, 92);
            this.mLblBayAddress.Margin = new System.Windows.Forms.Padding(13, 3, 3, 3);
            this.mLblBayAddress.Name = "mLblBayAddress";
            this.mLblBayAddress.Size = new System.Drawing.Size(104, 19);
            this.mLblBayAddress.TabIndex = 13;
            this.mLblBayAddress.Text = "Bus Address:";
            this.mLblBayAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.mLblBayAddress.Visible = false;
            // 
            // mCBDeviceAttached
            // 
            this.mCBDeviceAttached.AutoSize = true;
            this.tableLayoutPanel3.SetColumnSpan(this.mCBDeviceAttached, 2);
            this.mCBDeviceAttached.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCBDeviceAttached.Location = new System.Drawing.Point(10, 69);
            this.mCBDeviceAttached.Name = "mCBDeviceAttached";
            this.mCBDeviceAttached.Size = new System.Drawing.Size(220, 17);
            this.mCBDeviceAttached.TabIndex = 12;
            this.mCBDeviceAttached.Text = "Device is attached to a bay unit";
            this.mCBDeviceAttached.UseVisualStyleBackColor = true;
            this.mCBDeviceAttached.Visible = false;
            this.mCBDeviceAttached.CheckedChanged += new System.EventHandler(this.mCBDeviceAttached_CheckedChanged);
            // 
            // mCBFixedPort
            // 
            this.mCBFixedPort.AutoSize = true;
            this.tableLayoutPanel3.SetColumnSpan(this.mCBFixedPort, 2);
            this.mCBFixedPort.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mCBFixedPort.Location = new System.Drawing.Point(10, 127);
            this.mCBFixedPort.Name = "mCBFixedPort";
            this.mCBFixedPort.Size = new System.Drawing.Size(220, 17);
            this.mCBFixedPort.TabIndex = 0;
            this.mCBFixedPort.Text = "Use fixed incoming TCP port";
            this.mCBFixedPort.UseVisualStyleBackColor = true;
            this.mCBFixedPort.CheckedChanged += new System.EventHandler(this.checkBoxFixedPort_CheckedChanged);
            // 
            // mLblIPAddress
            // 
            this.mLblIPAddress.AutoSize = true;
            this.tableLayoutPanel3.SetColumnSpan(this.mLblIPAddress, 2);
            this.mLblIPAddress.Dock = System.Windows.Forms.DockStyle.Fill;
            this.mLblIPAddress.Location = new System.Drawing.Point(10, 13);
            this.mLblIPAddress.Margin = new System.Windows.Forms.Padding(3);
            this.mLblIPAddress.Name = "mLblIPAddress";
            this.mLblIPAddress.Size = new System.Drawing.Size(220, 13);
            this.mLblIPAddress.TabIndex = 2;
            this.mLblIPAddress.Text = "Device IP address";
            this.mLblIPAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // mIPAddress
            // 
            this.mIPAddress.AutoSize = true;
            this.mIPAddress.BackColor = System.Drawing.SystemColors.Window;
            this.mIPAddress.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.tableLayoutPanel3.SetColumnSpan(this.mIPAddress, 2);
            this.mIPAddress.Location = new System.Drawing.Point(20, 32);
            this.mIPAddress.Margin = new System.Windows.Forms.Padding(13, 3, 3, 3);
            this.mIPAddress.MinimumSize = new System.Drawing.Size(139, 21);
            this.mIPAddress.Name = "mIPAddress";
            this.mIPAddress.ReadOnly = false;
            this.mIPAddress.Size = new System.Drawing.Size(143, 21);
            this.mIPAddress.TabIndex = 3;
            this.mIPAddress.TabStop = false;
            // 
            // boxPassword
            // 
            this.boxPassword.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.boxPassword.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxPassword.Location = new System.Drawing.Point(124, 128);
            this.boxPassword.MaxLength = 4;
            this.boxPassword.Name = "boxPassword";
            this.boxPassword.ShortcutsEnabled = false;
            this.boxPassword.Size = new System.Drawing.Size(66, 21);
            this.boxPassword.TabIndex = 5;
            this.boxPassword.UseSystemPasswordChar = true;
            this.boxPassword.Visible = false;
            this.boxPassword.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnPasswordKeyPressed);
            // 
            // labelPassword
            // 
            this.labelPassword.AutoSize = true;
            this.labelPassword.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelPassword.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelPassword.Location = new System.Drawing.Point(23, 125);
            this.labelPassword.Name = "labelPassword";
            this.labelPassword.Size = new System.Drawing.Size(95, 27);
            this.labelPassword.TabIndex = 4;
            this.labelPassword.Text = "Password:";
            this.labelPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.labelPassword.Visible = false;
            // 
            // labelConnectionName
            // 
            this.labelConnectionName.AutoSize = true;
            this.labelConnectionName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelConnectionName.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.labelConnectionName.Location = new System.Drawing.Point(23, 43);
            this.labelConnectionName.Name = "labelConnectionName";
            this.labelConnectionName.Size = new System.Drawing.Size(95, 27);
            this.labelConnectionName.TabIndex = 1;
            this.labelConnectionName.Text = "Connection Name:";
            this.labelConnectionName.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.labelConnectionName.Visible = false;
            // 
            // boxConnectionName
            // 
            this.tableLayoutPanel.SetColumnSpan(this.boxConnectionName, 2);
            this.boxConnectionName.Dock = System.Windows.Forms.DockStyle.Fill;
            this.boxConnectionName.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.boxConnectionName.Location = new System.Drawing.Point(124, 46);
            this.boxConnectionName.MaxLength = 25;
            this.boxConnectionName.Name = "boxConnectionName";
            this.boxConnectionName.Size = new System.Drawing.Size(381, 21);
            this.boxConnectionName.TabIndex = 2;
            this.boxConnectionName.Visible = false;
            this.boxConnectionName.TextChanged += new System.EventHandler(this.boxConnectionName_TextChanged);
            // 
            // tableLayoutPanel
            // 
            this.tableLayoutPanel.ColumnCount = 5;
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 25F));
            this.tableLayoutPanel.Controls.Add(this.tabControl, 0, 4);
            this.tableLayoutPanel.Controls.Add(this.panelButtons, 0, 5);
            this.tableLayoutPanel.Controls.Add(this.panelHints, 0, 0);
            this.tableLayoutPanel.Controls.Add(this.boxConnectionName, 2, 1);
            this.tableLayoutPanel.Controls.Add(this.labelPassword, 1, 3);
            this.tableLayoutPanel.Controls.Add(this.boxPassword, 2, 3);
            this.tableLayoutPanel.Controls.Add(this.labelConnectionName, 1, 1);
            this.tableLayoutPanel.Controls.Add(this.groupBox_Schemas, 2, 2);
            this.tableLayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel.Name = "tableLayoutPanel";
            this.tableLayoutPanel.RowCount = 6;
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel.Size = new System.Drawing.Size(533, 400);
            this.tableLayoutPanel.TabIndex = 0;
            // 
            // groupBox_Schemas
            // 
            this.groupBox_Schemas.Controls.Add(this.tableLayoutPanel_GroupBoxSchemas);
            this.groupBox_Schemas.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox_Schemas.Location = new System.Drawing.Point(124, 73);
            this.groupBox_Schemas.Name = "groupBox_Schemas";
            this.groupBox_Schemas.Size = new System.Drawing.Size(306, 49);
            this.groupBox_Schemas.TabIndex = 3;
            this.groupBox_Schemas.TabStop = false;
            this.groupBox_Schemas.Text = "groupBox1";
            // 
            // tableLayoutPanel_GroupBoxSchemas
            // 
            this.tableLayoutPanel_GroupBoxSchemas.AutoSize = true;
            this.tableLayoutPanel_GroupBoxSchemas.ColumnCount = 2;
            this.tableLayoutPanel_GroupBoxSchemas.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel_GroupBoxSchemas.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel_GroupBoxSchemas.Controls.Add(this.button_ResetSchemaParameters, 1, 0);
            this.tableLayoutPanel_GroupBoxSchemas.Controls.Add(this.comboBox_Schemas, 0, 0);
            this.tableLayoutPanel_GroupBoxSchemas.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel_GroupBoxSchemas.Location = new System.Drawing.Point(3, 17);
            this.tableLayoutPanel_GroupBoxSchemas.Name = "tableLayoutPanel_GroupBoxSchemas";
            this.tableLayoutPanel_GroupBoxSchemas.RowCount = 1;
            this.tableLayoutPanel_GroupBoxSchemas.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel_GroupBoxSchemas.Size = new System.Drawing.Size(300, 29);
            this.tableLayoutPanel_GroupBoxSchemas.TabIndex = 0;
            // 
            // button_ResetSchemaParameters
            // 
            this.button_ResetSchemaParameters.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.button_ResetSchemaParameters.AutoSize = true;
            this.button_ResetSchemaParameters.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.button_ResetSchemaParameters.Location = new System.Drawing.Point(153, 3);
            this.button_ResetSchemaParameters.Name = "button_ResetSchemaParameters";
            this.button_ResetSchemaParameters.Size = new System.Drawing.Size(144, 23);
            this.button_ResetSchemaParameters.TabIndex = 1;
            this.button_ResetSchemaParameters.Text = "button1";
            this.button_ResetSchemaParameters.UseVisualStyleBackColor = true;
            this.button_ResetSchemaParameters.Click += new System.EventHandler(this.button_ResetSchemaParameters_Click);
            // 
            // comboBox_Schemas
            // 
            this.comboBox_Schemas.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBox_Schemas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox_Schemas.Items.AddRange(new object[] {
            "IDS_FrontPort",
            "IDS_RearPort",
            "IDS_Ethernet"});
            this.comboBox_Schemas.Location = new System.Drawing.Point(3, 3);
            this.comboBox_Schemas.Name = "comboBox_Schemas";
            this.comboBox_Schemas.Size = new System.Drawing.Size(144, 21);
            this.comboBox_Schemas.TabIndex = 0;
            this.comboBox_Schemas.SelectedIndexChanged += new System.EventHandler(this.comboBox_Schemas_SelectedIndexChanged);
            // 
            // DialogConnections
            // 
            this.AcceptButton = this.buttonOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(533, 400);
            this.Controls.Add(this.tableLayoutPanel);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 238);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DialogConnections";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Communication Setup";
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.panelHints.ResumeLayout(false);
            this.panelButtons.ResumeLayout(false);
            this.tableLayoutPanel4.ResumeLayout(false);
            this.tabControl.ResumeLayout(false);
            this.tabPageSerial.ResumeLayout(false);
            this.groupBoxMainSettings.ResumeLayout(false);
            this.tableLayoutPanel5.ResumeLayout(false);
            this.tableLayoutPanel5.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxRelayAddress)).EndInit();
            this.groupBoxFraming.ResumeLayout(false);
            this.tableLayoutPanel6.ResumeLayout(false);
            this.tableLayoutPanel6.PerformLayout();
            this.tabPageTransactionValues.ResumeLayout(false);
            this.tableLayoutPanel8.ResumeLayout(false);
            this.tableLayoutPanel8.PerformLayout();
            this.tabPageModem.ResumeLayout(false);
            this.tableLayoutPanel2.ResumeLayout(false);
            this.tableLayoutPanel2.PerformLayout();
            this.tabPageEthernet.ResumeLayout(false);
            this.tableLayoutPanel3.ResumeLayout(false);
            this.tableLayoutPanel3.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.boxRelayAddressEth)).EndInit();
            this.tableLayoutPanel.ResumeLayout(false);
            this.tableLayoutPanel.PerformLayout();
            this.groupBox_Schemas.ResumeLayout(false);
            this.groupBox_Schemas.PerformLayout();
            this.tableLayoutPanel_GroupBoxSchemas.ResumeLayout(false);
            this.tableLayoutPanel_GroupBoxSchemas.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
