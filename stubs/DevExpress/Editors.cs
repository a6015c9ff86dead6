// Stand-in for the DevExpress WPF suite (editors): compile-only, see Xaml.cs.
using System;
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using DevExpress.Xpf.Editors.Validation;
using DevExpress.Xpf.Editors.Validation.Native;
using DevExpress.XtraEditors.DXErrorProvider;

namespace DevExpress.Xpf.Editors
{
    public class ValidationEventArgs : RoutedEventArgs
    {
        public object Value { get; set; }
        public UpdateEditorSource UpdateSource { get; set; }
        public bool IsValid { get; set; } = true;
        /// <summary>
        /// Only clears IsValid and drops the error content and type, which DevExpress keeps and
        /// shows.
        /// </summary>
        public void SetError(object errorContent, ErrorType errorType = ErrorType.Default) { IsValid = false; }
    }
    public delegate void ValidateEventHandler(object sender, ValidationEventArgs e);

    public class BaseEdit : Control
    {
        public static readonly DependencyProperty EditValueProperty =
            DependencyProperty.Register("EditValue", typeof(object), typeof(BaseEdit));
        public object EditValue { get => GetValue(EditValueProperty); set => SetValue(EditValueProperty, value); }
        public bool ValidateOnTextInput { get; set; }
        public bool ValidateOnDataSourceUpdate { get; set; }
        public InvalidValueBehavior InvalidValueBehavior { get; set; }
        public event ValidateEventHandler Validate;
        /// <summary>
        /// Returns true without raising Validate, while DevExpress raises Validate and returns the
        /// outcome.
        /// </summary>
        public bool DoValidate() => true;
    }
    public class InplaceBaseEdit : BaseEdit { }
    public class CheckEdit : BaseEdit
    {
        public static readonly DependencyProperty IsCheckedProperty =
            DependencyProperty.Register("IsChecked", typeof(bool?), typeof(CheckEdit));
        public bool? IsChecked { get => (bool?)GetValue(IsCheckedProperty); set => SetValue(IsCheckedProperty, value); }
    }
    public class TextEditBase : BaseEdit
    {
        /// <summary>
        /// A plain property not tied to EditValue, unlike DevExpress, where the two stay in step.
        /// </summary>
        public string Text { get; set; }
        public int MaxLength { get; set; }
        public CharacterCasing CharacterCasing { get; set; }
        public void SelectAll() { }
    }
    public class TextEdit : TextEditBase { }
    public class PasswordBoxEdit : TextEditBase { }
    public class ButtonInfoBase : FrameworkContentElement { }
    public class ButtonEdit : TextEdit
    {
        public System.Collections.Generic.List<ButtonInfoBase> Buttons { get; } = new System.Collections.Generic.List<ButtonInfoBase>();
        public bool AllowDefaultButton { get; set; } = true;
    }
    public class PopupBaseEdit : ButtonEdit { public bool IsPopupOpen { get; set; } }
    public class DateEdit : PopupBaseEdit { }
    public class LookUpEditBase : PopupBaseEdit
    {
        public object ItemsSource { get; set; }
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public string DisplayText { get; set; }
    }
    public class ComboBoxEdit : LookUpEditBase { }
    public enum FindMode { Default, Always, FindClick }
}

namespace DevExpress.Xpf.Editors.Validation
{
    public enum InvalidValueBehavior { WaitForValidValue, AllowLeaveEditor }
}

namespace DevExpress.Xpf.Editors.Validation.Native
{
    public enum UpdateEditorSource { DoValidate, TextInput, ValueChanging, LostFocus, EnterKeyPressed, ValueChanged, OwnerEndEdit, OwnerClosing, DontValidate }
}

namespace DevExpress.Xpf.Editors.Settings
{
    public class BaseEditSettings : DependencyObject { }
    public class TextEditSettings : BaseEditSettings { public int MaxLength { get; set; } public CharacterCasing CharacterCasing { get; set; } }
    public class CheckEditSettings : BaseEditSettings { public bool IsThreeState { get; set; } }
    public class LookUpEditSettingsBase : TextEditSettings
    {
        public string DisplayMember { get; set; }
        public string ValueMember { get; set; }
        public object ItemsSource { get; set; }
    }
    public class ComboBoxEditSettings : LookUpEditSettingsBase { }
}
