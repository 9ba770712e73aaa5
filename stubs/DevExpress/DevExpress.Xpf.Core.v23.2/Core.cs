// Stand-ins for DevExpress.Xpf.Core (v23.2) as the program uses it: DXWindow, DXMessageBox,
// DXSplashScreen, SplashScreenClosingMode, ApplicationThemeHelper, ThemeManager, DXTabControl,
// DXTabItem and TabControlSelectionChangedEventArgs. Plain WPF classes; no themes are rendered.
using System;
using System.Windows;
using System.Windows.Controls;

namespace DevExpress.Xpf.Core
{
    /// <summary>Stand-in for DevExpress.Xpf.Core.DXWindow: a plain WPF window.</summary>
    public class DXWindow : Window
    {
    }

    /// <summary>
    /// Stand-in for DevExpress.Xpf.Core.DXMessageBox: shows a WPF MessageBox. The one- and two-argument
    /// forms (an OK box whose result no caller reads) return nothing, so a method that only calls them
    /// names no WPF type and can still be JIT-compiled where WPF is absent (Mono tests).
    /// </summary>
    public static class DXMessageBox
    {
        public static void Show(string messageBoxText) => Box.Show(messageBoxText, "");
        public static void Show(string messageBoxText, string caption) => Box.Show(messageBoxText, caption);
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button) => MessageBox.Show(messageBoxText, caption, button);
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon) => MessageBox.Show(messageBoxText, caption, button, icon);
        public static MessageBoxResult Show(string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon, MessageBoxResult defaultResult) => MessageBox.Show(messageBoxText, caption, button, icon, defaultResult);
        public static MessageBoxResult Show(Window owner, string messageBoxText, string caption, MessageBoxButton button, MessageBoxImage icon) => MessageBox.Show(owner, messageBoxText, caption, button, icon);

        private static class Box
        {
            public static void Show(string text, string caption) => MessageBox.Show(text, caption);
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Core.SplashScreenClosingMode.</summary>
    public enum SplashScreenClosingMode { Default, OnParentClosed, ManualClose }

    /// <summary>
    /// Stand-in for DevExpress.Xpf.Core.DXSplashScreen: shows a plain window (the splash type itself
    /// when it is a Window, else a borderless window holding it) on a thread of its own, so it keeps
    /// painting while the caller works and can be driven from any thread; SetState puts the state in
    /// the window's DataContext; Close closes it. The active flag is a plain field, so IsActive and
    /// Close touch no WPF type while no splash is shown.
    /// </summary>
    public static class DXSplashScreen
    {
        private static object splash;

        public static bool IsActive => splash != null;

        public static void Show<T>(WindowStartupLocation startupLocation = WindowStartupLocation.CenterScreen, Window owner = null, SplashScreenClosingMode closingMode = SplashScreenClosingMode.Default) where T : new()
        {
            if (splash != null) Close();
            var ready = new System.Threading.ManualResetEventSlim();
            Window window = null;
            Exception error = null;
            var thread = new System.Threading.Thread(() =>
            {
                try
                {
                    object content = new T();
                    var w = content as Window ?? new Window { Content = content, WindowStyle = WindowStyle.None, SizeToContent = SizeToContent.WidthAndHeight, ResizeMode = ResizeMode.NoResize, ShowInTaskbar = false };
                    w.WindowStartupLocation = startupLocation == WindowStartupLocation.CenterOwner ? WindowStartupLocation.CenterScreen : startupLocation;
                    w.Topmost = true;
                    w.Closed += (s, e) => System.Windows.Threading.Dispatcher.CurrentDispatcher.BeginInvokeShutdown(System.Windows.Threading.DispatcherPriority.Background);
                    w.Show();
                    window = w;
                }
                catch (Exception ex) { error = ex; }
                finally { ready.Set(); }
                if (window != null) System.Windows.Threading.Dispatcher.Run();
            });
            thread.SetApartmentState(System.Threading.ApartmentState.STA);
            thread.IsBackground = true;
            thread.Start();
            ready.Wait();
            if (error != null) throw error;
            splash = window;
        }

        public static void SetState(object state)
        {
            if (splash != null) SplashWindow.SetState(splash, state);
        }

        public static void Close()
        {
            if (splash == null) return;
            var s = splash;
            splash = null;
            SplashWindow.Close(s);
        }

        private static class SplashWindow
        {
            public static void SetState(object w, object state) { var win = (Window)w; win.Dispatcher.BeginInvoke(new Action(() => win.DataContext = state)); }
            public static void Close(object w) { var win = (Window)w; win.Dispatcher.BeginInvoke(new Action(win.Close)); }
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Core.ApplicationThemeHelper: only keeps the theme name.</summary>
    public static class ApplicationThemeHelper
    {
        public static string ApplicationThemeName { get; set; }

        /// <summary>Copies the kept name to ThemeManager.ApplicationThemeName; nothing is restyled.</summary>
        public static void UpdateApplicationThemeName()
        {
            ThemeManager.ApplicationThemeName = ApplicationThemeName;
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Core.ThemeManager: the ThemeName attached property is kept, not applied.</summary>
    public static class ThemeManager
    {
        public static string ApplicationThemeName { get; set; }

        public static readonly DependencyProperty ThemeNameProperty =
            DependencyProperty.RegisterAttached("ThemeName", typeof(string), typeof(ThemeManager), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.Inherits));

        public static string GetThemeName(DependencyObject d) => (string)d.GetValue(ThemeNameProperty);
        public static void SetThemeName(DependencyObject d, string value) => d.SetValue(ThemeNameProperty, value);
    }

    /// <summary>Stand-in for DevExpress.Xpf.Core.TabControlSelectionChangedEventArgs.</summary>
    public class TabControlSelectionChangedEventArgs : EventArgs
    {
        public TabControlSelectionChangedEventArgs(int oldSelectedIndex, int newSelectedIndex, object oldSelectedItem, object newSelectedItem)
        {
            OldSelectedIndex = oldSelectedIndex; NewSelectedIndex = newSelectedIndex;
            OldSelectedItem = oldSelectedItem; NewSelectedItem = newSelectedItem;
        }
        public int OldSelectedIndex { get; }
        public int NewSelectedIndex { get; }
        public object OldSelectedItem { get; }
        public object NewSelectedItem { get; }
    }

    public delegate void TabControlSelectionChangedEventHandler(object sender, TabControlSelectionChangedEventArgs e);

    /// <summary>
    /// Stand-in for DevExpress.Xpf.Core.DXTabControl: a WPF TabControl whose SelectionChanged passes
    /// TabControlSelectionChangedEventArgs, with SelectedContainer (the selected DXTabItem).
    /// </summary>
    public class DXTabControl : TabControl
    {
        private int lastIndex = -1;
        private object lastItem;

        public DXTabControl()
        {
            base.SelectionChanged += (s, e) =>
            {
                if (!ReferenceEquals(e.OriginalSource, this)) return;
                var args = new TabControlSelectionChangedEventArgs(lastIndex, SelectedIndex, lastItem, SelectedItem);
                lastIndex = SelectedIndex; lastItem = SelectedItem;
                SelectionChanged?.Invoke(this, args);
            };
        }

        public new event TabControlSelectionChangedEventHandler SelectionChanged;

        public FrameworkElement SelectedContainer
        {
            get => ItemContainerGenerator.ContainerFromItem(SelectedItem) as FrameworkElement ?? SelectedItem as FrameworkElement;
            set => SelectedItem = value is DXTabItem && Items.Contains(value) ? value : ItemContainerGenerator.ItemFromContainer(value);
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Core.DXTabItem: a WPF TabItem.</summary>
    public class DXTabItem : TabItem
    {
    }
}
