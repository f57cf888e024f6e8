/*
 * Installs, starts, stops and uninstalls a Windows service named ReaderService from a WPF window.
 * Installing copies the service executable, its config file and four DLLs from the working
 * directory into the 32-bit system folder, then runs the executable's installers inside a separate
 * application domain. Each button handler does its work on a background thread, disables all four
 * buttons and shows a progress text, and the thread re-enables them through the dispatcher when it
 * ends. A successful uninstall sets a flag and closes the window, and on close the copied files
 * are deleted. serviceFilePath is set in Window_Loaded, so the handlers depend on the window
 * having loaded first.
 */
using System;
using System.Collections.Generic;
using System.Configuration.Install;
using System.IO;
using System.Reflection;
using System.ServiceProcess;
using System.Threading;
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;
using System.Globalization;
using ReaderWebPluginSetup.Properties;

namespace ReaderWebPluginSetup
{
    /// <summary>
    /// MainWindow.xaml 的交互逻辑
    /// </summary>
    public partial class MainWindow : Window
    {
        string serviceFilePath;
        /// <summary>
        /// This is the process working directory, which is not necessarily the folder holding the
        /// setup program, and every source file is copied from here.
        /// </summary>
        string currentFolder = Directory.GetCurrentDirectory() + "\\";
        string serviceName = "ReaderService";
        /// <summary>
        /// SystemX86 is SysWOW64 on 64-bit Windows and System32 on 32-bit Windows. The trailing
        /// backslash lets file names be appended directly.
        /// </summary>
        string systemFolder = Environment.GetFolderPath(Environment.SpecialFolder.SystemX86) + "\\";
        string serviceProgram = "ReaderService.exe";
        /// <summary>
        /// Set to false after an install and to true after an uninstall on the same window. Only
        /// Window_Closed reads it, to decide whether to delete the copied files.
        /// </summary>
        bool isUninstall = false;
        /// <summary>
        /// One state dictionary is handed to install and uninstall for the life of the window; each
        /// runs on a copy of it in the installer's own application domain.
        /// </summary>
        System.Collections.IDictionary savedState = new System.Collections.Hashtable();

        public MainWindow()
        {
            InitializeComponent();
            // Only the exact culture name zh-CN gets the Chinese dictionary, and every other
            // culture, zh-TW included, gets English. Each key passed to FindResource must exist in
            // both dictionaries, or the lookup throws.
            if (CultureInfo.CurrentCulture.Name == "zh-CN")
                Application.Current.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("./LanguagesResources/zh-CN.xaml", UriKind.Relative) });
            else
                Application.Current.Resources.MergedDictionaries.Add(new ResourceDictionary() { Source = new Uri("./LanguagesResources/en-US.xaml", UriKind.Relative) });
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // This is the target that the installer loads and that the copy and delete steps use:
            // the system folder path followed by ReaderService.exe.
            serviceFilePath = systemFolder + serviceProgram;
        }
        private void Window_Closed(object sender, EventArgs e)
        {
            // Deletion happens only after an uninstall succeeded in this window. The catch
            // swallows any error, so the first delete that throws, for example on a file still in
            // use, leaves the remaining files in place and shows no message.
            if (isUninstall)
            {
                try
                {
                    File.Delete(systemFolder + "Fleck.dll");
                    File.Delete(systemFolder + "hc_icrf32.dll");
                    File.Delete(systemFolder + "NdefLibrary.dll");
                    File.Delete(systemFolder + "WltRS.dll");
                    File.Delete(serviceFilePath + ".config");
                    File.Delete(serviceFilePath);
                }
                catch
                {
                }
            }
        }
        /// <summary>
        /// Gives a pressed look by shrinking the button by 10 by 2 and the font by 1. The mouse-up
        /// handler restores the sizes.
        /// </summary>
        private void Btn_PreviewMouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            (sender as Button).Width = 120;
            (sender as Button).Height = 26;
            (sender as Button).FontSize = 11;
        }
        private void Btn_PreviewMouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            (sender as Button).Width = 130;
            (sender as Button).Height = 28;
            (sender as Button).FontSize = 12;
        }
        private void BtnInstall_Click(object sender, RoutedEventArgs e)
        {
            // The work runs off the UI thread so the window stays responsive. IsBackground lets
            // the process exit without waiting for this thread.
            new Thread(() =>
            {
                try
                {
                    // An already registered service ends the attempt before any file is copied.
                    // The finally block still re-enables the buttons.
                    if (IsServiceExisted())
                        {
                            MessageBox.Show(Application.Current.FindResource("ServiceExists").ToString());
                            return;
                        }
                        // The files are copied before InstallService because the installer loads
                        // the executable from serviceFilePath. Existing files are overwritten, and
                        // a failed copy stops the sequence with earlier copies left in place.
                        File.Copy(currentFolder + serviceProgram, serviceFilePath, true);
                        File.Copy(currentFolder + serviceProgram + ".config", serviceFilePath + ".config", true);
                        File.Copy(currentFolder + "Fleck.dll", systemFolder + "Fleck.dll", true);
                        File.Copy(currentFolder + "hc_icrf32.dll", systemFolder + "hc_icrf32.dll", true);
                        File.Copy(currentFolder + "NdefLibrary.dll", systemFolder + "NdefLibrary.dll", true);
                        File.Copy(currentFolder + "WltRS.dll", systemFolder + "WltRS.dll", true);
                        InstallService();
                        isUninstall = false;
                        MessageBox.Show(Application.Current.FindResource("InstallServiceSucceeded").ToString());
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
                finally
                {
                    // Controls belong to the UI thread, so they are reset through the dispatcher.
                    // This runs whether the work succeeded or threw.
                    this.Dispatcher.Invoke((Action)(() =>
                    {
                        ButtonEnable(true);
                        tbResult.Text = "";
                    }), null);
                }
            })
            { IsBackground = true }.Start();
            // These lines run on the UI thread after Start. The worker's Dispatcher.Invoke cannot
            // be handled until this handler returns, so disabling the buttons always comes before
            // re-enabling them.
            ButtonEnable(false);
            tbResult.Text = Application.Current.FindResource("InstallingService").ToString();
        }
        private void BtnStart_Click(object sender, RoutedEventArgs e)
        {
            new Thread(() =>
            {
                try
                {
                    if (IsServiceExisted())
                    {
                        // The success message follows any normal return. A service that is already
                        // running, or in a state other than Stopped or StopPending, gets no Start
                        // call but still gets the message.
                        ServiceStart();
                        MessageBox.Show(Application.Current.FindResource("ServiceHasStarted").ToString());
                    }
                    else
                        MessageBox.Show(Application.Current.FindResource("ServiceNotExist").ToString());
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
                finally
                {
                    this.Dispatcher.Invoke((Action)(() =>
                    {
                        ButtonEnable(true);
                        tbResult.Text = "";
                    }), null);
                }
            })
            { IsBackground = true }.Start();
            ButtonEnable(false);
            tbResult.Text = Application.Current.FindResource("StartingService").ToString();
        }
        private void BtnStop_Click(object sender, RoutedEventArgs e)
        {
            new Thread(() =>
            {
                try
                {
                    if (IsServiceExisted())
                    {
                        // In the same way, a service that is not Running or StartPending gets no
                        // Stop call but still gets the stopped message.
                        ServiceStop();
                        MessageBox.Show(Application.Current.FindResource("ServiceHasStopped").ToString());
                    }
                    else
                        MessageBox.Show(Application.Current.FindResource("ServiceNotExist").ToString());
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
                finally
                {
                    this.Dispatcher.Invoke((Action)(() =>
                    {
                        ButtonEnable(true);
                        tbResult.Text = "";
                    }), null);
                }
            })
            { IsBackground = true }.Start();
            ButtonEnable(false);
            tbResult.Text = Application.Current.FindResource("StoppingService").ToString();
        }
        private void BtnUninstall_Click(object sender, RoutedEventArgs e)
        {
            new Thread(() =>
            {
                try
                {
                    if (IsServiceExisted())
                    {
                        UninstallService();
                        // The flag is set only after UninstallService returns without throwing.
                        isUninstall = true;
                        MessageBox.Show(Application.Current.FindResource("ServiceHasUninstalled").ToString());
                    }
                    else
                        MessageBox.Show(Application.Current.FindResource("ServiceNotExist").ToString());
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
                finally
                {
                    this.Dispatcher.Invoke((Action)(() =>
                    {
                        tbResult.Text = "";
                        ButtonEnable(true);
                        // The window closes whether or not the uninstall succeeded. Closing raises
                        // Window_Closed, which deletes files only when isUninstall is true.
                        this.Close();
                    }), null);
                }
            })
            { IsBackground = true }.Start();
            ButtonEnable(false);
            tbResult.Text = Application.Current.FindResource("UninstallingService").ToString();
        }

        #region 服务安装、启动、停止、卸载
        /// <summary>
        /// 判断服务是否已安装
        /// </summary>
        /// <returns></returns>
        bool IsServiceExisted()
        {
            try
            {
                ServiceController[] services = ServiceController.GetServices();
                foreach (ServiceController s in services)
                {
                    // The comparison ignores letter case, so a service named readerservice also
                    // counts as existing.
                    if (s.ServiceName.ToLower() == serviceName.ToLower())
                        return true;
                }
                return false;
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        /// <summary>
        /// 安装服务
        /// </summary>
        void InstallService()
        {
            try
            {
                RunInstaller(true);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        /// <summary>
        /// 卸载服务
        /// </summary>
        void UninstallService()
        {
            try
            {
                RunInstaller(false);
            }
            catch (Exception ex)
            {
                throw ex;
            }
            finally
            {
                GC.Collect();
            }
        }
        /// <summary>
        /// The installer loads the service executable into the application domain it runs in. It runs
        /// in a domain of its own, unloaded afterwards, so this process keeps no hold on the file and
        /// Window_Closed can delete it after an uninstall.
        /// </summary>
        void RunInstaller(bool install)
        {
            // A fresh domain is created for every install or uninstall, named after the service.
            AppDomain domain = AppDomain.CreateDomain(serviceName);
            try
            {
                // The three values are read back by name in RunInstallerInDomain, so these keys
                // must match there.
                domain.SetData("path", serviceFilePath);
                domain.SetData("state", savedState);
                domain.SetData("install", install);
                // The callback is a static method, so no instance of this window has to cross into
                // the other domain.
                domain.DoCallBack(RunInstallerInDomain);
            }
            finally
            {
                // Unload sits in finally, so the domain, and with it any loaded service assembly,
                // is released even when the installer throws.
                AppDomain.Unload(domain);
            }
        }
        /// <summary>
        /// Runs inside the new domain and gets its inputs only from the domain data set by
        /// RunInstaller. An install is followed by Commit on the same state, while an uninstall is
        /// a single call.
        /// </summary>
        static void RunInstallerInDomain()
        {
            AppDomain domain = AppDomain.CurrentDomain;
            System.Collections.IDictionary savedState = (System.Collections.IDictionary)domain.GetData("state");
            using (AssemblyInstaller installer = new AssemblyInstaller())
            {
                // This gives the installation its own install context rather than the calling one.
                installer.UseNewContext = true;
                installer.Path = (string)domain.GetData("path");
                if ((bool)domain.GetData("install"))
                {
                    installer.Install(savedState);
                    installer.Commit(savedState);
                }
                else
                    installer.Uninstall(savedState);
            }
        }
        /// <summary>
        /// 启动服务
        /// </summary>
        void ServiceStart()
        {
            try
            {
                // The ServiceController status query needs the service to exist. Both callers
                // check IsServiceExisted first.
                using (ServiceController sc = new ServiceController(serviceName))
                {
                    // Start is only requested from the Stopped state. A service that is stopping is
                    // waited for first; a wait that runs out throws to the caller.
                    if (sc.Status == ServiceControllerStatus.StopPending)
                        sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30));
                    if (sc.Status == ServiceControllerStatus.Stopped)
                        sc.Start();
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        /// <summary>
        /// 停止服务
        /// </summary>
        void ServiceStop()
        {
            try
            {
                using (ServiceController sc = new ServiceController(serviceName))
                {
                    // Stop is only requested while the service is Running. A service that is starting
                    // is waited for first; a wait that runs out throws to the caller. Start does not
                    // wait for the service to reach Running, and Stop does not wait for it to reach
                    // Stopped.
                    if (sc.Status == ServiceControllerStatus.StartPending)
                        sc.WaitForStatus(ServiceControllerStatus.Running, TimeSpan.FromSeconds(30));
                    if (sc.Status == ServiceControllerStatus.Running)
                        sc.Stop();
                }
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
        #endregion
        /// <summary>
        /// All four buttons are switched together, so only one operation can be started at a time
        /// from this window.
        /// </summary>
        private void ButtonEnable(bool b)
        {
            btnInstall.IsEnabled = b;
            btnStart.IsEnabled = b;
            btnStop.IsEnabled = b;
            btnUninstall.IsEnabled = b;
        }

        //暂时备用，安装服务
        public void InstallServer(string AssemblyFile, bool Install = true)
        {
            // Unlike RunInstaller, this loads the assembly into the current application domain, so
            // the file stays loaded for the life of the process.
            TransactedInstaller transactedInstaller = new TransactedInstaller();
            List<string> CmdLine = new List<string>();

            Assembly assembly;
            // A string containing Version, Culture and PublicKeyToken is treated as an assembly
            // display name and loaded by identity. Anything else is treated as a file path.
            if (AssemblyFile.Contains("Version") && AssemblyFile.Contains("Culture")
                                                     && AssemblyFile.Contains("PublicKeyToken"))
            {
                assembly = Assembly.Load(AssemblyFile);
            }
            else
            {
                assembly = Assembly.LoadFrom(AssemblyFile);
            }

            //AssemblyInstaller:实现宿主进程中的服务安装
            var assemblyInstaller = new AssemblyInstaller(assembly, CmdLine.ToArray());
            transactedInstaller.Installers.Add(assemblyInstaller);
            // The log goes to log.txt, relative to the working directory, and the command line is
            // empty.
            transactedInstaller.Context = new InstallContext("log.txt", CmdLine.ToArray());
            try
            {
                System.Collections.IDictionary state = new System.Collections.Hashtable();
                // An install starts from a new empty state. An uninstall passes null instead of
                // the state saved by an earlier install.
                if (Install)
                    transactedInstaller.Install(state);
                else
                    transactedInstaller.Uninstall(null);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }
    }
}
