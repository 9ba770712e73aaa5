// Stand-ins for DevExpress.Xpf.LayoutControl (v23.2): LayoutControl, DataLayoutControl, LayoutGroup,
// LayoutItem, TabbedGroupsView and the attached AllowHorizontalSizing/AllowVerticalSizing. Groups stack
// their children (Orientation); an item shows its Label beside or above its Content. No group boxes,
// tabs, sizing or customization are drawn.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/layoutcontrol", "DevExpress.Xpf.LayoutControl")]

namespace DevExpress.Xpf.LayoutControl
{
    /// <summary>Stand-in for DevExpress.Xpf.LayoutControl.LayoutGroupView (the values View takes).</summary>
    public enum LayoutGroupView { Group, GroupBox, Tabs }

    /// <summary>Stand-in for DevExpress.Xpf.LayoutControl.LayoutItemLabelPosition.</summary>
    public enum LayoutItemLabelPosition { Left, Top }

    /// <summary>Stand-in for DevExpress.Xpf.LayoutControl.LayoutItemLabelsAlignment.</summary>
    public enum LayoutItemLabelsAlignment { Default, Local }

    /// <summary>Stand-in for DevExpress.Xpf.LayoutControl.GroupBoxDisplayMode.</summary>
    public enum GroupBoxDisplayMode { Normal, Light }

    /// <summary>Stand-in for DevExpress.Xpf.LayoutControl.ScrollBars.</summary>
    public enum ScrollBars { None, Auto }

    /// <summary>Stand-in for the tabbed view object that XAML puts in LayoutGroup.View.</summary>
    public class TabbedGroupsView : DependencyObject
    {
        public Dock CaptionLocation { get; set; } = Dock.Top;
    }

    /// <summary>
    /// Stand-in for DevExpress.Xpf.LayoutControl.LayoutGroup: a StackPanel of items and groups.
    /// View holds a LayoutGroupView name ("GroupBox", "Tabs") or a TabbedGroupsView.
    /// </summary>
    public class LayoutGroup : StackPanel
    {
        public static readonly DependencyProperty HeaderProperty = DependencyProperty.Register("Header", typeof(object), typeof(LayoutGroup));
        /// <summary>
        /// Padding is stored but never applied in this stub: StackPanel does not read it, whereas a
        /// DevExpress LayoutGroup insets its children by it.
        /// </summary>
        public static readonly DependencyProperty PaddingProperty = DependencyProperty.Register("Padding", typeof(Thickness), typeof(LayoutGroup));

        public LayoutGroup() { Orientation = Orientation.Horizontal; }

        public object Header { get => GetValue(HeaderProperty); set => SetValue(HeaderProperty, value); }
        public Thickness Padding { get => (Thickness)GetValue(PaddingProperty); set => SetValue(PaddingProperty, value); }
        public object View { get; set; }
        public LayoutItemLabelsAlignment ItemLabelsAlignment { get; set; }
        public GroupBoxDisplayMode GroupBoxDisplayMode { get; set; }
        /// <summary>
        /// ItemSpace is stored but never applied in this stub, so children sit directly against
        /// each other, whereas a DevExpress LayoutGroup puts this space between its items.
        /// </summary>
        public double ItemSpace { get; set; } = 4;
        public Dock CaptionLocation { get; set; } = Dock.Top;
        public bool IsCollapsible { get; set; }
        public VerticalAlignment VerticalContentAlignment { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.LayoutControl.LayoutControl: the root group (vertical by default).</summary>
    public class LayoutControl : LayoutGroup
    {
        public static readonly DependencyProperty AllowHorizontalSizingProperty = DependencyProperty.RegisterAttached("AllowHorizontalSizing", typeof(bool), typeof(LayoutControl));
        public static readonly DependencyProperty AllowVerticalSizingProperty = DependencyProperty.RegisterAttached("AllowVerticalSizing", typeof(bool), typeof(LayoutControl));

        public static bool GetAllowHorizontalSizing(DependencyObject d) => (bool)d.GetValue(AllowHorizontalSizingProperty);
        public static void SetAllowHorizontalSizing(DependencyObject d, bool value) => d.SetValue(AllowHorizontalSizingProperty, value);
        public static bool GetAllowVerticalSizing(DependencyObject d) => (bool)d.GetValue(AllowVerticalSizingProperty);
        public static void SetAllowVerticalSizing(DependencyObject d, bool value) => d.SetValue(AllowVerticalSizingProperty, value);

        public LayoutControl() { Orientation = Orientation.Vertical; }

        public ScrollBars ScrollBars { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.LayoutControl.DataLayoutControl.</summary>
    public class DataLayoutControl : LayoutControl
    {
        /// <summary>
        /// CurrentItem is only stored in this stub and no items are generated from it, whereas a
        /// DevExpress DataLayoutControl builds layout items from the properties of this object.
        /// </summary>
        public static readonly DependencyProperty CurrentItemProperty = DependencyProperty.Register("CurrentItem", typeof(object), typeof(DataLayoutControl));
        public object CurrentItem { get => GetValue(CurrentItemProperty); set => SetValue(CurrentItemProperty, value); }
    }

    /// <summary>
    /// Stand-in for DevExpress.Xpf.LayoutControl.LayoutItem: shows Label (left or top, per
    /// LabelPosition) and Content. Label is also an attached property (set on elements in a group).
    /// </summary>
    public class LayoutItem : ContentControl
    {
        public static readonly DependencyProperty LabelProperty = DependencyProperty.RegisterAttached("Label", typeof(object), typeof(LayoutItem));
        public static readonly DependencyProperty LabelPositionProperty = DependencyProperty.Register("LabelPosition", typeof(LayoutItemLabelPosition), typeof(LayoutItem));
        public static readonly DependencyProperty LabelHorizontalAlignmentProperty = DependencyProperty.Register("LabelHorizontalAlignment", typeof(HorizontalAlignment), typeof(LayoutItem), new PropertyMetadata(HorizontalAlignment.Left));
        public static readonly DependencyProperty ShowLabelProperty = DependencyProperty.Register("ShowLabel", typeof(bool), typeof(LayoutItem), new PropertyMetadata(true));

        public static object GetLabel(DependencyObject d) => d.GetValue(LabelProperty);
        public static void SetLabel(DependencyObject d, object value) => d.SetValue(LabelProperty, value);

        public object Label { get => GetValue(LabelProperty); set => SetValue(LabelProperty, value); }
        public LayoutItemLabelPosition LabelPosition { get => (LayoutItemLabelPosition)GetValue(LabelPositionProperty); set => SetValue(LabelPositionProperty, value); }
        public HorizontalAlignment LabelHorizontalAlignment { get => (HorizontalAlignment)GetValue(LabelHorizontalAlignmentProperty); set => SetValue(LabelHorizontalAlignmentProperty, value); }
        public bool ShowLabel { get => (bool)GetValue(ShowLabelProperty); set => SetValue(ShowLabelProperty, value); }

        static LayoutItem()
        {
            var dock = new FrameworkElementFactory(typeof(DockPanel));
            var label = new FrameworkElementFactory(typeof(ContentPresenter));
            label.SetBinding(ContentPresenter.ContentProperty, new Binding("Label") { RelativeSource = RelativeSource.TemplatedParent });
            label.SetBinding(DockPanel.DockProperty, new Binding("LabelPosition") { RelativeSource = RelativeSource.TemplatedParent, Converter = new DockOf() });
            label.SetBinding(FrameworkElement.HorizontalAlignmentProperty, new Binding("LabelHorizontalAlignment") { RelativeSource = RelativeSource.TemplatedParent });
            label.SetBinding(UIElement.VisibilityProperty, new Binding("ShowLabel") { RelativeSource = RelativeSource.TemplatedParent, Converter = new BooleanToVisibilityConverter() });
            label.SetValue(FrameworkElement.MarginProperty, new Thickness(0, 0, 4, 0));
            label.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center);
            dock.AppendChild(label);
            dock.AppendChild(new FrameworkElementFactory(typeof(ContentPresenter)));
            TemplateProperty.OverrideMetadata(typeof(LayoutItem), new FrameworkPropertyMetadata(new ControlTemplate(typeof(LayoutItem)) { VisualTree = dock }));
        }

        private sealed class DockOf : IValueConverter
        {
            public object Convert(object value, Type targetType, object parameter, CultureInfo culture) => value is LayoutItemLabelPosition p && p == LayoutItemLabelPosition.Top ? Dock.Top : Dock.Left;
            public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) => throw new NotSupportedException();
        }
    }
}
