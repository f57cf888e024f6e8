/*
 * Drives a card reader from a WPF window: Connect opens the device and shows its version text,
 * Read asks for the three stripe tracks, and Disconnect closes the device. All three buttons share
 * the handle kept in icdev, so Connect has to succeed before the other two can reach a device.
 * Every failure status goes through GetErrMsg with the language set when the window loads, and the
 * result is shown in tbResult.
 */
using System;
using System.Globalization;
using System.Text;
using System.Windows;

namespace _160ReaderSetting.MagneticStripeSettings
{
    /// <summary>
    /// MagneticStripe.xaml 的交互逻辑
    /// </summary>
    public partial class MagneticStripe : Window
    {
        /// <summary>
        /// Stays IntPtr.Zero until Connect is clicked. After that it holds hc_init's raw result,
        /// even when that result is not a usable handle, and the other handlers pass it on
        /// unchanged.
        /// </summary>
        private IntPtr icdev = IntPtr.Zero;
        //language: 0->中文  1->英文
        private short language;
        public MagneticStripe()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Loads the language dictionary the same way the RadioFrequency window does; language is the
        /// index passed to GetErrMsg.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            if (CultureInfo.CurrentCulture.Name == "zh-CN")
            {
                Application.Current.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("./zh-CN.xaml", UriKind.Relative) });
                language = 0;
            }
            else
            {
                Application.Current.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("./en-US.xaml", UriKind.Relative) });
                language = 1;
            }
        }

        private void btnConnectDevice_Click(object sender, RoutedEventArgs e)
        {
            icdev = Reader.hc_init(100, 9600);

            // A positive value is used as a handle. Zero or below is treated as a status code,
            // narrowed to short and shown through GetErrMsg below.
            if (icdev.ToInt32() > 0)
            {
                byte[] buffer = new byte[32];
                if (Reader.srd_ver(icdev, 0x00, buffer) == 0)
                    tbResult.Text = Encoding.Default.GetString(buffer).Replace("\0", "");
                Reader.dv_beep(icdev, 30);
                return;
            }
            tbResult.Text = Reader.GetErrMsg(language, (short)icdev.ToInt32());
        }

        private void btnDisConnectDevice_Click(object sender, RoutedEventArgs e)
        {
            short result = Reader.hc_exit(icdev);
            if (result == 0)
                tbResult.Text = Application.Current.FindResource("DisconnectSucceeded").ToString();
            else
                tbResult.Text = Reader.GetErrMsg(language, result);
        }

        /// <summary>
        /// Waits up to the timeout for a swiped card and shows each track cut to the length the
        /// reader reports.
        /// </summary>
        private void btnReadCard_Click(object sender, RoutedEventArgs e)
        {
            byte len1, len2, len3;
            // A track length arrives as a byte, at most 255, so 257 bytes hold any reported track.
            byte[] track1 = new byte[257];
            byte[] track2 = new byte[257];
            byte[] track3 = new byte[257];
            short st = Reader.read_magnetic_card(icdev, 30, out len1, track1, out len2, track2, out len3, track3);
            if (st == 0)
            {
                txtTrack1.Text = Encoding.Default.GetString(track1, 0, len1);
                txtTrack2.Text = Encoding.Default.GetString(track2, 0, len2);
                txtTrack3.Text = Encoding.Default.GetString(track3, 0, len3);
                tbResult.Text = Application.Current.FindResource("ReadCardSucceeded").ToString();
                Reader.dv_beep(icdev, 30);
            }
            else
            {
                // Clearing the tracks keeps text from an earlier successful read from sitting
                // beside the new error.
                txtTrack1.Text = txtTrack2.Text = txtTrack3.Text = "";
                tbResult.Text = Reader.GetErrMsg(language, st);
            }
        }
    }
}
