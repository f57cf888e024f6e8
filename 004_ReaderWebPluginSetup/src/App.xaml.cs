using System.Windows;

namespace ReaderWebPluginSetup
{
    public partial class App : Application
    {
    }
}
