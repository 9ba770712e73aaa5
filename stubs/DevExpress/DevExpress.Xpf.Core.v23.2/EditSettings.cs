// Stand-ins for DevExpress.Xpf.Editors.Settings (v23.2): the editor settings that grid columns and
// bar items carry (BaseEditSettings, TextEditSettings, ButtonEditSettings, PopupBaseEditSettings,
// LookUpEditSettingsBase, ComboBoxEditSettings, DateEditSettings, CheckEditSettings,
// SpinEditSettings). They only hold values.
using System.Windows;
using System.Windows.Controls;
using DevExpress.Xpf.Editors;

namespace DevExpress.Xpf.Editors.Settings
{
    /// <summary>Stand-in for DevExpress.Xpf.Editors.Settings.BaseEditSettings.</summary>
    public class BaseEditSettings : FrameworkContentElement
    {
        public static readonly DependencyProperty DisplayFormatProperty = DependencyProperty.Register("DisplayFormat", typeof(string), typeof(BaseEditSettings));
        public static readonly DependencyProperty HorizontalContentAlignmentProperty = DependencyProperty.Register("HorizontalContentAlignment", typeof(HorizontalAlignment), typeof(BaseEditSettings));

        public string DisplayFormat { get => (string)GetValue(DisplayFormatProperty); set => SetValue(DisplayFormatProperty, value); }
        public HorizontalAlignment HorizontalContentAlignment { get => (HorizontalAlignment)GetValue(HorizontalContentAlignmentProperty); set => SetValue(HorizontalContentAlignmentProperty, value); }
        public bool AllowNullInput { get; set; } = true;
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.Settings.TextEditSettings.</summary>
    public class TextEditSettings : BaseEditSettings
    {
        /// <summary>
        /// Mask and MaskType are plain properties here, so a XAML binding or a style setter cannot
        /// target them, unlike DevExpress, where both are dependency properties.
        /// </summary>
        public string Mask { get; set; }
        public MaskType MaskType { get; set; }
        public bool MaskUseAsDisplayFormat { get; set; }
        public bool ValidateOnTextInput { get; set; } = true;
        public TextWrapping TextWrapping { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.Settings.ButtonEditSettings.</summary>
    public class ButtonEditSettings : TextEditSettings
    {
        public bool AllowDefaultButton { get; set; } = true;
        public bool IsTextEditable { get; set; } = true;
        public NullValueButtonPlacement NullValueButtonPlacement { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.Settings.PopupBaseEditSettings.</summary>
    public class PopupBaseEditSettings : ButtonEditSettings
    {
        public bool ShowSizeGrip { get; set; } = true;
        public double PopupMaxHeight { get; set; } = double.PositiveInfinity;
        public double PopupWidth { get; set; } = double.NaN;
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.Settings.LookUpEditSettingsBase: the list a lookup column or bar editor offers.</summary>
    public class LookUpEditSettingsBase : PopupBaseEditSettings
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(object), typeof(LookUpEditSettingsBase));
        public static readonly DependencyProperty DisplayMemberProperty = DependencyProperty.Register("DisplayMember", typeof(string), typeof(LookUpEditSettingsBase));
        public static readonly DependencyProperty ValueMemberProperty = DependencyProperty.Register("ValueMember", typeof(string), typeof(LookUpEditSettingsBase));

        public object ItemsSource { get => GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }
        public string DisplayMember { get => (string)GetValue(DisplayMemberProperty); set => SetValue(DisplayMemberProperty, value); }
        public string ValueMember { get => (string)GetValue(ValueMemberProperty); set => SetValue(ValueMemberProperty, value); }
        public DataTemplate ItemTemplate { get; set; }
        public bool AutoComplete { get; set; }
        public bool IncrementalFiltering { get; set; }
        public bool ImmediatePopup { get; set; }
        public bool AllowSpinOnMouseWheel { get; set; } = true;
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.Settings.ComboBoxEditSettings.</summary>
    public class ComboBoxEditSettings : LookUpEditSettingsBase { }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.Settings.DateEditSettings.</summary>
    public class DateEditSettings : PopupBaseEditSettings
    {
        public bool AcceptKeyStrokes { get; set; } = true;
        public bool ShowNullButton { get; set; } = true;
        public bool ShowToday { get; set; } = true;
        public bool ShowTodayButton { get; set; } = true;
        public bool ShowWeekNumbers { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.Settings.CheckEditSettings.</summary>
    public class CheckEditSettings : BaseEditSettings { }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.Settings.SpinEditSettings.</summary>
    public class SpinEditSettings : ButtonEditSettings { }
}
