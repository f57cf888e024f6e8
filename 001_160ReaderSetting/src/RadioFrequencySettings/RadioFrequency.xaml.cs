/*
 * Edits a 16-byte reader configuration in a WPF window and exchanges it with a device through the
 * static Reader wrapper. Every Reader call takes the icdev handle obtained in
 * btnConnectDevice_Click. Control handlers each write bytes of btConfiguration and refresh the hex
 * dump in tbSettingData. btnReadSetting_Click copies a stored configuration into the buffer and
 * sets the controls from it, raising isRead so those same handlers leave the buffer alone, and
 * btnWriteSetting_Click sends the buffer as it stands. The mode held in ap decides, through
 * CtrlSetEnable, whether the settings can be edited, while language and the merged resource
 * dictionary pick every message's text.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;

namespace _160ReaderSetting.RadioFrequencySettings
{
    /// <summary>
    /// RadioFrequency.xaml 的交互逻辑
    /// </summary>
    public partial class RadioFrequency : Window
    {
        /// <summary>
        /// Format code picked in rbFormat_Checked, kept without the 0x20 reversed-order flag; it
        /// keeps its last value when no format radio is checked.
        /// </summary>
        private byte outTypeInt;
        /// <summary>
        /// Device handle from Reader.hc_init; IntPtr.Zero until a connect attempt, and passed
        /// unchanged to every other Reader call here.
        /// </summary>
        private IntPtr icdev = IntPtr.Zero;
        /// <summary>
        /// Configuration image sent by btnWriteSetting_Click. Bytes 0-1 hold the marker checked on
        /// read, 2 and 3 the sector and block, 4 the format code (+0x20 for reversed order), 5 and
        /// 6 the prefix and suffix characters, 7 the code chosen in cbSuffix, 8 a two-bit length
        /// mode in bits 6-7 with a length in bits 0-5, 9 the data type, and 10-15 the six key bytes
        /// from txtPassword.
        /// </summary>
        private byte[] btConfiguration = new byte[16];
        /// <summary>
        /// True only while btnReadSetting_Click pushes read values into the controls; every
        /// buffer-writing handler checks it first, so setting a control then neither changes
        /// btConfiguration nor adds the reversed flag again.
        /// </summary>
        private bool isRead;
        private Binding binding = new Binding();
        //language: 0->中文  1->英文
        private short language;
        /// <summary>
        /// Mode byte reported or set through Reader.dv_convert. 0x00 goes with the
        /// ConvertToActiveMode label and locked settings, any other value with ConvertToPassiveMode
        /// and editable settings.
        /// </summary>
        private byte ap;
        public RadioFrequency()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Picks the language radio from the current culture, starts the clock, seeds the buffer
        /// marker and selects the initial control states.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            //检查语言
            if (CultureInfo.CurrentCulture.Name == "zh-CN")
            {
                rbChinese.IsChecked = true;
            }
            else
            {
                rbEnglish.IsChecked = true;
            }

            // Clock thread: each second it marshals the time text onto the UI thread with
            // Dispatcher.Invoke, since textblockTime may only be touched there; the loop has no
            // exit of its own.
            Thread th = new Thread(new ThreadStart(() =>
            {
                while(true)
                {
                    this.Dispatcher.Invoke(new Action(() =>
                    {
                        //取得当前时间
                        textblockTime.Text = DateTime.Now.ToString();
                    }));
                    Thread.Sleep(1000);
                }
            }));
            // A background thread does not keep the process alive, so closing the application ends
            // the loop.
            th.IsBackground = true;
            th.Start();

            // Marker bytes that btnReadSetting_Click requires before it accepts data from the
            // device; setting them here makes a written buffer carry them.
            btConfiguration[0] = 0xe9;
            btConfiguration[1] = 0x03;
            // With isRead false, cbSuffix_SelectionChanged maps index 1 to 0x28 in byte 7, and
            // TabItem_Selected checks rbUID for the UID tab, so the buffer starts from these
            // defaults rather than zeros.
            cbSuffix.SelectedIndex = 1;
            tiUid.IsSelected = true;
            rbNormalCode.IsChecked = true;
            tiUid.IsSelected = true;
        }

        /// <summary>
        /// Loads the Chinese resource dictionary in place of the other language's, so FindResource
        /// returns Chinese strings. The tooltip resource uses '|' as a line separator, which is
        /// turned into a carriage return. language is the index passed to GetErrMsg.
        /// </summary>
        private void rbChinese_Checked(object sender, RoutedEventArgs e)
        {
            ResourceDictionary resourceDictionary = Application.Current.Resources;
            resourceDictionary.MergedDictionaries.Clear();
            resourceDictionary = new ResourceDictionary() { Source = new Uri("./zh-CN.xaml", UriKind.Relative) };
            Application.Current.Resources.MergedDictionaries.Add(resourceDictionary);

            string translate = Application.Current.FindResource("F3Bytes2Groups10InDecimalToolTip").ToString();
            rb2H3D4H5D.ToolTip = translate.Replace('|', '\r');

            language = 0;

            // The mode button's label is fetched again from the newly loaded dictionary, since
            // content set earlier keeps the previous language's string.
            if (ap == 0x00)
            {
                btnReaderMode.Content = Application.Current.FindResource("ConvertToActiveMode").ToString();
            }
            else
            {
                btnReaderMode.Content = Application.Current.FindResource("ConvertToPassiveMode").ToString();
            }
        }

        /// <summary>
        /// English counterpart of rbChinese_Checked; language 1 selects English error messages.
        /// </summary>
        private void rbEnglish_Checked(object sender, RoutedEventArgs e)
        {
            ResourceDictionary resourceDictionary = Application.Current.Resources;
            resourceDictionary.MergedDictionaries.Clear();
            resourceDictionary = new ResourceDictionary() { Source = new Uri("./en-US.xaml", UriKind.Relative) };
            Application.Current.Resources.MergedDictionaries.Add(resourceDictionary);

            string translate = Application.Current.FindResource("F3Bytes2Groups10InDecimalToolTip").ToString();
            rb2H3D4H5D.ToolTip = translate.Replace('|', '\r');

            language = 1;

            if (ap == 0x00)
            {
                btnReaderMode.Content = Application.Current.FindResource("ConvertToActiveMode").ToString();
            }
            else
            {
                btnReaderMode.Content = Application.Current.FindResource("ConvertToPassiveMode").ToString();
            }
        }

        /// <summary>
        /// Press feedback: shrinks the pressed button from 150 by 28 to 140 by 26 and its font from
        /// 12 to 11; Btn_PreviewMouseLeftButtonUp restores those values.
        /// </summary>
        private void Btn_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            (sender as Button).Width = 140;
            (sender as Button).Height = 26;
            (sender as Button).FontSize = 11;
        }

        private void Btn_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            (sender as Button).Width = 150;
            (sender as Button).Height = 28;
            (sender as Button).FontSize = 12;
        }

        /// <summary>
        /// A positive handle means the reader opened. The version query, beep and mode query follow
        /// only then. A failed init passes its negative handle to GetErrMsg as the error code, a
        /// failed mode query its own status.
        /// </summary>
        private void btnConnectDevice_Click(object sender, RoutedEventArgs e)
        {
            icdev = Reader.hc_init(100, 9600);
            short st = (short)icdev.ToInt32();

            if (icdev.ToInt32() > 0)
            {
                byte[] buffer = new byte[32];
                if (Reader.srd_ver(icdev, 0x00, buffer) == 0)
                    tbResult.Text = Encoding.Default.GetString(buffer).Replace("\0", "");
                Reader.dv_beep(icdev, 30);

                // Second argument 0x00 reads the current mode into ap; BtnReaderMode_Click passes
                // 0x01 to change it. On success the mode picks the button label and colour and,
                // through CtrlSetEnable, whether settings can be edited: with ap 0x00 they are
                // locked.
                if ((st = Reader.dv_convert(icdev, 0x00, out ap, 0x00)) == 0)
                {
                    btnReaderMode.Visibility = Visibility.Visible;
                    if (ap == 0x00)
                    {
                        btnReaderMode.Content = Application.Current.FindResource("ConvertToActiveMode").ToString();
                        btnReaderMode.Foreground = Brushes.Blue;
                        CtrlSetEnable(false);
                    }
                    else
                    {
                        btnReaderMode.Content = Application.Current.FindResource("ConvertToPassiveMode").ToString();
                        btnReaderMode.Foreground = Brushes.Red;
                        CtrlSetEnable(true);
                    }
                    // Returning here skips the error line, so only the failure paths reach it.
                    return;
                }
            }
            // Reached when init fails or the mode query fails; st holds the failed call's code.
            tbResult.Text = Reader.GetErrMsg(language, st);
        }

        private void btnDisConnectDevice_Click(object sender, RoutedEventArgs e)
        {
            // Closes the handle; icdev keeps its old value afterwards. On success the mode button
            // is hidden and the settings are unlocked again, undoing any lock left by a 0x00 mode.
            short result = Reader.hc_exit(icdev);
            if (result == 0)
            {
                tbResult.Text = Application.Current.FindResource("DisconnectSucceeded").ToString();
                btnReaderMode.Visibility = Visibility.Hidden;
                CtrlSetEnable(true);
            }
            else
                tbResult.Text = Reader.GetErrMsg(language, result);
        }

        /// <summary>
        /// Reads into a scratch buffer first, so a failed read or a bad marker leaves
        /// btConfiguration and the controls as they were.
        /// </summary>
        private void btnReadSetting_Click(object sender, RoutedEventArgs e)
        {
            byte[] btConfigRead = new byte[16];
            short st = Reader.srd_eeprom(icdev, 16, 16, btConfigRead);
            if (st != 0x00)
            {
                tbResult.Text = Application.Current.FindResource("FailedConfiguration").ToString();
                return;
            }

            // Rejects the data unless both marker bytes hold the expected values.
            if (btConfigRead[0] != 0xe9 || btConfigRead[1] != 0x03)
            {
                MessageBox.Show(Application.Current.FindResource("InvalidConfiguration").ToString());
                return;
            }

            // Raised before any control is set, so the handlers neither write the buffer nor apply
            // defaults, for example TabItem_Selected's sector and key defaults when a tab is
            // selected below. Every exit after this point clears it again.
            isRead = true;
            // The buffer holds the device data from here on, so a later write sends it back
            // unchanged unless a control is edited.
            Array.Copy(btConfigRead, btConfiguration, 16);
            //UID格式
            if (btConfiguration[9] == 0x10 || btConfiguration[9] == 0x13 || btConfiguration[9] == 0x14 || btConfiguration[9] == 0x15 || btConfiguration[9] == 0x16 || btConfiguration[9] == 0x17)
            {
                // Byte 9 values 0x10 and 0x13 to 0x17 open the UID tab; only 0x10, 0x13 and 0x14
                // also check a data-type radio, the others leave the current one.
                tiUid.IsSelected = true;
                if (btConfiguration[9] == 0x10)
                {
                    rbUID.IsChecked = true;
                }
                else if (btConfiguration[9] == 0x14)
                {
                    rbCid.IsChecked = true;
                }
                else if (btConfiguration[9] == 0x13)
                {
                    rbBankNumber.IsChecked = true;
                }
                // Byte 4 holds the format code plus 0x20 when reversed order is on. For example
                // 0x31 is reversed with hex 8 digits (0x11). The switch below sees the bare code;
                // the buffer keeps the flag. rbFanMa_Checked does not add 0x20 again because
                // isRead is set.
                int format = btConfiguration[4];
                if (format >= 0x20)
                {
                    rbFanMa.IsChecked = true;
                    format -= 0x20;
                }
                else
                {
                    rbNormalCode.IsChecked = true;
                }

                switch (format)
                {
                    case 0x00:
                        rbDecimalTenFour.IsChecked = true;
                        break;
                    case 0x01:
                        rbDecimalEightThree.IsChecked = true;
                        break;
                    case 0x02:
                        rbDecimal00EightThree.IsChecked = true;
                        break;
                    case 0x03:
                        rbDecimalEightFourRemove.IsChecked = true;
                        break;
                    case 0x04:
                        rbDecimalSeventeen.IsChecked = true;
                        break;
                    case 0x06:
                        rb4H5D4H5D.IsChecked = true;
                        break;
                    case 0x07:
                        rb2H3D4H5D.IsChecked = true;
                        break;
                    case 0x10:
                        rbHexadecimalEightFour.IsChecked = true;
                        break;
                    case 0x11:
                        rbHexadecimalSixThree.IsChecked = true;
                        break;
                    case 0x12:
                        rbHexadecimal00SixThree.IsChecked = true;
                        break;
                    case 0x13:
                        rbHexadecimalFourteenSeven.IsChecked = true;
                        break;
                    case 0x14:
                        rbHexadecimalSixteenSeven.IsChecked = true;
                        break;
                    // A format code with no matching radio rejects the data; isRead is cleared
                    // before the early return, while btConfiguration already holds the copied
                    // bytes.
                    default:
                        isRead = false;
                        MessageBox.Show(Application.Current.FindResource("WrongConfigurationData").ToString());
                        return;
                }
            }
            //IC扇区数据
            else
            {
                if (btConfiguration[9] == 0x11)
                {
                    tiSector.IsSelected = true;
                    txtSector.Text = btConfiguration[2].ToString();
                    txtBlock.Text = btConfiguration[3].ToString();
                    rbOutAsc.IsChecked = true;
                    // Bits 6-7 of byte 8 select the length mode and bits 0-5 the length. For
                    // example 0x4A gives mode 1 (input length) with length 10, and 0x80 gives mode
                    // 2 (rbAscOut).
                    int inOut = (btConfiguration[8] >> 6) & 0x03;
                    if ( inOut == 0x00)
                    {
                        rbAscBlockLen.IsChecked = true;
                    }
                    else if (inOut == 0x01)
                    {
                        rbAscInputLen.IsChecked = true;
                        gridAscLen.Visibility = Visibility.Visible;
                        // In input-length mode the length box is shown and filled from the six low
                        // bits of byte 8.
                        txtAscLen.Text = (btConfiguration[8] & 0x3f).ToString();
                    }
                    else if (inOut == 0x02)
                    {
                        rbAscOut.IsChecked = true;
                    }
                    // With two hex characters per byte, the text from index 20 covers bytes 10 to
                    // 15, the six key bytes that txtPassword_TextChanged fills from 12 hex
                    // characters.
                    txtPassword.Text = Reader.BinToHexString(btConfiguration, 16).Substring(20);
                }
                else if (btConfiguration[9] == 0x12)
                {
                    tiSector.IsSelected = true;
                    txtSector.Text = btConfiguration[2].ToString();
                    txtBlock.Text = btConfiguration[3].ToString();
                    rbOutHex.IsChecked = true;
                    // Same decoding of byte 8 as in the ASCII branch above.
                    int inOut = (btConfiguration[8] >> 6) & 0x03;
                    if (inOut == 0x00)
                    {
                        rbHexBlockLen.IsChecked = true;
                    }
                    else if (inOut == 0x01)
                    {
                        rbHexInputLen.IsChecked = true;
                        gridHexLen.Visibility = Visibility.Visible;
                        txtHexLen.Text = (btConfiguration[8] & 0x3f).ToString();
                    }
                    txtPassword.Text = Reader.BinToHexString(btConfiguration, 16).Substring(20);
                }
                else
                {
                    // Any other byte 9 value is rejected after the copy, as with an unknown format
                    // code.
                    isRead = false;
                    MessageBox.Show(Application.Current.FindResource("WrongConfigurationData").ToString());
                    return;
                }
            }

            // Bytes 5 and 6 are shown as one ASCII character each; Encoding.ASCII turns bytes
            // above 0x7F into '?'.
            txtBefore.Text = Encoding.ASCII.GetString(btConfiguration, 5, 1);
            txtAfter.Text = Encoding.ASCII.GetString(btConfiguration, 6, 1);
            // Reverse of cbSuffix_SelectionChanged's mapping from index to byte 7; codes 0x29,
            // 0x2A and any unlisted value keep the current selection.
            switch(btConfiguration[7])
            {
                case 0x2c:
                    cbSuffix.SelectedIndex = 0;
                    break;
                case 0x28:
                    cbSuffix.SelectedIndex = 1;
                    break;
                case 0x2B:
                    cbSuffix.SelectedIndex = 2;
                    break;
                case 0x4D:
                    cbSuffix.SelectedIndex = 3;
                    break;
                case 0xf4:
                    cbSuffix.SelectedIndex = 4;
                    break;
                case 0x29: 
                    break;
                case 0x2A: 
                    break;
            }
            // The dump is refreshed only once every control has been set, and isRead is then
            // cleared so later edits write the buffer again.
            tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            tbResult.Text = Application.Current.FindResource("ReadConfigurationSucceeded").ToString();
            Reader.dv_beep(icdev, 30);
            isRead = false;

        }

        private void btnWriteSetting_Click(object sender, RoutedEventArgs e)
        {
            // On the sector tab the key must be exactly 12 hex characters; shorter text is
            // otherwise held zero-padded in the buffer by txtPassword_TextChanged.
            if (tiSector.IsSelected && txtPassword.Text.Length != 12)
            {
                MessageBox.Show(Application.Current.FindResource("DataLengthIncorrect").ToString());
                return;
            }

            // Passes the same 16, 16 arguments as the srd_eeprom call in btnReadSetting_Click; the
            // buffer goes out as the handlers left it, marker bytes included.
            if (Reader.swr_eeprom(icdev, 16, 16, btConfiguration) == 0x00)
            {
                tbResult.Text = Application.Current.FindResource("SetupConfigurationSucceeded").ToString();
                Reader.dv_beep(icdev, 30);
                lbResult.Focus();
            }
            else
            {
                tbResult.Text = Application.Current.FindResource("FailedSetupConfiguration").ToString();
            }
        }

        /// <summary>
        /// Keeps tbSettingData's right margin at a sixth of gridSet's width minus 120: a 900-wide
        /// grid gives 150 - 120 = 30, and widths under 720 give a negative margin.
        /// </summary>
        private void Window_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            double formRight = (gridSet.ActualWidth) / 6;
            tbSettingData.Margin = new Thickness(0, 0, formRight - 120, 0);
        }

        /// <summary>
        /// Maps the checked format radio to its code, stores it in byte 4 and adds 0x20 when
        /// rbFanMa is checked. For example rbHexadecimalSixThree (0x11) with reversed order gives
        /// 0x31, which btnReadSetting_Click decodes back to the same two radios.
        /// </summary>
        private void rbFormat_Checked(object sender, RoutedEventArgs e)
        {
            if (!isRead)
            {
                if (rbDecimalTenFour.IsChecked == true)
                {
                    outTypeInt = 0x00;
                }
                else if (rbDecimalEightThree.IsChecked == true)
                {
                    outTypeInt = 0x01;
                }
                else if (rbDecimal00EightThree.IsChecked == true)
                {
                    outTypeInt = 0x02;
                }
                else if (rbDecimalEightFourRemove.IsChecked == true)
                {
                    outTypeInt = 0x03;
                }
                else if (rbDecimalSeventeen.IsChecked == true)
                {
                    outTypeInt = 0x04;
                }
                else if (rb4H5D4H5D.IsChecked == true)
                {
                    outTypeInt = 0x06;
                }
                else if (rb2H3D4H5D.IsChecked == true)
                {
                    outTypeInt = 0x07;
                }
                else if (rbHexadecimalEightFour.IsChecked == true)
                {
                    outTypeInt = 0x10;
                }
                else if (rbHexadecimalSixThree.IsChecked == true)
                {
                    outTypeInt = 0x11;
                }
                else if (rbHexadecimal00SixThree.IsChecked == true)
                {
                    outTypeInt = 0x12;
                }
                else if (rbHexadecimalFourteenSeven.IsChecked == true)
                {
                    outTypeInt = 0x13;
                }
                else if (rbHexadecimalSixteenSeven.IsChecked == true)
                {
                    outTypeInt = 0x14;
                }

                // Byte 4 is overwritten from the bare code, so a reversed flag added earlier does
                // not stack here.
                btConfiguration[4] = outTypeInt;
                if (rbFanMa.IsChecked == true)
                {
                    btConfiguration[4] += 0x20;
                }

                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Toggles the reversed flag in place: 0x07 becomes 0x27 on check and 0x07 again in
        /// rbFanMa_Unchecked.
        /// </summary>
        private void rbFanMa_Checked(object sender, RoutedEventArgs e)
        {
            if (!isRead)
            {
                btConfiguration[4] += 0x20;
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        private void rbFanMa_Unchecked(object sender, RoutedEventArgs e)
        {
            if (!isRead)
            {
                btConfiguration[4] -= 0x20;
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Stores the prefix character's ASCII code in byte 5, or 0x00 when the box is empty. Only
        /// the first character counts: "AB" stores 0x41, and a non-ASCII character stores '?'
        /// (0x3F).
        /// </summary>
        private void tbBefore_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (!isRead)
            {
                if (txtBefore.Text.Length > 0)
                {
                    btConfiguration[5] = Encoding.ASCII.GetBytes(txtBefore.Text)[0];
                }
                else
                {
                    btConfiguration[5] = 0x00;
                }
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Same as tbBefore_TextChanged, for the suffix character in byte 6.
        /// </summary>
        private void tbAfter_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (!isRead)
            {
                if (txtAfter.Text.Length > 0)
                {
                    btConfiguration[6] = Encoding.ASCII.GetBytes(txtAfter.Text)[0];
                }
                else
                {
                    btConfiguration[6] = 0x00;
                }
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Indexes 0 to 4 select the byte 7 code; any other index, such as -1 with nothing
        /// selected, leaves byte 7 unchanged but still refreshes the dump.
        /// </summary>
        private void cbSuffix_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!isRead)
            {
                switch (cbSuffix.SelectedIndex)
                {
                    case 0:
                        btConfiguration[7] = 0x2c;
                        break;
                    case 1:
                        btConfiguration[7] = 0x28;
                        break;
                    case 2:
                        btConfiguration[7] = 0x2B;
                        break;
                    case 3:
                        btConfiguration[7] = 0x4D;
                        break;
                    case 4:
                        btConfiguration[7] = 0xF4;
                        break;
                }
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Switches the sector tab to ASCII output: enables the ASCII length options and disables
        /// the hex ones, and outside a read sets byte 9 to 0x11 and selects rbAscOut as the default
        /// length mode.
        /// </summary>
        private void rbOutAsc_Checked(object sender, RoutedEventArgs e)
        {
            rbHexBlockLen.IsEnabled = false;
            rbHexInputLen.IsEnabled = false;
            rbAscBlockLen.IsEnabled = true;
            rbAscInputLen.IsEnabled = true;
            rbAscOut.IsEnabled = true;

            if (!isRead)
            {
                btConfiguration[9] = 0x11;
                rbAscOut.IsChecked = true;
            }
        }

        /// <summary>
        /// Hex counterpart of rbOutAsc_Checked: byte 9 becomes 0x12, rbHexBlockLen is the default,
        /// and the dump is refreshed here.
        /// </summary>
        private void rbOutHex_Checked(object sender, RoutedEventArgs e)
        {
            rbAscBlockLen.IsEnabled = false;
            rbAscInputLen.IsEnabled = false;
            rbAscOut.IsEnabled = false;
            rbHexBlockLen.IsEnabled = true;
            rbHexInputLen.IsEnabled = true;
            if (!isRead)
            {
                btConfiguration[9] = 0x12;
                rbHexBlockLen.IsChecked = true;
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Encodes the checked length mode into bits 6-7 of byte 8 and clears any length: block
        /// length 0x00, input length 0x40, rbAscOut 0x80. Input length also shows the matching
        /// length box, whose handler ORs the length in.
        /// </summary>
        private void rbSectorOut_Checked(object sender, RoutedEventArgs e)
        {
            if (!isRead)
            {
                if (rbAscBlockLen.IsChecked == true || rbHexBlockLen.IsChecked == true)
                {
                    btConfiguration[8] = 0x00; 
                }
                else if (rbAscInputLen.IsChecked == true || rbHexInputLen.IsChecked == true)
                {
                    btConfiguration[8] = 0x40;
                    if (rbAscInputLen.IsChecked == true)
                    {
                        gridAscLen.Visibility = Visibility.Visible;
                    }
                    else
                    {
                        gridHexLen.Visibility = Visibility.Visible;
                    }
                }
                else if (rbAscOut.IsChecked == true)
                {
                    btConfiguration[8] = 0x80;
                }
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Byte 2 takes the sector number. byte.TryParse writes straight into the array and sets it
        /// to 0 when it fails, so "300" leaves byte 2 at 0; the box is then cleared, and empty text
        /// also maps to 0.
        /// </summary>
        private void txtSector_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (!isRead)
            {
                if (txtSector.Text.Length > 0)
                {
                    if (!byte.TryParse(txtSector.Text, out btConfiguration[2]))
                    {
                        MessageBox.Show(Application.Current.FindResource("NumberCannotGreater255").ToString());
                        txtSector.Text = "";
                        return;
                    }
                }
                else
                {
                    btConfiguration[2] = 0x00;
                }
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Same as txtSector_TextChanged, for the block number in byte 3.
        /// </summary>
        private void txtBlock_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (!isRead)
            {
                if (txtBlock.Text.Length > 0)
                {
                    if (!byte.TryParse(txtBlock.Text, out btConfiguration[3]))
                    {
                        MessageBox.Show(Application.Current.FindResource("NumberCannotGreater255").ToString());
                        txtBlock.Text = "";
                        return;
                    }
                }
                else
                {
                    btConfiguration[3] = 0x00;
                }
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Accepts a length of 0 to 63, the six low bits of byte 8, and keeps 0x40 in bits 6-7 for
        /// input-length mode: "20" gives 0x54, an empty box 0x40. Larger values are refused and the
        /// box is cleared.
        /// </summary>
        private void txtAscLen_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (!isRead)
            {
                if (txtAscLen.Text.Length > 0)
                {
                    byte outLen = byte.Parse(txtAscLen.Text);
                    if (outLen > 0x3f)
                    {
                        MessageBox.Show(Application.Current.FindResource("LengthCannotGreater63").ToString());
                        txtAscLen.Text = "";
                        return;
                    }
                    else
                    {
                        btConfiguration[8] = (byte)(outLen | 0x40);
                    }
                }
                else
                {
                    btConfiguration[8] = 0x40;
                }
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Hex counterpart of txtAscLen_TextChanged, writing the same byte 8.
        /// </summary>
        private void txtHexLen_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (!isRead)
            {
                if (txtHexLen.Text.Length > 0)
                {
                    byte outLen = byte.Parse(txtHexLen.Text);
                    if (outLen > 0x3f)
                    {
                        MessageBox.Show(Application.Current.FindResource("LengthCannotGreater63").ToString());
                        txtHexLen.Text = "";
                        return;
                    }
                    else
                    {
                        btConfiguration[8] = (byte)(outLen | 0x40);
                    }
                }
                else
                {
                    btConfiguration[8] = 0x40;
                }
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Right-pads the key with '0' to 12 hex characters and copies the six resulting bytes into
        /// bytes 10-15, so "FFFF" stores FF FF 00 00 00 00.
        /// </summary>
        private void txtPassword_TextChanged(object sender, TextChangedEventArgs e)
        {
            if (!isRead)
            {
                String password = txtPassword.Text.PadRight(12, '0');
                Array.Copy(Reader.HexStringToBin(password), 0, btConfiguration, 10, 6);
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        private void lbResult_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            lbResult.Text = "";
        }

        /// <summary>
        /// Only digit keys on the main row or keypad, plus Tab and Backspace, reach the box; every
        /// other key, Delete and the arrows included, is marked handled.
        /// </summary>
        private void txtNumber_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if ((e.Key < Key.D0 || e.Key > Key.D9) && (e.Key < Key.NumPad0 || e.Key > Key.NumPad9))
            {
                if (e.Key != Key.Tab && e.Key != Key.Back)
                {
                    e.Handled = true;
                }
            }
        }

        /// <summary>
        /// Like txtNumber_PreviewKeyDown but also lets keys A to F through, so typed key text holds
        /// only hex digits.
        /// </summary>
        private void txtPassword_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if ((e.Key < Key.D0 || e.Key > Key.D9) && (e.Key < Key.NumPad0 || e.Key > Key.NumPad9)
                && (e.Key < Key.A || e.Key > Key.F))
            {
                if (e.Key != Key.Tab && e.Key != Key.Back)
                {
                    e.Handled = true;
                }
            }
        }

        /// <summary>
        /// Sets byte 9 to 0x10 and forces the ten-digit decimal format (code 0x00 in
        /// rbFormat_Checked); when it has to change that radio it returns before refreshing the
        /// dump.
        /// </summary>
        private void rbUID_Checked(object sender, RoutedEventArgs e)
        {
            if (!isRead)
            {
                btConfiguration[9] = 0x10;
                if (rbDecimalTenFour.IsChecked == false)
                {
                    rbDecimalTenFour.IsChecked = true;
                    return;
                }
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Same as rbUID_Checked, with data type 0x14.
        /// </summary>
        private void rbCid_Checked(object sender, RoutedEventArgs e)
        {
            if (!isRead)
            {
                btConfiguration[9] = 0x14;
                if (rbDecimalTenFour.IsChecked == false)
                {
                    rbDecimalTenFour.IsChecked = true;
                    return;
                }
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Sets byte 9 to 0x13 without forcing a format, so byte 4 keeps its value.
        /// </summary>
        private void rbBankNumber_Checked(object sender, RoutedEventArgs e)
        {
            if (!isRead)
            {
                btConfiguration[9] = 0x13;
                tbSettingData.Text = Reader.BinToHexString(btConfiguration, 16);
            }
        }

        /// <summary>
        /// Hides and empties the length box when input-length mode is left, so a stale length is
        /// not shown the next time it appears.
        /// </summary>
        private void rbAscInputLen_Unchecked(object sender, RoutedEventArgs e)
        {
            gridAscLen.Visibility = Visibility.Hidden;
            txtAscLen.Text = "";
        }

        private void rbHexInputLen_Unchecked(object sender, RoutedEventArgs e)
        {
            gridHexLen.Visibility = Visibility.Hidden;
            txtHexLen.Text = "";
        }

        /// <summary>
        /// Unchecks the UID tab's type and format radios when the sector tab is chosen; the buffer
        /// itself is not changed here.
        /// </summary>
        private void ClearTiUID()
        {
            rbUID.IsChecked = false;
            rbDecimalTenFour.IsChecked = false;
            rbDecimalEightThree.IsChecked = false;
            rbDecimal00EightThree.IsChecked = false;
            rbDecimalEightFourRemove.IsChecked = false;
            rbDecimalSeventeen.IsChecked = false;
            rbHexadecimalEightFour.IsChecked = false;
            rbHexadecimalSixThree.IsChecked = false;
            rbHexadecimal00SixThree.IsChecked = false;
            rbHexadecimalFourteenSeven.IsChecked = false;
            rbHexadecimalSixteenSeven.IsChecked = false;
        }

        /// <summary>
        /// Unchecks the sector tab's output and length radios when the UID tab is chosen; the
        /// buffer itself is not changed here.
        /// </summary>
        private void ClearTiSector()
        {
            rbOutAsc.IsChecked = false;
            rbOutHex.IsChecked = false;
            rbAscBlockLen.IsChecked = false;
            rbAscInputLen.IsChecked = false;
            rbAscOut.IsChecked = false;
            rbHexBlockLen.IsChecked = false;
            rbHexInputLen.IsChecked = false;
        }

        /// <summary>
        /// Flips the mode with dv_convert, passing 0x01 as the second argument and the target mode
        /// as the last. ap is set explicitly after a successful call, so label, colour and control
        /// lock follow the requested mode; on failure only a message is shown.
        /// </summary>
        private void BtnReaderMode_Click(object sender, RoutedEventArgs e)
        {
            if(ap == 0x00)
            {
                if(Reader.dv_convert(icdev, 0x01, out ap, 0x01) == 0x00)
                {
                    ap = 0x01;
                    btnReaderMode.Content = Application.Current.FindResource("ConvertToPassiveMode").ToString();
                    btnReaderMode.Foreground = Brushes.Red;
                    CtrlSetEnable(true);
                    tbResult.Text = Application.Current.FindResource("SwitchedActiveMode").ToString();
                    Reader.dv_beep(icdev, 30);
                }
                else
                {
                    MessageBox.Show(Application.Current.FindResource("FailedSwitchMode").ToString());
                }
            }
            else
            {
                if (Reader.dv_convert(icdev, 0x01, out ap, 0x00) == 0x00)
                {
                    ap = 0x00;
                    btnReaderMode.Content = Application.Current.FindResource("ConvertToActiveMode").ToString();
                    btnReaderMode.Foreground = Brushes.Blue;
                    CtrlSetEnable(false);
                    tbResult.Text = Application.Current.FindResource("SwitchedPassiveMode").ToString();
                    Reader.dv_beep(icdev, 30);
                }
                else
                {
                    MessageBox.Show(Application.Current.FindResource("FailedSwitchMode").ToString());
                }
            }
        }

        /// <summary>
        /// Locks or unlocks the settings tab, the order radios, the prefix and suffix boxes and the
        /// suffix list together; the language radios and the connect, read and write buttons are
        /// not touched.
        /// </summary>
        private void CtrlSetEnable(bool b)
        {
            tcSet.IsEnabled = b;
            rbNormalCode.IsEnabled = b;
            rbFanMa.IsEnabled = b;
            txtBefore.IsEnabled = b;
            txtAfter.IsEnabled = b;
            cbSuffix.IsEnabled = b;
        }

        /// <summary>
        /// Selecting a tab resets the other tab's radios and shows gdOutput only for the UID tab.
        /// Outside a read it also applies defaults: rbUID on the UID tab; on the sector tab sector
        /// 0, block 0, key FFFFFFFFFFFF and ASCII output.
        /// </summary>
        private void TabItem_Selected(object sender, RoutedEventArgs e)
        {
            TabItem ti = sender as TabItem;
            if (ti == tiUid)
            {
                ClearTiSector();
                gdOutput.Visibility = Visibility.Visible;
                if (!isRead)
                {
                    rbUID.IsChecked = true;
                }
            }
            else if (ti == tiSector)
            {
                ClearTiUID();
                gdOutput.Visibility = Visibility.Collapsed;
                if (!isRead)
                {
                    if (txtSector.Text != "0")
                    {
                        txtSector.Text = "0";
                    }
                    if (txtBlock.Text != "0")
                    {
                        txtBlock.Text = "0";
                    }
                    if (txtPassword.Text != "FFFFFFFFFFFF")
                    {
                        txtPassword.Text = "FFFFFFFFFFFF";
                    }
                    rbOutAsc.IsChecked = true;
                }
            }
        }
    }
}
