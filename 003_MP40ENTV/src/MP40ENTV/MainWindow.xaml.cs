/*
 * Plays a muted, looping background video and scrolls a ticker text across it, with every setting
 * read from an INI file in the user's application-data folder. The constructor loads the media and
 * text settings and hooks the animation's Completed event. The first animation waits for Loaded,
 * because it needs the window's and the text's actual sizes. When a pass completes, the ticker
 * text is re-read and the animation restarts, so changes to the INI show up on the next pass.
 * Mouse movement of more than 50 pixels shuts the application down.
 */
using System;
using System.IO;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;

namespace MP40ENTV
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        /// <summary>
        /// Reference point for mouse movement; (0,0) means no point has been stored yet.
        /// </summary>
        private double prevX = 0;
        private double prevY = 0;
        /// <summary>
        /// Running total of the distances measured from the reference point.
        /// </summary>
        private double MouseMovePixelCount = 0;
        private INI ini;
        /// <summary>
        /// When true, the constructor's media load reports a view to the server.
        /// </summary>
        private bool _CountViews;

        /// <summary>
        /// INI File Name
        /// </summary>
        private string ccINIFile = Path.Combine(Path.GetFullPath(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)), "ValneRio\\" + modVersionSpecific._ProductCode + ".INI");
        // Render The Animated Text
        DoubleAnimation doubleAnimation = new DoubleAnimation();

        public MainWindow(bool CountViews)
        {
            _CountViews = CountViews;
            InitializeComponent();

            // The INI is read before anything else because the media and the text come only from
            // it.
            ini = new INI(ccINIFile);

            if (ini != null)
            {
                SetUIContent();
                doubleAnimation.Completed += DoubleAnimation_Completed;
                this.Loaded += MainWindow_Loaded;
            }
        }

        private void MainWindow_Loaded(object sender, RoutedEventArgs e)
        {
            RefreshTextAnimation();
        }

        /// <summary>
        /// Get The Animated Property For The Ticker Direction
        /// </summary>
        private DependencyProperty GetTextDirection(int direction)
        {
            switch (direction)
            {
                // Right To Left
                case 0:
                    AnimatedText.FlowDirection = FlowDirection.LeftToRight;
                    return Canvas.LeftProperty;

                // Left To Right
                case 1:
                    AnimatedText.FlowDirection = FlowDirection.RightToLeft;
                    return Canvas.RightProperty;

                default:
                    AnimatedText.FlowDirection = FlowDirection.LeftToRight;
                    return Canvas.LeftProperty;
            }
        }

        /// <summary>
        /// The text is re-applied only when TickerText is non-empty and differs from what is shown;
        /// an emptied setting keeps the old text scrolling.
        /// </summary>
        private void DoubleAnimation_Completed(object sender, EventArgs e)
        {
            if (!String.IsNullOrEmpty(ini.Read("TickerText", "Ticker")) && ini.Read("TickerText", "Ticker") != AnimatedText.Text) {
                SetTextContent();
                RefreshTextAnimation();
            } else {
                RefreshTextAnimation();
            }
        }

        private void RefreshTextAnimation() 
        {
            // The text starts just past the window's far edge and ends once its full width has
            // left. Example: a 1920-wide window and 480-wide text animate from 1920 to -480.
            doubleAnimation.From = this.ActualWidth;
            doubleAnimation.To = -AnimatedText.ActualWidth;
            // TickerSpeed is pixels per second: (480 + 1920) / 100 gives a 24-second pass.
            doubleAnimation.Duration = TimeSpan.FromSeconds((AnimatedText.ActualWidth + this.ActualWidth) / Convert.ToDouble(ini.Read("TickerSpeed", "Ticker")));
            AnimatedText.Margin = new Thickness(0, UpdateTextPosition(ini.Read("TickerHorizontalPosition", "Ticker")), 0, 0);
            AnimatedText.BeginAnimation(GetTextDirection(Convert.ToInt32(ini.Read("TickerDirection", "Ticker"))), doubleAnimation);
        }

        private void SetUIContent()
        {
            SetMediaContent();
            SetTextContent();
        }

        private async void SetMediaContent()
        {
    
            // The player is given a copy named ScreenSaverFile plus the original extension, in the
            // same folder as the cached file.
            string fileName = ini.Read("CachedActiveFile", "ScreenSaver");
            string ext = Path.GetExtension(fileName);
            String fileNameV = Path.Combine(Path.GetDirectoryName(fileName), "ScreenSaverFile" + ext);

            // Only Copy If The File Date/Time Changes
            if (System.IO.File.Exists(fileName))
            {
                bool DoCopy = false;
                if (!System.IO.File.Exists(fileNameV))
                {
                    DoCopy = true;
                }
                else
                {
                    FileInfo NewFileInfo = new FileInfo(fileName);
                    FileInfo OldFileInfo = new FileInfo(fileNameV);
                    // The copy is refreshed only when it is missing or the source has a newer
                    // write time.
                    if (NewFileInfo.LastWriteTimeUtc > OldFileInfo.LastWriteTimeUtc)
                    {
                        DoCopy = true;
                    }
                }
                if (DoCopy)
                {
                    if (System.IO.File.Exists(fileNameV))
                    {
                        System.IO.File.Delete(fileNameV);
                    }
                    System.IO.File.Copy(fileName, fileNameV);
                }
            }
            // The source is set to the copy path even when the cached file does not exist.
            MediaBackgroud.Source = new Uri(fileNameV);

            MediaBackgroud.IsMuted = true;

            if (_CountViews)
            {
                try
                {
                    // A bad FileID or a network failure is swallowed, so the screen still shows.
                    int FileID = Convert.ToInt32(ini.Read("FileID", "ScreenSaver"));
                    await IncementMPViewCountAsync(FileID);
                }
                catch
                {
                    // Dont do anything
                }
            }
        }

        public Task IncementMPViewCountAsync(int FileID)
        {
            // The blocking download runs on the thread pool so the UI thread keeps animating.
            return Task.Run(() => {
                IncementMPViewCount(FileID);
            });
        }

        public void IncementMPViewCount(int FileID)
        {
            // Server is prefixed as-is, so the INI value must end with a slash. The response body
            // is discarded.
            string address = Server + "api/ClientAppApi/IncrementVideo?FileID=" + FileID.ToString();

            using (System.Net.WebClient client = new System.Net.WebClient())
            {
                client.DownloadString(address);
            }
        }

        private string Server
        {
            get
            {
                return ini.Read("Server", "Connection");
            }
        }

        private void SetTextContent() 
        {
            BrushConverter bc = new BrushConverter();
            // TickerColor accepts any string BrushConverter parses, such as a color name or a
            // #AARRGGBB value.
            AnimatedText.Foreground = (SolidColorBrush)bc.ConvertFrom(ini.Read("TickerColor", "Ticker"));
            AnimatedText.FontSize = Convert.ToDouble(ini.Read("TickerFontSize", "Ticker"));
            AnimatedText.FontFamily = new System.Windows.Media.FontFamily(ini.Read("TickerFontFamily", "Ticker"));
            AnimatedText.Text = ini.Read("TickerText", "Ticker");
        }

        /// <summary>
        /// Returns the top margin for the codes T, C or B; any other value gives 0. Example: with a
        /// 1080-high window and 60-high text, C gives 540 - 50 = 490 and B gives 1080 - 60 - 20 =
        /// 1000.
        /// </summary>
        private double UpdateTextPosition(String position) 
        {
            double textPosition = 0;

            switch (position) 
            {
                // Top
                case "T":
                    textPosition = 20;
                    break;
                // Center
                case "C":
                    textPosition = (this.ActualHeight / 2) - (AnimatedText.ActualHeight - 10);
                    break;
                // Bottom
                case "B":
                    textPosition = this.ActualHeight - AnimatedText.ActualHeight - 20;
                    break;
            }
            return textPosition;
        }

        private void MediaBackgroud_MediaEnded(object sender, RoutedEventArgs e)
        {
            // Rewinding on each end makes the video loop.
            MediaBackgroud.Position = new System.TimeSpan(0); 

            // Picks up ticker text added to the INI while the text was blank.
            if (String.IsNullOrEmpty(AnimatedText.Text) && !String.IsNullOrEmpty(ini.Read("TickerText", "Ticker"))) 
            {
                SetTextContent();
                RefreshTextAnimation();
            }
        }

        private void RefreshBackgroundMedia() 
        {
            string fileName = ini.Read("CachedActiveFile", "ScreenSaver");

            if (!String.IsNullOrEmpty(fileName) && fileName != MediaBackgroud.Source.OriginalString) 
            {
                if (System.IO.File.Exists(fileName)) 
                {
                    SetMediaContent();
                }
            } else {
                MediaBackgroud.Position = new System.TimeSpan(0);
            }
        }
                
        private void Window_MouseMove(object sender, MouseEventArgs e)
        {
            System.Windows.Point p = e.GetPosition(MainGrid);    // No offset required
            // A first event landing exactly at (0,0) is also treated as the first point.
            if (prevX == 0 && prevY == 0)
            {
                // First go through
                prevX = p.X;
                prevY = p.Y;
                return;
            }
            double dist = GetDistance(p.X, p.Y);
            // A jump of more than 50 px from the first stored point closes the app.
            if (dist > 50)
            {      // if too big; kill
                Application.Current.Shutdown();
                return;  // safety
            }
            // The total counts each move's distance from the first point. Example: moves measuring
            // 10, 20 and 25 sum to 55 and close the app, although none alone exceeds 50.
            MouseMovePixelCount += dist;
            if (MouseMovePixelCount > 50)
            {
                Application.Current.Shutdown();
            }
        }
        /// <summary>
        /// Returns the distance in pixels from the first stored point.
        /// </summary>
        private double GetDistance(double x, double y)
        {
            return Math.Sqrt(Math.Pow(prevX - x, 2) + Math.Pow(prevY - y, 2));
        }
    }
}
