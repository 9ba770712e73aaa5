// Stand-ins for DevExpress.Xpf.Editors (v23.2) as the program uses it: BaseEdit and the editors
// TextEdit, ButtonEdit, PopupBaseEdit, LookUpEditBase, ComboBoxEdit, DateEdit, SpinEdit, CheckEdit,
// ImageEdit, PasswordBoxEdit, their buttons, event args and ObjectToDoubleConverter. Plain WPF
// controls holding values, each drawn by a code-built template holding one plain WPF control:
// TextEdit/SpinEdit a TextBox on Text, ButtonEdit the TextBox with a "..." button raising
// DefaultButtonClick, PasswordBoxEdit a PasswordBox, ComboBoxEdit/LookUpEditBase a ComboBox on
// ItemsSource/SelectedItem, DateEdit a DatePicker on EditValue, CheckEdit a CheckBox on IsChecked,
// ImageEdit an Image of EditValue. Focus given to an editor goes on to that control.
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using DevExpress.Xpf.Editors.Settings;
using DevExpress.Xpf.Editors.Validation;

namespace DevExpress.Xpf.Editors
{
    /// <summary>Stand-in for DevExpress.Xpf.Editors.EditValueChangedEventArgs.</summary>
    public class EditValueChangedEventArgs : RoutedEventArgs
    {
        public EditValueChangedEventArgs(object oldValue, object newValue) { OldValue = oldValue; NewValue = newValue; }
        public object OldValue { get; }
        public object NewValue { get; }
    }

    public delegate void EditValueChangedEventHandler(object sender, EditValueChangedEventArgs e);

    /// <summary>Stand-in for DevExpress.Xpf.Editors.ValidationEventArgs: the value to check; IsValid/ErrorContent are the answer.</summary>
    public class ValidationEventArgs : RoutedEventArgs
    {
        public ValidationEventArgs(object value) { Value = value; }
        public object Value { get; }
        public bool IsValid { get; set; } = true;
        public object ErrorContent { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.MaskType.</summary>
    public enum MaskType { None, Simple, Regular, RegEx, Numeric, DateTime, DateTimeAdvancingCaret, DateOnly, TimeOnly, TimeSpan }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.FilterCondition.</summary>
    public enum FilterCondition { Default, StartsWith, Contains, Like, Equals }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.NullValueButtonPlacement.</summary>
    public enum NullValueButtonPlacement { None, EditBox, Popup }

    /// <summary>
    /// Stand-in for DevExpress.Xpf.Editors.BaseEdit: holds EditValue (raising EditValueChanged when it
    /// changes) and raises Validate from DoValidate.
    /// </summary>
    public class BaseEdit : Control
    {
        public static readonly DependencyProperty EditValueProperty = DependencyProperty.Register("EditValue", typeof(object), typeof(BaseEdit),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((BaseEdit)d).OnEditValueChanged(e.OldValue, e.NewValue)));
        public static readonly DependencyProperty IsReadOnlyProperty = DependencyProperty.Register("IsReadOnly", typeof(bool), typeof(BaseEdit));
        public static readonly DependencyProperty ShowBorderProperty = DependencyProperty.Register("ShowBorder", typeof(bool), typeof(BaseEdit), new PropertyMetadata(true));
        public static readonly DependencyProperty DisplayFormatStringProperty = DependencyProperty.Register("DisplayFormatString", typeof(string), typeof(BaseEdit));
        public static readonly DependencyProperty NullTextProperty = DependencyProperty.Register("NullText", typeof(string), typeof(BaseEdit));
        public static readonly DependencyProperty EditSettingsProperty = DependencyProperty.Register("EditSettings", typeof(BaseEditSettings), typeof(BaseEdit));

        public object EditValue { get => GetValue(EditValueProperty); set => SetValue(EditValueProperty, value); }
        public bool IsReadOnly { get => (bool)GetValue(IsReadOnlyProperty); set => SetValue(IsReadOnlyProperty, value); }
        public bool ShowBorder { get => (bool)GetValue(ShowBorderProperty); set => SetValue(ShowBorderProperty, value); }
        public string DisplayFormatString { get => (string)GetValue(DisplayFormatStringProperty); set => SetValue(DisplayFormatStringProperty, value); }
        public string NullText { get => (string)GetValue(NullTextProperty); set => SetValue(NullTextProperty, value); }
        public BaseEditSettings EditSettings { get => (BaseEditSettings)GetValue(EditSettingsProperty); set => SetValue(EditSettingsProperty, value); }
        /// <summary>
        /// Neither flag affects validation in this stub: Validate is raised only when DoValidate is
        /// called, whereas DevExpress editors validate on their own as text is typed or Enter is
        /// pressed.
        /// </summary>
        public bool ValidateOnTextInput { get; set; } = true;
        public bool ValidateOnEnterKeyPressed { get; set; } = true;

        public event EditValueChangedEventHandler EditValueChanged;
        public event ValidateEventHandler Validate;
        public event EventHandler DisplayTextChanged;

        static BaseEdit()
        {
            // Tab goes to the control inside the template, not to the editor itself.
            IsTabStopProperty.OverrideMetadata(typeof(BaseEdit), new FrameworkPropertyMetadata(false));
        }

        /// <summary>Gives editors of this type (and of types derived from it) a template holding the visual.</summary>
        internal static void DrawAs(Type type, FrameworkElementFactory visual)
            => TemplateProperty.OverrideMetadata(type, new FrameworkPropertyMetadata(new ControlTemplate(type) { VisualTree = visual }));

        /// <summary>A binding to a property of the editor that owns the template.</summary>
        internal static Binding Bind(string path, BindingMode mode = BindingMode.OneWay, IValueConverter converter = null)
            => new Binding(path) { RelativeSource = RelativeSource.TemplatedParent, Mode = mode, Converter = converter };

        /// <summary>The template's control (named PART_Editor) takes the focus given to the editor.</summary>
        protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            base.OnGotKeyboardFocus(e);
            if (ReferenceEquals(e.NewFocus, this) && GetTemplateChild("PART_Editor") is UIElement part && part.Focusable) part.Focus();
        }

        /// <summary>The value as shown: EditValue through DisplayFormatString, or NullText when empty.</summary>
        public virtual string DisplayText => FormatValue(EditValue);

        /// <summary>The value as edited (the unformatted text).</summary>
        public virtual string EditText => EditValue == null ? "" : Convert.ToString(EditValue, CultureInfo.CurrentCulture);

        protected string FormatValue(object value)
        {
            if (value == null || value == DBNull.Value) return NullText ?? "";
            var f = DisplayFormatString;
            if (string.IsNullOrEmpty(f)) return Convert.ToString(value, CultureInfo.CurrentCulture);
            return f.Contains("{") ? string.Format(CultureInfo.CurrentCulture, f, value)
                : value is IFormattable fm ? fm.ToString(f, CultureInfo.CurrentCulture) : value.ToString();
        }

        protected virtual void OnEditValueChanged(object oldValue, object newValue)
        {
            EditValueChanged?.Invoke(this, new EditValueChangedEventArgs(oldValue, newValue));
            DisplayTextChanged?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Raises Validate for the current EditValue; returns whether it was accepted.</summary>
        public bool DoValidate()
        {
            // Only Validate and IsValid take part here. ErrorContent is dropped and the editor is
            // never marked as having an error, unlike DevExpress, where a rejected value sets
            // HasValidationError and shows the error.
            var e = new ValidationEventArgs(EditValue);
            Validate?.Invoke(this, e);
            return e.IsValid;
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.TextEditBase/TextEdit: Text mirrors EditValue.</summary>
    public class TextEdit : BaseEdit
    {
        public static readonly DependencyProperty TextProperty = DependencyProperty.Register("Text", typeof(string), typeof(TextEdit),
            new FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((TextEdit)d).OnTextChanged((string)e.NewValue)));
        /// <summary>
        /// Mask and MaskType are stored but never applied to input. The TextBox accepts any text,
        /// and that text becomes EditValue as a string, unlike DevExpress, which restricts typing
        /// to the mask.
        /// </summary>
        public static readonly DependencyProperty MaskProperty = DependencyProperty.Register("Mask", typeof(string), typeof(TextEdit));
        public static readonly DependencyProperty MaskTypeProperty = DependencyProperty.Register("MaskType", typeof(MaskType), typeof(TextEdit));

        private bool syncing;

        static TextEdit()
        {
            DrawAs(typeof(TextEdit), TextBoxVisual());
        }

        /// <summary>A TextBox whose text is the editor's Text (written back as it is typed).</summary>
        internal static FrameworkElementFactory TextBoxVisual()
        {
            var box = new FrameworkElementFactory(typeof(TextBox), "PART_Editor");
            var text = Bind("Text", BindingMode.TwoWay);
            text.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged;
            box.SetBinding(TextBox.TextProperty, text);
            box.SetBinding(TextBoxBase.IsReadOnlyProperty, Bind("IsReadOnly"));
            box.SetBinding(TextBox.MaxLengthProperty, Bind("MaxLength"));
            return box;
        }

        public string Text { get => (string)GetValue(TextProperty); set => SetValue(TextProperty, value); }
        public string Mask { get => (string)GetValue(MaskProperty); set => SetValue(MaskProperty, value); }
        public MaskType MaskType { get => (MaskType)GetValue(MaskTypeProperty); set => SetValue(MaskTypeProperty, value); }
        public bool MaskUseAsDisplayFormat { get; set; }
        /// <summary>
        /// MaxLength is a plain property, so the TextBox binding reads it once, when the template
        /// is applied, and later changes never reach the TextBox. IsTextEditable and TextWrapping
        /// are not applied at all, so text can still be typed when IsTextEditable is false, unlike
        /// DevExpress.
        /// </summary>
        public int MaxLength { get; set; }
        public bool IsTextEditable { get; set; } = true;
        public TextWrapping TextWrapping { get; set; }

        public override string DisplayText => MaskUseAsDisplayFormat && string.IsNullOrEmpty(DisplayFormatString) && !string.IsNullOrEmpty(Mask) && EditValue is IFormattable f
            ? f.ToString(Mask, CultureInfo.CurrentCulture) : base.DisplayText;

        protected override void OnEditValueChanged(object oldValue, object newValue)
        {
            if (!syncing) { syncing = true; try { Text = DisplayText; } finally { syncing = false; } }
            base.OnEditValueChanged(oldValue, newValue);
        }

        protected virtual void OnTextChanged(string text)
        {
            if (syncing) return;
            syncing = true;
            try { EditValue = text; } finally { syncing = false; }
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.ButtonInfoBase: an editor button.</summary>
    public class ButtonInfoBase : FrameworkContentElement
    {
        public object Content { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.ButtonInfo.</summary>
    public class ButtonInfo : ButtonInfoBase
    {
        public event RoutedEventHandler Click;
        public ICommand Command { get; set; }

        /// <summary>Raises Click and runs Command.</summary>
        public void RaiseClick()
        {
            Click?.Invoke(this, new RoutedEventArgs());
            if (Command != null && Command.CanExecute(null)) Command.Execute(null);
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.CalendarButton (DateEdit.Buttons).</summary>
    public class CalendarButton : ButtonInfo { }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.ClearButton: clearing sets the owner's EditValue to null.</summary>
    public class ClearButton : ButtonInfo { }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.ButtonInfoCollection.</summary>
    public class ButtonInfoCollection : ObservableCollection<ButtonInfoBase> { }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.ButtonEdit: a TextEdit with Buttons and DefaultButtonClick.</summary>
    public class ButtonEdit : TextEdit
    {
        public ButtonEdit()
        {
            Buttons = new ButtonInfoCollection();
        }

        static ButtonEdit()
        {
            // The TextBox with the default button ("...", shown when AllowDefaultButton) at its right.
            var dock = new FrameworkElementFactory(typeof(DockPanel));
            var button = new FrameworkElementFactory(typeof(Button));
            button.SetValue(DockPanel.DockProperty, Dock.Right);
            button.SetValue(ContentControl.ContentProperty, "...");
            button.SetValue(FocusableProperty, false);
            button.SetBinding(VisibilityProperty, Bind("AllowDefaultButton", converter: new BooleanToVisibilityConverter()));
            button.AddHandler(ButtonBase.ClickEvent, new RoutedEventHandler((s, e) => (((FrameworkElement)s).TemplatedParent as ButtonEdit)?.RaiseDefaultButtonClick()));
            dock.AppendChild(button);
            dock.AppendChild(TextBoxVisual());
            DrawAs(typeof(ButtonEdit), dock);
        }

        /// <summary>
        /// Buttons are only collected: the template draws the default button alone, unlike
        /// DevExpress, which shows each ButtonInfo in Buttons. NullValueButtonPlacement likewise
        /// draws no clear button.
        /// </summary>
        public ButtonInfoCollection Buttons { get; }
        /// <summary>
        /// A plain property, so the Visibility binding in the template reads it once, when the
        /// template is applied; setting it afterwards leaves the button as it was.
        /// </summary>
        public bool AllowDefaultButton { get; set; } = true;
        public NullValueButtonPlacement NullValueButtonPlacement { get; set; }

        public event RoutedEventHandler DefaultButtonClick;

        /// <summary>Raises DefaultButtonClick (the default button was pressed).</summary>
        public void RaiseDefaultButtonClick() => DefaultButtonClick?.Invoke(this, new RoutedEventArgs());
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.PopupBaseEdit.</summary>
    public class PopupBaseEdit : ButtonEdit
    {
        public static readonly DependencyProperty IsPopupOpenProperty = DependencyProperty.Register("IsPopupOpen", typeof(bool), typeof(PopupBaseEdit));
        public bool IsPopupOpen { get => (bool)GetValue(IsPopupOpenProperty); set => SetValue(IsPopupOpenProperty, value); }
        public bool ShowSizeGrip { get; set; } = true;
        public double PopupMaxHeight { get; set; } = double.PositiveInfinity;
        public double PopupWidth { get; set; } = double.NaN;
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.BaseEditStyleSettings.</summary>
    public class BaseEditStyleSettings : DependencyObject { }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.CheckedComboBoxStyleSettings (ComboBoxEdit.StyleSettings).</summary>
    public class CheckedComboBoxStyleSettings : BaseEditStyleSettings { }

    /// <summary>
    /// Stand-in for DevExpress.Xpf.Editors.LookUpEditBase: ItemsSource with DisplayMember/ValueMember;
    /// EditValue and SelectedItem follow each other through ValueMember.
    /// </summary>
    public class LookUpEditBase : PopupBaseEdit
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(object), typeof(LookUpEditBase),
            new PropertyMetadata(null, (d, e) => { var l = (LookUpEditBase)d; l.SyncSelectedItem(); l.ShowItems(); }));
        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register("SelectedItem", typeof(object), typeof(LookUpEditBase),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((LookUpEditBase)d).OnSelectedItemChanged(e.NewValue)));
        public static readonly DependencyProperty DisplayMemberProperty = DependencyProperty.Register("DisplayMember", typeof(string), typeof(LookUpEditBase));
        public static readonly DependencyProperty ValueMemberProperty = DependencyProperty.Register("ValueMember", typeof(string), typeof(LookUpEditBase));
        public static readonly DependencyProperty ItemTemplateProperty = DependencyProperty.Register("ItemTemplate", typeof(DataTemplate), typeof(LookUpEditBase));

        private bool syncingItem;
        private ComboBox combo;
        private bool showingItems;

        static LookUpEditBase()
        {
            var box = new FrameworkElementFactory(typeof(ComboBox), "PART_Editor");
            box.SetBinding(ComboBox.IsDropDownOpenProperty, Bind("IsPopupOpen", BindingMode.TwoWay));
            box.SetBinding(IsEnabledProperty, Bind("IsReadOnly", converter: NotConverter.Instance));
            DrawAs(typeof(LookUpEditBase), box);
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            if (combo != null) combo.SelectionChanged -= OnComboSelectionChanged;
            combo = GetTemplateChild("PART_Editor") as ComboBox;
            if (combo != null) combo.SelectionChanged += OnComboSelectionChanged;
            ShowItems();
        }

        /// <summary>Puts ItemsSource, DisplayMember (or ItemTemplate) and SelectedItem into the ComboBox.</summary>
        private void ShowItems()
        {
            if (combo == null) return;
            showingItems = true;
            try
            {
                combo.ItemsSource = ItemsSource as IEnumerable;
                if (ItemTemplate != null) { combo.DisplayMemberPath = ""; combo.ItemTemplate = ItemTemplate; }
                else { combo.ItemTemplate = null; combo.DisplayMemberPath = DisplayMember ?? ""; }
                combo.SelectedItem = SelectedItem;
            }
            finally { showingItems = false; }
        }

        /// <summary>An item chosen in the ComboBox becomes SelectedItem (and so EditValue).</summary>
        private void OnComboSelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!showingItems && combo.SelectedItem != null) SelectedItem = combo.SelectedItem;
        }

        public object ItemsSource { get => GetValue(ItemsSourceProperty); set => SetValue(ItemsSourceProperty, value); }
        public object SelectedItem { get => GetValue(SelectedItemProperty); set => SetValue(SelectedItemProperty, value); }
        public string DisplayMember { get => (string)GetValue(DisplayMemberProperty); set => SetValue(DisplayMemberProperty, value); }
        public string ValueMember { get => (string)GetValue(ValueMemberProperty); set => SetValue(ValueMemberProperty, value); }
        public DataTemplate ItemTemplate { get => (DataTemplate)GetValue(ItemTemplateProperty); set => SetValue(ItemTemplateProperty, value); }
        /// <summary>
        /// The ComboBox in the template does no autocomplete or filtering, whatever AutoComplete,
        /// IncrementalFiltering and FilterCondition say, unlike the DevExpress lookup editors.
        /// </summary>
        public bool AutoComplete { get; set; }
        public bool IncrementalFiltering { get; set; }
        public bool ImmediatePopup { get; set; }
        public FilterCondition FilterCondition { get; set; }
        public string SeparatorString { get; set; }
        /// <summary>
        /// Stored only. A CheckedComboBoxStyleSettings adds no check boxes here and SelectedItem
        /// stays a single item, unlike DevExpress, where it turns the combo into a checked list
        /// whose EditValue holds the chosen values.
        /// </summary>
        public BaseEditStyleSettings StyleSettings { get; set; }
        public bool AllowSpinOnMouseWheel { get; set; } = true;

        public override string DisplayText
        {
            get
            {
                var item = SelectedItem;
                if (item == null) return base.DisplayText;
                return string.IsNullOrEmpty(DisplayMember) ? Convert.ToString(item, CultureInfo.CurrentCulture) : Convert.ToString(MemberValue(item, DisplayMember), CultureInfo.CurrentCulture);
            }
        }

        internal static object MemberValue(object item, string member)
        {
            if (item == null || string.IsNullOrEmpty(member)) return item;
            foreach (var part in member.Split('.'))
            {
                if (item == null) return null;
                var p = TypeDescriptor.GetProperties(item).Find(part, true);
                if (p == null) return null;
                item = p.GetValue(item);
            }
            return item;
        }

        protected override void OnEditValueChanged(object oldValue, object newValue)
        {
            SyncSelectedItem();
            base.OnEditValueChanged(oldValue, newValue);
        }

        private void SyncSelectedItem()
        {
            if (syncingItem) return;
            object found = null;
            if (EditValue != null && ItemsSource is IEnumerable items)
                foreach (var it in items)
                    if (Equals(MemberValue(it, ValueMember), EditValue) || (EditValue is IConvertible && MemberValue(it, ValueMember) is IConvertible
                        && string.Equals(Convert.ToString(MemberValue(it, ValueMember), CultureInfo.InvariantCulture), Convert.ToString(EditValue, CultureInfo.InvariantCulture))))
                    { found = it; break; }
            syncingItem = true;
            try { SelectedItem = found; } finally { syncingItem = false; }
        }

        private void OnSelectedItemChanged(object item)
        {
            ShowItems();
            if (syncingItem) return;
            syncingItem = true;
            try { EditValue = item == null ? null : MemberValue(item, ValueMember); } finally { syncingItem = false; }
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.ComboBoxEdit.</summary>
    public class ComboBoxEdit : LookUpEditBase
    {
        /// <summary>
        /// Not applied: the ComboBox in the template lets the user pick one item only.
        /// </summary>
        public SelectionMode SelectionMode { get; set; }
        public object Header { get; set; }
        public string EditValueMember { get => ValueMember; set => ValueMember = value; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.DateEdit: DateTime follows EditValue.</summary>
    public class DateEdit : PopupBaseEdit
    {
        public static readonly DependencyProperty DateTimeProperty = DependencyProperty.Register("DateTime", typeof(DateTime), typeof(DateEdit),
            new FrameworkPropertyMetadata(DateTime.MinValue, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => { var de = (DateEdit)d; if (!de.syncingDate) de.EditValue = e.NewValue; }));

        private bool syncingDate;

        static DateEdit()
        {
            var picker = new FrameworkElementFactory(typeof(DatePicker), "PART_Editor");
            picker.SetBinding(DatePicker.SelectedDateProperty, Bind("EditValue", BindingMode.TwoWay));
            picker.SetBinding(IsEnabledProperty, Bind("IsReadOnly", converter: NotConverter.Instance));
            DrawAs(typeof(DateEdit), picker);
        }

        public DateTime DateTime { get => (DateTime)GetValue(DateTimeProperty); set => SetValue(DateTimeProperty, value); }
        /// <summary>
        /// FirstDayOfWeek and ShowNullButton are stored only and never reach the DatePicker.
        /// </summary>
        public DayOfWeek FirstDayOfWeek { get; set; }
        public bool ShowNullButton { get; set; } = true;
        public string ToolTipPrecedence { get; set; }

        protected override void OnEditValueChanged(object oldValue, object newValue)
        {
            syncingDate = true;
            try
            {
                DateTime dt;
                if (newValue is DateTime d) SetValue(DateTimeProperty, d);
                else if (newValue != null && DateTime.TryParse(Convert.ToString(newValue, CultureInfo.CurrentCulture), out dt)) SetValue(DateTimeProperty, dt);
                else SetValue(DateTimeProperty, DateTime.MinValue);
            }
            finally { syncingDate = false; }
            base.OnEditValueChanged(oldValue, newValue);
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.SpinEdit.</summary>
    public class SpinEdit : ButtonEdit
    {
        static SpinEdit()
        {
            // SpinEdit replaces ButtonEdit's template with a bare TextBox, so it shows no spin
            // buttons. Nothing in this class handles arrow keys, the mouse wheel, limits or
            // increments, unlike the DevExpress SpinEdit.
            DrawAs(typeof(SpinEdit), TextBoxVisual());
        }

        /// <summary>
        /// Typed text arrives in EditValue as a string, so Value parses it with the current
        /// culture. "12" gives 12m, but non-numeric text makes Convert.ToDecimal throw a
        /// FormatException; DevExpress lets only numbers be typed into a SpinEdit.
        /// </summary>
        public decimal Value { get => EditValue == null ? 0m : Convert.ToDecimal(EditValue, CultureInfo.CurrentCulture); set => EditValue = value; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.PasswordBoxEdit.</summary>
    public class PasswordBoxEdit : TextEdit
    {
        private PasswordBox box;

        static PasswordBoxEdit()
        {
            var visual = new FrameworkElementFactory(typeof(PasswordBox), "PART_Editor");
            visual.SetBinding(IsEnabledProperty, Bind("IsReadOnly", converter: NotConverter.Instance));
            DrawAs(typeof(PasswordBoxEdit), visual);
        }

        /// <summary>The PasswordBox cannot be bound: its password is copied to Text and back.</summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            if (box != null) box.PasswordChanged -= OnBoxPasswordChanged;
            box = GetTemplateChild("PART_Editor") as PasswordBox;
            if (box == null) return;
            box.Password = Text ?? "";
            box.PasswordChanged += OnBoxPasswordChanged;
        }

        private void OnBoxPasswordChanged(object sender, RoutedEventArgs e) => Text = box.Password;

        protected override void OnTextChanged(string text)
        {
            base.OnTextChanged(text);
            if (box != null && box.Password != (text ?? "")) box.Password = text ?? "";
        }
    }

    /// <summary>
    /// Stand-in for DevExpress.Xpf.Editors.CheckEdit: IsChecked follows EditValue; a click toggles it;
    /// Checked/Unchecked are raised when it turns true/false.
    /// </summary>
    public class CheckEdit : BaseEdit
    {
        public static readonly DependencyProperty IsCheckedProperty = DependencyProperty.Register("IsChecked", typeof(bool?), typeof(CheckEdit),
            new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((CheckEdit)d).OnIsCheckedChanged((bool?)e.NewValue)));
        public static readonly DependencyProperty ContentProperty = DependencyProperty.Register("Content", typeof(object), typeof(CheckEdit));
        public static readonly RoutedEvent CheckedEvent = EventManager.RegisterRoutedEvent("Checked", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(CheckEdit));
        public static readonly RoutedEvent UncheckedEvent = EventManager.RegisterRoutedEvent("Unchecked", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(CheckEdit));

        private bool syncingCheck;

        static CheckEdit()
        {
            var box = new FrameworkElementFactory(typeof(CheckBox), "PART_Editor");
            box.SetBinding(ToggleButton.IsCheckedProperty, Bind("IsChecked", BindingMode.TwoWay));
            box.SetBinding(ContentControl.ContentProperty, Bind("Content"));
            box.SetBinding(ToggleButton.IsThreeStateProperty, Bind("IsThreeState"));
            box.SetBinding(IsEnabledProperty, Bind("IsReadOnly", converter: NotConverter.Instance));
            DrawAs(typeof(CheckEdit), box);
        }

        public CheckEdit() { EditValue = false; }

        public bool? IsChecked { get => (bool?)GetValue(IsCheckedProperty); set => SetValue(IsCheckedProperty, value); }
        public object Content { get => GetValue(ContentProperty); set => SetValue(ContentProperty, value); }
        public bool IsThreeState { get; set; }

        public event RoutedEventHandler Checked { add => AddHandler(CheckedEvent, value); remove => RemoveHandler(CheckedEvent, value); }
        public event RoutedEventHandler Unchecked { add => AddHandler(UncheckedEvent, value); remove => RemoveHandler(UncheckedEvent, value); }

        protected override void OnMouseLeftButtonUp(MouseButtonEventArgs e)
        {
            base.OnMouseLeftButtonUp(e);
            if (!IsReadOnly && IsEnabled) IsChecked = IsChecked == true ? (IsThreeState ? (bool?)null : false) : IsChecked == null ? false : true;
        }

        private void OnIsCheckedChanged(bool? value)
        {
            if (!syncingCheck) { syncingCheck = true; try { EditValue = value; } finally { syncingCheck = false; } }
            if (value == true) RaiseEvent(new RoutedEventArgs(CheckedEvent, this));
            else if (value == false) RaiseEvent(new RoutedEventArgs(UncheckedEvent, this));
        }

        protected override void OnEditValueChanged(object oldValue, object newValue)
        {
            if (!syncingCheck)
            {
                syncingCheck = true;
                try { IsChecked = newValue == null || newValue == DBNull.Value ? (bool?)null : Convert.ToBoolean(newValue, CultureInfo.InvariantCulture); }
                finally { syncingCheck = false; }
            }
            base.OnEditValueChanged(oldValue, newValue);
        }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.ImageEdit: holds the image (EditValue) and a menu template.</summary>
    public class ImageEdit : BaseEdit
    {
        static ImageEdit()
        {
            var image = new FrameworkElementFactory(typeof(Image), "PART_Editor");
            image.SetBinding(Image.SourceProperty, Bind("EditValue", converter: new ImageOfValue()));
            image.SetBinding(Image.StretchProperty, Bind("Stretch"));
            DrawAs(typeof(ImageEdit), image);
        }

        /// <summary>
        /// ShowMenu and MenuTemplate are stored only, so no menu appears, unlike DevExpress, where
        /// ImageEdit offers a menu of image commands. Stretch is a plain property, which the
        /// template reads once, when it is applied.
        /// </summary>
        public bool ShowMenu { get; set; } = true;
        public Stretch Stretch { get; set; } = Stretch.Uniform;
        public ControlTemplate MenuTemplate { get; set; }
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.ImageEditToolButton: a WPF button for ImageEdit.MenuTemplate.</summary>
    public class ImageEditToolButton : Button { }

    /// <summary>Turns true into false and false into true (read-only editors disable their control).</summary>
    internal sealed class NotConverter : IValueConverter
    {
        public static readonly NotConverter Instance = new NotConverter();
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture) => !(value is bool b && b);
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) => !(value is bool b && b);
    }

    /// <summary>The image an ImageEdit shows: an ImageSource as it is, image bytes decoded, anything else nothing.</summary>
    internal sealed class ImageOfValue : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (value is ImageSource source) return source;
            if (!(value is byte[] bytes) || bytes.Length == 0) return null;
            try { return new ImageSourceConverter().ConvertFrom(bytes); }
            catch (Exception) { return null; }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture) => throw new NotSupportedException();
    }

    /// <summary>Stand-in for DevExpress.Xpf.Editors.ObjectToDoubleConverter.</summary>
    public class ObjectToDoubleConverter
    {
        /// <summary>
        /// Converts a value to Double: numbers and numeric text convert; an object with a Value
        /// property (e.g. a spreadsheet cell) converts its Value; anything else gives 0.
        /// </summary>
        public static double TryConvertToDouble(object value)
        {
            for (int depth = 0; depth < 4 && value != null; depth++)
            {
                if (value is double d) return d;
                if (value is string s)
                    return double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out d) ? d : 0d;
                if (value is IConvertible c)
                {
                    try { return c.ToDouble(CultureInfo.CurrentCulture); } catch (Exception) { return 0d; }
                }
                var p = value.GetType().GetProperty("NumericValue") ?? value.GetType().GetProperty("Value");
                if (p == null) break;
                value = p.GetValue(value, null);
            }
            return 0d;
        }
    }
}

namespace DevExpress.Xpf.Editors.Validation
{
    /// <summary>Stand-in for DevExpress.Xpf.Editors.Validation.ValidateEventHandler.</summary>
    public delegate void ValidateEventHandler(object sender, DevExpress.Xpf.Editors.ValidationEventArgs e);
}

namespace DevExpress.XtraEditors.DXErrorProvider
{
    /// <summary>Stand-in for DevExpress.XtraEditors.DXErrorProvider.ErrorType (kind of a validation error).</summary>
    public enum ErrorType { None, Default, Information, Warning, Critical, User1, User2, User3, User4, User5, User6, User7, User8, User9 }
}
