/*
 * Lets the user choose a reader mode with radio buttons: OK opens the settings window that matches
 * the choice and closes this one, while Cancel only closes this one.
 */
using System.Windows;
using System.Windows.Controls;

namespace _160ReaderSetting
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {

        public MainWindow()
        {
            InitializeComponent();
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
        }

        private void BtnCancel_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }

        private void BtnOk_Click(object sender, RoutedEventArgs e)
        {
            // IsChecked is a nullable bool, so it is compared with true; if neither button is
            // checked, no settings window opens but this window still closes.
            if (rbtnRf.IsChecked == true)
            {
                RadioFrequencySettings.RadioFrequency rf = new RadioFrequencySettings.RadioFrequency();
                rf.Show();

            }
            else if (rbtnMs.IsChecked == true)
            {
                MagneticStripeSettings.MagneticStripe ms = new MagneticStripeSettings.MagneticStripe();
                ms.Show();
            }
            this.Close();
        }
    }
}
