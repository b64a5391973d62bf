using System.Windows;

namespace MP40ENTV
{
    /// <summary>
    /// Started by Windows as a screensaver: /s shows it, /c configures it; anything else, such as
    /// the /p preview, ends. Forms like "/c:1234" count by their first two characters.
    /// </summary>
    public partial class App : Application
    {
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            string mode = e.Args.Length > 0 ? e.Args[0].Trim().ToLowerInvariant() : "";
            if (mode.Length > 2) mode = mode.Substring(0, 2);

            switch (mode)
            {
                case "/s":
                    MainWindow window = new MainWindow(true);
                    window.WindowStyle = WindowStyle.None;
                    window.WindowState = WindowState.Maximized;
                    window.Topmost = true;
                    window.Show();
                    break;
                case "/c":
                    MessageBox.Show("The configuration settings are synchronized automatically with your MessagePoint server. Make sure that your MessagePoint Sync application is running. ", modVersionSpecific._ProgramName, MessageBoxButton.OK, MessageBoxImage.Information);
                    Shutdown();
                    break;
                default:
                    Shutdown();
                    break;
            }
        }
    }
}
