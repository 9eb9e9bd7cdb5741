// Stand-in for the Silverlight controls and panels that the player's views and code use (the core
// controls, the sdk's Label and ChildWindow, OpenFileDialog). Plain: properties keep their values,
// panels keep their children, nothing is drawn; a child window's Show and Close only change its state.
// Buttons, toggles, lists and sliders raise the events that a user's input (UserInput) raises. A list
// box holds, as its template does, a ScrollViewer with a ListBoxItem for each item, made from ItemTemplate.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows.Media;

namespace System.Windows.Controls
{
    public class Control : FrameworkElement
    {
        public Brush Foreground { get; set; }
        public double FontSize { get; set; }
        public bool IsEnabled { get; set; }
        public Control() { IsEnabled = true; FontSize = 11; }

        /// <summary>The root of what the control's template makes (null: it has no parts of its own).</summary>
        internal FrameworkElement TemplateRoot { get; set; }
    }

    public class ContentControl : Control
    {
        private object content;
        public object Content
        {
            get { return content; }
            set { content = value; FrameworkElement e = value as FrameworkElement; if (e != null) e.Parent = this; }
        }
    }

    public class UserControl : Control
    {
        private UIElement content;
        public UIElement Content
        {
            get { return content; }
            set { content = value; FrameworkElement e = value as FrameworkElement; if (e != null) e.Parent = this; }
        }
    }

    /// <summary>The children of a panel; adding one makes the panel its parent.</summary>
    public class UIElementCollection : Collection<UIElement>
    {
        private readonly FrameworkElement owner;
        internal UIElementCollection(FrameworkElement owner) { this.owner = owner; }

        protected override void InsertItem(int index, UIElement item)
        {
            base.InsertItem(index, item);
            FrameworkElement e = item as FrameworkElement;
            if (e == null) return;
            e.Parent = owner;
            if (owner.IsLoaded) owner.Dispatcher.BeginInvoke(e.OnLoaded);   // added to a shown tree: it loads too
        }
    }

    public class Panel : FrameworkElement
    {
        public Panel() { Children = new UIElementCollection(this); }
        public UIElementCollection Children { get; private set; }
    }

    public class Grid : Panel
    {
        public static readonly DependencyProperty ColumnProperty = new DependencyProperty("Column");
    }

    public class RowDefinition : DependencyObject
    {
    }

    public enum Orientation { Vertical, Horizontal }

    public class StackPanel : Panel
    {
        public Orientation Orientation { get; set; }
    }

    public class Border : FrameworkElement
    {
        private UIElement child;
        public UIElement Child
        {
            get { return child; }
            set { child = value; FrameworkElement e = value as FrameworkElement; if (e != null) e.Parent = this; }
        }
    }

    public class TextBlock : FrameworkElement
    {
        public string Text { get; set; }
        public Brush Foreground { get; set; }
        public double FontSize { get; set; }
        public TextWrapping TextWrapping { get; set; }
    }

    public class Button : Primitives.ButtonBase
    {
    }

    public class HyperlinkButton : Primitives.ButtonBase
    {
        public Uri NavigateUri { get; set; }
        public string TargetName { get; set; }
    }

    public class Label : ContentControl
    {
    }

    /// <summary>A text box: the user's typing changes Text.</summary>
    public class TextBox : Control
    {
        private string text = "";
        public string Text
        {
            get { return text; }
            set { if (text == value) return; text = value; OnValueChanged("Text"); }
        }
    }

    /// <summary>A password box: the user's typing changes Password.</summary>
    public class PasswordBox : Control
    {
        private string password = "";
        public string Password
        {
            get { return password; }
            set { if (password == value) return; password = value; OnValueChanged("Password"); }
        }
    }

    public class ItemsControl : Control
    {
        public ItemsControl() { Items = new List<object>(); }

        private IEnumerable itemsSource;
        /// <summary>The items' source; its items become Items.</summary>
        public IEnumerable ItemsSource
        {
            get { return itemsSource; }
            set { itemsSource = value; Items = value == null ? new List<object>() : value.Cast<object>().ToList(); OnItemsChanged(); }
        }

        public IList<object> Items { get; private set; }

        internal virtual void OnItemsChanged() { }
    }

    public delegate void SelectionChangedEventHandler(object sender, SelectionChangedEventArgs e);

    public class SelectionChangedEventArgs : RoutedEventArgs
    {
    }

    public class ListBox : Primitives.Selector
    {
        private readonly ScrollViewer host = new ScrollViewer();
        public ListBox() { host.Parent = this; TemplateRoot = host; }

        private DataTemplate itemTemplate;
        /// <summary>What each item looks like: its element is made anew for each item, with the item as its DataContext.</summary>
        public DataTemplate ItemTemplate
        {
            get { return itemTemplate; }
            set { itemTemplate = value; OnItemsChanged(); }
        }

        internal override void OnItemsChanged()
        {
            StackPanel panel = new StackPanel();
            foreach (object item in Items)
            {
                ListBoxItem container = new ListBoxItem();
                panel.Children.Add(container);
                container.Content = itemTemplate == null ? item : itemTemplate.LoadContent();
                container.DataContext = item;
            }
            host.Content = panel;
        }
    }

    public class ListBoxItem : ContentControl
    {
    }

    public class CheckBox : Primitives.ToggleButton
    {
    }

    public class ComboBox : Primitives.Selector
    {
    }

    public class ScrollViewer : ContentControl
    {
        public double VerticalOffset { get; private set; }
        public void ScrollToVerticalOffset(double offset) { VerticalOffset = offset; }
    }

    public class Slider : Primitives.RangeBase
    {
    }

    public class ToolTip : ContentControl
    {
    }

    public delegate void LoadCompletedEventHandler(object sender, Navigation.NavigationEventArgs e);

    /// <summary>An embedded browser: it shows no page; setting Source reports the load as completed, on the dispatcher.</summary>
    public class WebBrowser : FrameworkElement
    {
        private Uri source;
        public Uri Source
        {
            get { return source; }
            set
            {
                source = value;
                Dispatcher.BeginInvoke(() => { if (LoadCompleted != null) LoadCompleted(this, new Navigation.NavigationEventArgs(value)); });
            }
        }

        public event LoadCompletedEventHandler LoadCompleted;
    }

    /// <summary>A modal window over the page. Show opens it, Close or DialogResult closes it.</summary>
    public class ChildWindow : ContentControl
    {
        public bool IsOpen { get; private set; }
        public string Title { get; set; }

        private bool? dialogResult;
        public bool? DialogResult
        {
            get { return dialogResult; }
            set { dialogResult = value; Close(); }
        }

        public event EventHandler Closed;

        /// <summary>The child windows open now, oldest first.</summary>
        public static IList<ChildWindow> Open { get { lock (open) return open.ToList(); } }
        private static readonly List<ChildWindow> open = new List<ChildWindow>();

        /// <summary>Opens the window over the page; its elements' Loaded follows on the dispatcher.</summary>
        public void Show()
        {
            IsOpen = true;
            lock (open) open.Add(this);
            Dispatcher.BeginInvoke(OnLoaded);
        }

        public void Close()
        {
            if (!IsOpen) return;
            IsOpen = false;
            lock (open) open.Remove(this);
            if (Closed != null) Closed(this, EventArgs.Empty);
        }
    }

    /// <summary>The file dialog: the file it answers with is the one the runtime's host chose (SilverlightRuntime.ChosenFile).</summary>
    public class OpenFileDialog
    {
        public string Filter { get; set; }
        public bool Multiselect { get; set; }
        public FileInfo File { get; private set; }

        public bool? ShowDialog()
        {
            string path = SilverlightRuntime.ChosenFile;
            File = string.IsNullOrEmpty(path) ? null : new FileInfo(path);
            return File != null;
        }
    }
}

namespace System.Windows.Controls.Primitives
{
    /// <summary>A list whose selected item and index follow each other; a change raises SelectionChanged.</summary>
    public class Selector : ItemsControl
    {
        private object selectedItem;
        public object SelectedItem
        {
            get { return selectedItem; }
            set
            {
                int index = value == null ? -1 : Items.IndexOf(value);
                if (index < 0) value = null;
                if (Equals(selectedItem, value)) return;
                selectedItem = value;
                OnValueChanged("SelectedItem");
                OnValueChanged("SelectedValue");
                if (SelectionChanged != null) SelectionChanged(this, new SelectionChangedEventArgs { OriginalSource = this });
            }
        }

        public int SelectedIndex
        {
            get { return selectedItem == null ? -1 : Items.IndexOf(selectedItem); }
            set { SelectedItem = value >= 0 && value < Items.Count ? Items[value] : null; }
        }

        /// <summary>The property of an item that SelectedValue gives.</summary>
        public string SelectedValuePath { get; set; }

        /// <summary>The selected item's SelectedValuePath property; setting it selects the item that has that value.</summary>
        public object SelectedValue
        {
            get { return ValueOf(selectedItem); }
            set { SelectedItem = Items.FirstOrDefault(i => Equals(ValueOf(i), value)); }
        }

        private object ValueOf(object item)
        {
            if (item == null || string.IsNullOrEmpty(SelectedValuePath)) return item;
            return item.GetType().GetProperty(SelectedValuePath).GetValue(item, null);
        }

        public event SelectionChangedEventHandler SelectionChanged;
    }

    /// <summary>A button: a click raises Click and runs its Command when the command can run.</summary>
    public class ButtonBase : ContentControl
    {
        private System.Windows.Input.ICommand command;
        /// <summary>The command that a click runs; the button is enabled while the command can run.</summary>
        public System.Windows.Input.ICommand Command
        {
            get { return command; }
            set
            {
                if (command != null) command.CanExecuteChanged -= CommandCanExecuteChanged;
                command = value;
                if (command != null) command.CanExecuteChanged += CommandCanExecuteChanged;
                CommandCanExecuteChanged(this, EventArgs.Empty);
            }
        }

        private void CommandCanExecuteChanged(object sender, EventArgs e) { IsEnabled = command == null || command.CanExecute(CommandParameter); }

        public object CommandParameter { get; set; }
        public event RoutedEventHandler Click;

        internal virtual void OnClick()
        {
            if (Click != null) Click(this, new RoutedEventArgs { OriginalSource = this });
            if (Command != null && Command.CanExecute(CommandParameter)) Command.Execute(CommandParameter);
        }
    }

    /// <summary>A button that is checked or not: a click toggles it; each change raises Checked or Unchecked.</summary>
    public class ToggleButton : ButtonBase
    {
        private bool? isChecked = false;
        public bool? IsChecked
        {
            get { return isChecked; }
            set
            {
                if (isChecked == value) return;
                isChecked = value;
                OnValueChanged("IsChecked");
                RoutedEventHandler handler = value == true ? Checked : value == false ? Unchecked : null;
                if (handler != null) handler(this, new RoutedEventArgs { OriginalSource = this });
            }
        }

        public event RoutedEventHandler Checked;
        public event RoutedEventHandler Unchecked;

        internal override void OnClick()
        {
            IsChecked = IsChecked != true;
            base.OnClick();
        }
    }

    public class RangeBase : Control
    {
        public RangeBase() { Maximum = 1; }
        public double Minimum { get; set; }
        public double Maximum { get; set; }

        private double value;
        public double Value
        {
            get { return value; }
            set
            {
                double old = this.value;
                this.value = Math.Max(Minimum, Math.Min(Maximum, value));
                if (old == this.value) return;
                OnValueChanged("Value");
                if (ValueChanged != null) ValueChanged(this, new RoutedPropertyChangedEventArgs<double>(old, this.value));
            }
        }

        public event RoutedPropertyChangedEventHandler<double> ValueChanged;
    }

    public delegate void DragStartedEventHandler(object sender, DragStartedEventArgs e);
    public delegate void DragCompletedEventHandler(object sender, DragCompletedEventArgs e);
    public class DragStartedEventArgs : RoutedEventArgs { }
    public class DragCompletedEventArgs : RoutedEventArgs { }

    /// <summary>A slider's thumb: a user's drag raises DragStarted, then DragCompleted.</summary>
    public class Thumb : Control
    {
        public event DragStartedEventHandler DragStarted;
        public event DragCompletedEventHandler DragCompleted;
        internal void OnDragStarted() { if (DragStarted != null) DragStarted(this, new DragStartedEventArgs { OriginalSource = this }); }
        internal void OnDragCompleted() { if (DragCompleted != null) DragCompleted(this, new DragCompletedEventArgs { OriginalSource = this }); }
    }
}

namespace System.Windows
{
    public delegate void RoutedPropertyChangedEventHandler<T>(object sender, RoutedPropertyChangedEventArgs<T> e);

    public class RoutedPropertyChangedEventArgs<T> : RoutedEventArgs
    {
        public RoutedPropertyChangedEventArgs(T oldValue, T newValue) { OldValue = oldValue; NewValue = newValue; }
        public T OldValue { get; private set; }
        public T NewValue { get; private set; }
    }
}

namespace System.Windows.Navigation
{
    public class NavigationEventArgs : EventArgs
    {
        public NavigationEventArgs(Uri uri) { Uri = uri; }
        public Uri Uri { get; private set; }
    }
}
