// Stand-ins for DevExpress.Xpf.Docking (v23.2) as the program uses it: DockLayoutManager,
// DockController, BaseLayoutItem, LayoutPanel, DocumentPanel, LayoutControlItem, LayoutGroup,
// DocumentGroup, FloatGroup, LayoutItemsHelper and the enums ClosingBehavior,
// ClosePageButtonShowMode, FloatingMode. Groups lay their items out side by side (a DocumentGroup
// as WPF tabs); there is no docking, floating or drag and drop.
using System;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;
using System.Windows.Media;

namespace DevExpress.Xpf.Docking
{
    /// <summary>Stand-in for DevExpress.Xpf.Docking.ClosingBehavior.</summary>
    public enum ClosingBehavior { Default, HideToClosedPanelsCollection, ImmediatelyRemove }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.ClosePageButtonShowMode.</summary>
    public enum ClosePageButtonShowMode { Default, NotSet, InAllTabPageHeaders, InActiveTabPageHeader, InAllTabPagesAndTabControlHeader, InActiveTabPageAndTabControlHeader, InTabControlHeader, NoWhere }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.FloatingMode.</summary>
    public enum FloatingMode { Window, Desktop, Adorner }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.BaseLayoutItem: an item of a dock layout (Caption, ClosingBehavior, ...).</summary>
    public class BaseLayoutItem : ContentControl
    {
        public static readonly DependencyProperty CaptionProperty = DependencyProperty.Register("Caption", typeof(object), typeof(BaseLayoutItem));
        public static readonly DependencyProperty ShowCaptionProperty = DependencyProperty.Register("ShowCaption", typeof(bool), typeof(BaseLayoutItem), new PropertyMetadata(true));
        public static readonly DependencyProperty CaptionImageProperty = DependencyProperty.Register("CaptionImage", typeof(ImageSource), typeof(BaseLayoutItem));

        public object Caption { get => GetValue(CaptionProperty); set => SetValue(CaptionProperty, value); }
        public bool ShowCaption { get => (bool)GetValue(ShowCaptionProperty); set => SetValue(ShowCaptionProperty, value); }
        public ImageSource CaptionImage { get => (ImageSource)GetValue(CaptionImageProperty); set => SetValue(CaptionImageProperty, value); }
        public bool AllowClose { get; set; } = true;
        public bool ShowCloseButton { get; set; } = true;
        public ClosingBehavior ClosingBehavior { get; set; }
        public GridLength ItemWidth { get; set; } = new GridLength(1, GridUnitType.Star);
        public GridLength ItemHeight { get; set; } = new GridLength(1, GridUnitType.Star);

        /// <summary>The group holding this item (DevExpress names it Parent).</summary>
        public LayoutGroup ParentGroup { get; internal set; }

        internal DockLayoutManager Manager { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.LayoutPanel: a panel showing its Content.</summary>
    public class LayoutPanel : BaseLayoutItem { }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.DocumentPanel: a tab of a DocumentGroup.</summary>
    public class DocumentPanel : LayoutPanel
    {
        public ClosePageButtonShowMode ClosePageButtonShowMode { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.LayoutControlItem.</summary>
    public class LayoutControlItem : BaseLayoutItem { }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.BaseLayoutItemCollection.</summary>
    public class BaseLayoutItemCollection : ObservableCollection<BaseLayoutItem> { }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.LayoutGroup: lays its Items out in a row or column (star sizes from ItemWidth/ItemHeight).</summary>
    [ContentProperty("Items")]
    public class LayoutGroup : BaseLayoutItem
    {
        public LayoutGroup()
        {
            Items.CollectionChanged += (s, e) =>
            {
                if (e.OldItems != null) foreach (BaseLayoutItem i in e.OldItems) if (i.ParentGroup == this) i.ParentGroup = null;
                if (e.NewItems != null) foreach (BaseLayoutItem i in e.NewItems) i.ParentGroup = this;
                Rebuild();
            };
            Rebuild();
        }

        public BaseLayoutItemCollection Items { get; } = new BaseLayoutItemCollection();
        public Orientation Orientation { get; set; } = Orientation.Horizontal;

        public void Add(BaseLayoutItem item) => Items.Add(item);
        public bool Remove(BaseLayoutItem item) => Items.Remove(item);

        protected virtual void Rebuild()
        {
            var grid = Content as Grid ?? new Grid();
            grid.Children.Clear(); grid.RowDefinitions.Clear(); grid.ColumnDefinitions.Clear();
            int n = 0;
            foreach (var item in Items)
            {
                if (Orientation == Orientation.Horizontal) { grid.ColumnDefinitions.Add(new ColumnDefinition { Width = item.ItemWidth }); Grid.SetColumn(item, n); }
                else { grid.RowDefinitions.Add(new RowDefinition { Height = item.ItemHeight }); Grid.SetRow(item, n); }
                grid.Children.Add(item);
                n++;
            }
            Content = grid;
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.DocumentGroup: shows its panels as WPF tabs headed by their Caption.</summary>
    public class DocumentGroup : LayoutGroup
    {
        public ClosePageButtonShowMode ClosePageButtonShowMode { get; set; }

        internal TabControl Tabs => Content as TabControl;

        protected override void Rebuild()
        {
            var tabs = Content as TabControl ?? new TabControl();
            var selected = (tabs.SelectedItem as TabItem)?.Content;
            foreach (TabItem t in tabs.Items) t.Content = null;
            tabs.Items.Clear();
            foreach (var item in Items)
            {
                var header = new StackPanel { Orientation = Orientation.Horizontal };
                var text = new TextBlock();
                text.SetBinding(TextBlock.TextProperty, new Binding("Caption") { Source = item });
                header.Children.Add(text);
                if (ClosePageButtonShowMode == ClosePageButtonShowMode.InAllTabPageHeaders && item.AllowClose)
                {
                    var close = new Button { Content = "×", Margin = new Thickness(4, 0, 0, 0), Padding = new Thickness(2, 0, 2, 0) };
                    var target = item;
                    close.Click += (s, e) => Items.Remove(target);
                    header.Children.Add(close);
                }
                var tab = new TabItem { Header = header, Content = item };
                tabs.Items.Add(tab);
                if (ReferenceEquals(item, selected)) tabs.SelectedItem = tab;
            }
            if (tabs.SelectedItem == null && tabs.Items.Count > 0) tabs.SelectedIndex = tabs.Items.Count - 1;
            Content = tabs;
        }

        internal void Select(BaseLayoutItem item)
        {
            var tab = Tabs?.Items.Cast<TabItem>().FirstOrDefault(t => ReferenceEquals(t.Content, item));
            if (tab != null) Tabs.SelectedItem = tab;
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.FloatGroup: kept, not shown.</summary>
    public class FloatGroup : LayoutGroup
    {
        public double FloatClientWidth { get; set; }
        public double FloatClientHeight { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.FloatGroupCollection.</summary>
    public class FloatGroupCollection : ObservableCollection<FloatGroup> { }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.DockController: activates and removes items.</summary>
    public class DockController
    {
        internal DockController(DockLayoutManager manager) { Container = manager; }

        public DockLayoutManager Container { get; }

        /// <summary>Brings the item forward: selects its tab when it sits in a DocumentGroup.</summary>
        public void Activate(BaseLayoutItem item)
        {
            if (item == null) return;
            (item.ParentGroup as DocumentGroup)?.Select(item);
            item.Focus();
        }

        /// <summary>Removes the panel from its group; true when it was there.</summary>
        public bool RemovePanel(LayoutPanel panel) => panel?.ParentGroup != null && panel.ParentGroup.Remove(panel);

        /// <summary>Closes the item: removes it from its group.</summary>
        public bool Close(BaseLayoutItem item) => item?.ParentGroup != null && item.ParentGroup.Remove(item);
    }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.DockLayoutManager: shows LayoutRoot; FloatGroups are kept.</summary>
    [ContentProperty("LayoutRoot")]
    public class DockLayoutManager : ContentControl
    {
        public DockLayoutManager() { DockController = new DockController(this); }

        public DockController DockController { get; }
        public FloatGroupCollection FloatGroups { get; } = new FloatGroupCollection();
        public FloatingMode FloatingMode { get; set; }

        public LayoutGroup LayoutRoot
        {
            get => Content as LayoutGroup;
            set { if (value != null) value.Manager = this; Content = value; }
        }

        public void Activate(BaseLayoutItem item) => DockController.Activate(item);
    }

    /// <summary>Stand-in for DevExpress.Xpf.Docking.LayoutItemsHelper.</summary>
    public static class LayoutItemsHelper
    {
        /// <summary>The DockLayoutManager that holds the item: up its groups, then up the WPF trees.</summary>
        public static DockLayoutManager GetDockLayoutManager(BaseLayoutItem item)
        {
            var top = item;
            while (top?.ParentGroup != null) top = top.ParentGroup;
            if (top?.Manager != null) return top.Manager;
            DependencyObject d = item;
            while (d != null)
            {
                if (d is DockLayoutManager m) return m;
                d = LogicalTreeHelper.GetParent(d) ?? (d is Visual || d is System.Windows.Media.Media3D.Visual3D ? VisualTreeHelper.GetParent(d) : null);
            }
            return null;
        }
    }
}
