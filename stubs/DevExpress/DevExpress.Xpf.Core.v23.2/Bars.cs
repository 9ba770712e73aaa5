// Stand-ins for DevExpress.Xpf.Bars (v23.2) as the program uses it: BarManager, Bar, BarDockInfo,
// ToolBarControl, the bar items (BarItem, BarButtonItem, BarCheckItem, BarEditItem, BarStaticItem,
// BarSubItem), their links and ItemClickEventArgs. BarManager and ToolBarControl show their items
// as plain WPF buttons; clicking one raises the item's ItemClick (a BarSubItem's opens its links as a menu).
using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;
using DevExpress.Xpf.Editors.Settings;

namespace DevExpress.Xpf.Bars
{
    /// <summary>Stand-in for DevExpress.Xpf.Bars.ItemClickEventArgs: the clicked item and link.</summary>
    public class ItemClickEventArgs : RoutedEventArgs
    {
        public ItemClickEventArgs(BarItem item, BarItemLinkBase link) { Item = item; Link = link; }
        public BarItem Item { get; }
        public BarItemLinkBase Link { get; }
    }

    public delegate void ItemClickEventHandler(object sender, ItemClickEventArgs e);

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarItem: a command of a bar (Content, Glyph, Hint, IsVisible, ItemClick).</summary>
    public class BarItem : FrameworkContentElement
    {
        public static readonly DependencyProperty ContentProperty = DependencyProperty.Register("Content", typeof(object), typeof(BarItem));
        public static readonly DependencyProperty GlyphProperty = DependencyProperty.Register("Glyph", typeof(ImageSource), typeof(BarItem));
        public static readonly DependencyProperty LargeGlyphProperty = DependencyProperty.Register("LargeGlyph", typeof(ImageSource), typeof(BarItem));
        public static readonly DependencyProperty HintProperty = DependencyProperty.Register("Hint", typeof(object), typeof(BarItem));
        public static readonly DependencyProperty IsVisibleProperty = DependencyProperty.Register("IsVisible", typeof(bool), typeof(BarItem), new PropertyMetadata(true));
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register("Command", typeof(ICommand), typeof(BarItem));
        public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register("CommandParameter", typeof(object), typeof(BarItem));

        public object Content { get => GetValue(ContentProperty); set => SetValue(ContentProperty, value); }
        public ImageSource Glyph { get => (ImageSource)GetValue(GlyphProperty); set => SetValue(GlyphProperty, value); }
        public ImageSource LargeGlyph { get => (ImageSource)GetValue(LargeGlyphProperty); set => SetValue(LargeGlyphProperty, value); }
        public object Hint { get => GetValue(HintProperty); set => SetValue(HintProperty, value); }
        public bool IsVisible { get => (bool)GetValue(IsVisibleProperty); set => SetValue(IsVisibleProperty, value); }
        public ICommand Command { get => (ICommand)GetValue(CommandProperty); set => SetValue(CommandProperty, value); }
        public object CommandParameter { get => GetValue(CommandParameterProperty); set => SetValue(CommandParameterProperty, value); }

        public event ItemClickEventHandler ItemClick;

        /// <summary>Does what a click does: raises ItemClick and runs Command.</summary>
        public virtual void PerformClick(BarItemLinkBase link = null)
        {
            if (!IsEnabled) return;
            OnClick();
            ItemClick?.Invoke(this, new ItemClickEventArgs(this, link));
            var cmd = Command;
            if (cmd != null && cmd.CanExecute(CommandParameter)) cmd.Execute(CommandParameter);
        }

        protected virtual void OnClick() { }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarButtonItem.</summary>
    public class BarButtonItem : BarItem { }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarCheckItem: a click toggles IsChecked.</summary>
    public class BarCheckItem : BarItem
    {
        public static readonly DependencyProperty IsCheckedProperty = DependencyProperty.Register("IsChecked", typeof(bool?), typeof(BarCheckItem),
            new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));
        public bool? IsChecked { get => (bool?)GetValue(IsCheckedProperty); set => SetValue(IsCheckedProperty, value); }
        protected override void OnClick() => IsChecked = IsChecked != true;
    }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarEditItem: an editor in a bar (EditValue, EditSettings).</summary>
    public class BarEditItem : BarItem
    {
        /// <summary>
        /// EditSettings is kept but no editor is shown. ButtonFor gives a BarEditItem a plain
        /// button bound to Content, so EditValue changes only from code or bindings, while
        /// DevExpress draws the editor its EditSettings describe.
        /// </summary>
        public static readonly DependencyProperty EditValueProperty = DependencyProperty.Register("EditValue", typeof(object), typeof(BarEditItem),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((BarEditItem)d).EditValueChanged?.Invoke(d, new RoutedEventArgs())));
        public static readonly DependencyProperty EditSettingsProperty = DependencyProperty.Register("EditSettings", typeof(BaseEditSettings), typeof(BarEditItem));
        public object EditValue { get => GetValue(EditValueProperty); set => SetValue(EditValueProperty, value); }
        public BaseEditSettings EditSettings { get => (BaseEditSettings)GetValue(EditSettingsProperty); set => SetValue(EditSettingsProperty, value); }
        public double EditWidth { get; set; } = double.NaN;
        public event RoutedEventHandler EditValueChanged;
    }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarStaticItem: a text in a bar.</summary>
    public class BarStaticItem : BarItem { }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarSubItem: a drop-down holding links.</summary>
    public class BarSubItem : BarItem
    {
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarItemCollection.</summary>
    public class BarItemCollection : ObservableCollection<BarItem> { }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarItemLinkBase: a place of an item in a bar.</summary>
    public class BarItemLinkBase : FrameworkContentElement
    {
        public static readonly DependencyProperty IsVisibleProperty = DependencyProperty.Register("IsVisible", typeof(bool), typeof(BarItemLinkBase), new PropertyMetadata(true));
        public bool IsVisible { get => (bool)GetValue(IsVisibleProperty); set => SetValue(IsVisibleProperty, value); }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarItemLink: names its item by BarItemName (or holds it in Item).</summary>
    public class BarItemLink : BarItemLinkBase
    {
        public string BarItemName { get; set; }
        public BarItem Item { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarButtonItemLink.</summary>
    public class BarButtonItemLink : BarItemLink { }
    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarCheckItemLink.</summary>
    public class BarCheckItemLink : BarItemLink { }
    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarEditItemLink.</summary>
    public class BarEditItemLink : BarItemLink { }
    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarStaticItemLink.</summary>
    public class BarStaticItemLink : BarItemLink { }
    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarSubItemLink.</summary>
    public class BarSubItemLink : BarItemLink { }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarItemLinkCollection.</summary>
    public class BarItemLinkCollection : ObservableCollection<BarItemLinkBase> { }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarItemLinkHolderBase: something that holds item links.</summary>
    public class BarItemLinkHolderBase : FrameworkContentElement
    {
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarDockInfo.</summary>
    public class BarDockInfo : DependencyObject
    {
        public string ContainerName { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.Bar: links (ItemLinks) and items placed directly in it (Items).</summary>
    [ContentProperty("Items")]
    public class Bar : BarItemLinkHolderBase
    {
        public static readonly DependencyProperty VisibleProperty = DependencyProperty.Register("Visible", typeof(bool), typeof(Bar), new PropertyMetadata(true));
        public bool Visible { get => (bool)GetValue(VisibleProperty); set => SetValue(VisibleProperty, value); }
        /// <summary>
        /// Caption, IsMainMenu, IsStatusBar and DockInfo are stored, but BarManager.Refresh ignores
        /// them and stacks every bar as a row above the content. DevExpress places a bar as main
        /// menu, status bar or in its dock container.
        /// </summary>
        public string Caption { get; set; }
        public bool IsMainMenu { get; set; }
        public bool IsStatusBar { get; set; }
        public BarDockInfo DockInfo { get; set; }
        public BarItemCollection Items { get; } = new BarItemCollection();
    }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.BarCollection.</summary>
    public class BarCollection : ObservableCollection<Bar> { }

    /// <summary>Builds plain WPF buttons for bar items (the stand-in's only drawing).</summary>
    internal static class BarVisuals
    {
        public static void Fill(Panel panel, BarItemCollection items, BarItemLinkCollection links, BarItemCollection named)
        {
            panel.Children.Clear();
            foreach (var item in items) panel.Children.Add(ButtonFor(item, null, named));
            foreach (var link in links)
            {
                var l = link as BarItemLink;
                var item = l?.Item ?? (l?.BarItemName == null ? null : named?.FirstOrDefault(i => i.Name == l.BarItemName));
                if (item != null) panel.Children.Add(ButtonFor(item, link, named));
            }
        }

        private static FrameworkElement ButtonFor(BarItem item, BarItemLinkBase link, BarItemCollection named)
        {
            FrameworkElement fe;
            if (item is BarStaticItem)
                fe = new Label();
            else
            {
                var b = new Button { Margin = new Thickness(1) };
                b.Click += (s, e) => item.PerformClick(link);
                if (item is BarSubItem sub) b.Click += (s, e) => Desplegable(b, sub, named);
                fe = b;
            }
            // Only Content is shown: Glyph and LargeGlyph are never bound, unlike DevExpress,
            // which draws the glyph on the item.
            fe.SetBinding(ContentControl.ContentProperty, new Binding("Content") { Source = item });
            // The enabled state follows only the item's IsEnabled. A Command whose CanExecute is
            // false does not grey out the button here, though PerformClick still skips running it;
            // DevExpress bar items disable themselves for such a command.
            fe.SetBinding(UIElement.IsEnabledProperty, new Binding("IsEnabled") { Source = item });
            var vis = new MultiBinding { Converter = new VisibleConverter() };
            vis.Bindings.Add(new Binding("IsVisible") { Source = item });
            vis.Bindings.Add(link == null ? new Binding { Source = true } : new Binding("IsVisible") { Source = link });
            fe.SetBinding(UIElement.VisibilityProperty, vis);
            fe.SetBinding(FrameworkElement.ToolTipProperty, new Binding("Hint") { Source = item });
            return fe;
        }

        /// <summary>A sub-menu's visible items (its links, by item or by name) as a drop-down under its button.</summary>
        private static void Desplegable(Button b, BarSubItem sub, BarItemCollection named)
        {
            var menu = new ContextMenu { PlacementTarget = b, Placement = System.Windows.Controls.Primitives.PlacementMode.Bottom };
            foreach (var l in sub.ItemLinks.OfType<BarItemLink>())
            {
                var item = l.Item ?? named?.FirstOrDefault(i => i.Name == l.BarItemName);
                if (item == null || !item.IsVisible || !l.IsVisible) continue;
                var mi = new MenuItem { Header = item.Content, IsEnabled = item.IsEnabled };
                mi.Click += (s, e) => item.PerformClick(l);
                menu.Items.Add(mi);
            }
            menu.IsOpen = true;
        }

        private sealed class VisibleConverter : IMultiValueConverter
        {
            public object Convert(object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture)
                => values.All(v => v is bool b && b) ? Visibility.Visible : Visibility.Collapsed;
            public object[] ConvertBack(object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture) => throw new NotSupportedException();
        }
    }

    /// <summary>
    /// Stand-in for DevExpress.Xpf.Bars.BarManager: holds Bars and Items, shows its bars as rows of
    /// buttons above its Content.
    /// </summary>
    public class BarManager : ContentControl
    {
        private readonly StackPanel barsPanel = new StackPanel();

        public BarManager()
        {
            // Rows are rebuilt only when Bars or Items change or on Loaded. Adding links or items
            // to a Bar that is already shown does not redraw it, unlike DevExpress, which updates
            // its bars as their contents change.
            Bars.CollectionChanged += (s, e) => Refresh();
            Items.CollectionChanged += (s, e) => Refresh();
            var dock = new FrameworkElementFactory(typeof(DockPanel));
            var top = new FrameworkElementFactory(typeof(ContentPresenter));
            top.SetValue(DockPanel.DockProperty, Dock.Top);
            top.SetValue(ContentPresenter.ContentProperty, barsPanel);
            dock.AppendChild(top);
            dock.AppendChild(new FrameworkElementFactory(typeof(ContentPresenter)));
            Template = new ControlTemplate(typeof(BarManager)) { VisualTree = dock };
            Loaded += (s, e) => Refresh();
        }

        public BarCollection Bars { get; } = new BarCollection();
        public BarItemCollection Items { get; } = new BarItemCollection();

        private void Refresh()
        {
            barsPanel.Children.Clear();
            foreach (var bar in Bars)
            {
                var row = new WrapPanel();
                row.SetBinding(UIElement.VisibilityProperty, new Binding("Visible") { Source = bar, Converter = new BooleanToVisibilityConverter() });
                BarVisuals.Fill(row, bar.Items, bar.ItemLinks, Items);
                barsPanel.Children.Add(row);
            }
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Bars.ToolBarControl: a bar placed in the layout, showing its items as buttons.</summary>
    [ContentProperty("Items")]
    public class ToolBarControl : ContentControl
    {
        public ToolBarControl()
        {
            var panel = new WrapPanel();
            Content = panel;
            Items.CollectionChanged += (s, e) => BarVisuals.Fill(panel, Items, ItemLinks, null);
            ItemLinks.CollectionChanged += (s, e) => BarVisuals.Fill(panel, Items, ItemLinks, null);
        }

        public BarItemCollection Items { get; } = new BarItemCollection();
        public BarItemLinkCollection ItemLinks { get; } = new BarItemLinkCollection();
    }
}
