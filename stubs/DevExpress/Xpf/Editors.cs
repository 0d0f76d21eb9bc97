// Stand-in for DevExpress DevExpress.Xpf.Editors and DevExpress.Xpf.Editors.Settings WPF controls, called members only:
// the editors (TextEdit, ButtonEdit, ComboBoxEdit, DateEdit, MemoEdit, PasswordBoxEdit, CheckEdit), their buttons,
// events and localizer, and the grid columns' edit settings. WPF does not run here: these let the XAML and code
// compile and keep what they set; EditValue, Text and SelectedItem follow each other and raise the change events.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Markup;
using DevExpress.Utils.Localization;

[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors", "DevExpress.Xpf.Editors")]
[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors", "DevExpress.Xpf.Editors.Settings")]
[assembly: XmlnsDefinition("http://schemas.devexpress.com/winfx/2008/xaml/editors/internal", "DevExpress.Xpf.Editors")]

namespace DevExpress.Xpf.Editors
{
    public enum MaskType
    {
        None,
        DateTime,
        Numeric
    }

    public enum GlyphKind
    {
        None,
        Left,
        Right,
        Refresh,
        Plus,
        Edit,
        Delete,
        User
    }

    public class EditValueChangedEventArgs : RoutedEventArgs
    {
        public EditValueChangedEventArgs(object oldValue, object newValue) : base(BaseEdit.EditValueChangedEvent)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public object OldValue { get; }
        public object NewValue { get; }
    }

    public delegate void EditValueChangedEventHandler(object sender, EditValueChangedEventArgs e);

    public class EditValueChangingEventArgs : RoutedEventArgs
    {
        public EditValueChangingEventArgs(object newValue)
        {
            NewValue = newValue;
        }

        public object NewValue { get; }
    }

    public delegate void EditValueChangingEventHandler(object sender, EditValueChangingEventArgs e);

    // The text typed into a lookup editor that matches none of its items.
    public class ProcessNewValueEventArgs : RoutedEventArgs
    {
        public string DisplayText { get; set; }
        public object NewValue { get; set; }
    }

    public delegate void ProcessNewValueEventHandler(DependencyObject sender, ProcessNewValueEventArgs e);

    public class BaseEdit : Control
    {
        public static readonly DependencyProperty EditValueProperty = DependencyProperty.Register(nameof(EditValue), typeof(object), typeof(BaseEdit),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((BaseEdit)d).OnEditValueChanged(e.OldValue, e.NewValue)));

        public static readonly RoutedEvent EditValueChangedEvent = EventManager.RegisterRoutedEvent(
            nameof(EditValueChanged), RoutingStrategy.Direct, typeof(EditValueChangedEventHandler), typeof(BaseEdit));

        public object EditValue
        {
            get { return GetValue(EditValueProperty); }
            set { SetValue(EditValueProperty, value); }
        }

        /// <summary>
        /// DisplayText here is only EditValue passed through Convert.ToString with the current
        /// culture; DevExpress applies the editor's display format or mask to it.
        /// </summary>
        public string DisplayText => Convert.ToString(EditValue, CultureInfo.CurrentCulture);
        public bool IsReadOnly { get; set; }
        public bool ShowBorder { get; set; } = true;
        public bool ShowSizeGrip { get; set; }

        public event EditValueChangingEventHandler EditValueChanging;

        public event EditValueChangedEventHandler EditValueChanged
        {
            add { AddHandler(EditValueChangedEvent, value); }
            remove { RemoveHandler(EditValueChangedEvent, value); }
        }

        protected virtual void OnEditValueChanged(object oldValue, object newValue)
        {
            // EditValueChanging is raised here after EditValue already holds the new value, and a
            // handler cannot cancel it; in DevExpress it comes before the change and can cancel
            // it.
            EditValueChanging?.Invoke(this, new EditValueChangingEventArgs(newValue));
            RaiseEvent(new EditValueChangedEventArgs(oldValue, newValue));
        }
    }

    // Text is EditValue as text; text typed in sets EditValue.
    public class TextEdit : BaseEdit
    {
        public static readonly DependencyProperty TextProperty = DependencyProperty.Register(nameof(Text), typeof(string), typeof(TextEdit),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnTextChanged));

        public string Text
        {
            get { return (string)GetValue(TextProperty); }
            set { SetValue(TextProperty, value); }
        }

        /// <summary>
        /// MaxLength, Mask and MaskType are only stored. No length limit is enforced, and text set
        /// into Text goes to EditValue as the string itself. DevExpress limits the input and turns
        /// masked numeric or date text into that type.
        /// </summary>
        public int MaxLength { get; set; }
        public int SelectionStart { get; set; }
        public string Mask { get; set; }
        public MaskType MaskType { get; set; }
        public bool MaskUseAsDisplayFormat { get; set; }

        protected override void OnEditValueChanged(object oldValue, object newValue)
        {
            Text = DisplayText;
            base.OnEditValueChanged(oldValue, newValue);
        }

        private static void OnTextChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var edit = (TextEdit)d;
            if (edit.DisplayText != (string)e.NewValue)
            {
                edit.EditValue = e.NewValue;
            }
        }
    }

    public class PasswordBoxEdit : TextEdit
    {
    }

    public class ButtonInfo : ContentControl
    {
        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register(nameof(Command), typeof(ICommand), typeof(ButtonInfo));

        public static readonly DependencyProperty CommandParameterProperty = DependencyProperty.Register(nameof(CommandParameter), typeof(object), typeof(ButtonInfo));

        public ICommand Command
        {
            get { return (ICommand)GetValue(CommandProperty); }
            set { SetValue(CommandProperty, value); }
        }

        public object CommandParameter
        {
            get { return GetValue(CommandParameterProperty); }
            set { SetValue(CommandParameterProperty, value); }
        }

        public GlyphKind GlyphKind { get; set; }

        /// <summary>
        /// Click is never raised in this stub; DevExpress raises it when the button is clicked.
        /// </summary>
        public event RoutedEventHandler Click;
    }

    public class ButtonInfoCollection : ObservableCollection<ButtonInfo>
    {
    }

    [ContentProperty("Buttons")]
    public class ButtonEdit : TextEdit
    {
        public ButtonInfoCollection Buttons { get; } = new ButtonInfoCollection();
        public bool AllowDefaultButton { get; set; } = true;
        public bool ShowText { get; set; } = true;
    }

    public class PopupBaseEdit : ButtonEdit
    {
        public bool IsPopupOpen { get; set; }
    }

    public class DateEdit : PopupBaseEdit
    {
    }

    public class MemoEdit : PopupBaseEdit
    {
        public bool ShowIcon { get; set; } = true;
        public TextWrapping TextWrapping { get; set; }
    }

    // Choosing an item sets EditValue to its ValueMember (the item itself when none is named).
    public class LookUpEditBase : PopupBaseEdit
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(nameof(ItemsSource), typeof(object), typeof(LookUpEditBase));

        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(nameof(SelectedItem), typeof(object), typeof(LookUpEditBase),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnSelectedItemChanged));

        public object ItemsSource
        {
            get { return GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public object SelectedItem
        {
            get { return GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }

        /// <summary>
        /// DisplayMember is only stored: Text shows EditValue itself, so with a ValueMember it
        /// shows the value, not the display member as DevExpress does. ProcessNewValue is never
        /// raised here.
        /// </summary>
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public bool ImmediatePopup { get; set; }
        public bool IncrementalFiltering { get; set; }
        public bool IsTextEditable { get; set; } = true;

        public event RoutedEventHandler SelectedIndexChanged;
        public event ProcessNewValueEventHandler ProcessNewValue;

        private static void OnSelectedItemChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var edit = (LookUpEditBase)d;
            var item = e.NewValue;
            // Only this direction is kept in step: setting EditValue does not change SelectedItem
            // here, whereas DevExpress selects the item whose value matches.
            edit.EditValue = item == null || string.IsNullOrEmpty(edit.ValueMember) ? item : TypeDescriptor.GetProperties(item)[edit.ValueMember]?.GetValue(item);
            edit.SelectedIndexChanged?.Invoke(edit, new RoutedEventArgs());
        }
    }

    public class ComboBoxEdit : LookUpEditBase
    {
    }

    [ContentProperty("Content")]
    public class CheckEdit : BaseEdit
    {
        public static readonly DependencyProperty IsCheckedProperty = DependencyProperty.Register(nameof(IsChecked), typeof(bool?), typeof(CheckEdit),
            new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnIsCheckedChanged));

        public bool? IsChecked
        {
            get { return (bool?)GetValue(IsCheckedProperty); }
            set { SetValue(IsCheckedProperty, value); }
        }

        public static readonly DependencyProperty CommandProperty = DependencyProperty.Register(nameof(Command), typeof(ICommand), typeof(CheckEdit));

        public ICommand Command
        {
            get { return (ICommand)GetValue(CommandProperty); }
            set { SetValue(CommandProperty, value); }
        }

        public object Content { get; set; }
        public bool IsThreeState { get; set; }

        public event RoutedEventHandler Checked;
        public event RoutedEventHandler Unchecked;

        private static void OnIsCheckedChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var edit = (CheckEdit)d;
            edit.EditValue = e.NewValue;
            (true.Equals(e.NewValue) ? edit.Checked : false.Equals(e.NewValue) ? edit.Unchecked : null)?.Invoke(edit, new RoutedEventArgs());
        }
    }

    public enum EditorStringId
    {
        Clear,
        FilterClauseAnyOf,
        FilterClauseBeginsWith,
        FilterClauseBetween,
        FilterClauseBetweenAnd,
        FilterClauseContains,
        FilterClauseDoesNotContain,
        FilterClauseDoesNotEqual,
        FilterClauseEndsWith,
        FilterClauseEquals,
        FilterClauseGreater,
        FilterClauseGreaterOrEqual,
        FilterClauseIsNotNull,
        FilterClauseIsNotNullOrEmpty,
        FilterClauseIsNull,
        FilterClauseIsNullOrEmpty,
        FilterClauseLess,
        FilterClauseLessOrEqual,
        FilterClauseLike,
        FilterClauseNoneOf,
        FilterClauseNotBetween,
        FilterClauseNotLike,
        FilterEmptyValueText,
        FilterGroupAddCondition,
        FilterGroupAddGroup,
        FilterGroupAnd,
        FilterGroupClearAll,
        FilterGroupNotAnd,
        FilterGroupNotOr,
        FilterGroupOr,
        FilterGroupRemoveGroup,
        FilterToolTipKeysAdd,
        FilterToolTipKeysRemove,
        FilterToolTipNodeAction,
        FilterToolTipNodeAdd,
        FilterToolTipNodeRemove,
        FilterToolTipValueType,
        LookUpAddNew,
        LookUpClose,
        LookUpSearch
    }

    public class EditorLocalizer : XtraLocalizer<EditorStringId>
    {
    }
}

namespace DevExpress.Xpf.Editors.Settings
{
    public class BaseEditSettings : FrameworkContentElement
    {
    }

    public class TextEditSettings : BaseEditSettings
    {
        public bool AutoComplete { get; set; }
        public bool ShowSizeGrip { get; set; }
        public string Mask { get; set; }
        public MaskType MaskType { get; set; }
        public bool MaskUseAsDisplayFormat { get; set; }
        public CultureInfo MaskCulture { get; set; }
    }

    public class CalcEditSettings : TextEditSettings
    {
    }

    public class ComboBoxEditSettings : TextEditSettings
    {
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(nameof(ItemsSource), typeof(object), typeof(ComboBoxEditSettings));

        public object ItemsSource
        {
            get { return GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public bool ImmediatePopup { get; set; }
        public bool IncrementalFiltering { get; set; }
        public bool IsTextEditable { get; set; } = true;
        public bool ValidateOnTextInput { get; set; }
    }
}
