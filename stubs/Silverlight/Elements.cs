// Stand-in for Silverlight's element base classes (DependencyObject, UIElement, FrameworkElement)
// and their value types. Plain: properties keep their values, events are raised when the project's
// code, the XAML loader or a user's input (UserInput) causes them, nothing is laid out or drawn.
using System;
using System.Collections.Generic;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Threading;

namespace System.Windows
{
    public enum Visibility { Visible = 0, Collapsed = 1 }
    public enum HorizontalAlignment { Left, Center, Right, Stretch }
    public enum VerticalAlignment { Top, Center, Bottom, Stretch }
    public enum TextWrapping { NoWrap, Wrap }

    public struct Thickness
    {
        public Thickness(double uniformLength) : this(uniformLength, uniformLength, uniformLength, uniformLength) { }
        public Thickness(double left, double top, double right, double bottom) { Left = left; Top = top; Right = right; Bottom = bottom; }
        public double Left { get; set; }
        public double Top { get; set; }
        public double Right { get; set; }
        public double Bottom { get; set; }
    }

    public struct Point
    {
        public Point(double x, double y) { X = x; Y = y; }
        public double X { get; set; }
        public double Y { get; set; }
    }

    public struct Size
    {
        public Size(double width, double height) { Width = width; Height = height; }
        public double Width { get; set; }
        public double Height { get; set; }
    }

    public struct Duration
    {
        public Duration(TimeSpan timeSpan) { TimeSpan = timeSpan; HasTimeSpan = true; }
        public TimeSpan TimeSpan { get; private set; }
        public bool HasTimeSpan { get; private set; }
    }

    public delegate void SizeChangedEventHandler(object sender, SizeChangedEventArgs e);

    public class SizeChangedEventArgs : RoutedEventArgs
    {
    }

    public class DependencyProperty
    {
        internal DependencyProperty(string name) { Name = name; }
        public string Name { get; private set; }
        internal object DefaultValue { get; private set; }

        public static DependencyProperty Register(string name, Type propertyType, Type ownerType, PropertyMetadata typeMetadata)
        {
            object defaultValue = typeMetadata != null ? typeMetadata.DefaultValue : propertyType.IsValueType ? Activator.CreateInstance(propertyType) : null;
            return new DependencyProperty(name) { DefaultValue = defaultValue };
        }
    }

    public class PropertyMetadata
    {
        public PropertyMetadata(object defaultValue) { DefaultValue = defaultValue; }
        public object DefaultValue { get; private set; }
    }

    public class DependencyObject
    {
        private readonly Dictionary<DependencyProperty, object> values = new Dictionary<DependencyProperty, object>();

        public Dispatcher Dispatcher { get { return Dispatcher.Main; } }

        public bool CheckAccess() { return Dispatcher.CheckAccess(); }

        public object GetValue(DependencyProperty dp)
        {
            object value;
            return values.TryGetValue(dp, out value) ? value : dp.DefaultValue;
        }

        /// <summary>
        /// Any value is stored here, whatever its type, while Silverlight's SetValue throws
        /// ArgumentException when the value does not fit the property's type.
        /// </summary>
        public void SetValue(DependencyProperty dp, object value)
        {
            bool changed = !Equals(GetValue(dp), value);
            values[dp] = value;
            if (changed) OnValueChanged(dp.Name);
        }

        /// <summary>Raised when a property that a user can change (and a two-way binding writes back) has changed.</summary>
        internal event Action<string> ValueChanged;
        internal void OnValueChanged(string property) { if (ValueChanged != null) ValueChanged(property); }
    }

    public delegate void RoutedEventHandler(object sender, RoutedEventArgs e);

    public class RoutedEventArgs : EventArgs
    {
        public object OriginalSource { get; set; }
    }

    public class ExceptionRoutedEventArgs : RoutedEventArgs
    {
        public ExceptionRoutedEventArgs(Exception errorException) { ErrorException = errorException; }
        public Exception ErrorException { get; private set; }
    }

    public class UIElement : DependencyObject
    {
        public Visibility Visibility { get; set; }

        private readonly List<KeyValuePair<RoutedEvent, Delegate>> handlers = new List<KeyValuePair<RoutedEvent, Delegate>>();

        /// <summary>
        /// handledEventsToo is ignored, and RaiseEvent calls every handler even after one has set
        /// Handled, unlike Silverlight, which skips handlers added with false once the event is
        /// handled.
        /// </summary>
        public void AddHandler(RoutedEvent routedEvent, Delegate handler, bool handledEventsToo)
        {
            handlers.Add(new KeyValuePair<RoutedEvent, Delegate>(routedEvent, handler));
        }

        /// <summary>Raises a routed event on this element's handlers (the runtime does so on input).</summary>
        public void RaiseEvent(RoutedEvent routedEvent, RoutedEventArgs e)
        {
            foreach (KeyValuePair<RoutedEvent, Delegate> h in handlers.ToArray())
            {
                if (h.Key == routedEvent) h.Value.DynamicInvoke(this, e);
            }
        }

        public static readonly RoutedEvent MouseLeftButtonDownEvent = new RoutedEvent("MouseLeftButtonDown");

        public bool AllowDrop { get; set; }
        public event KeyEventHandler KeyDown;
        public event MouseEventHandler MouseMove;
        public event MouseEventHandler MouseEnter;
        public event MouseEventHandler MouseLeave;
        public event MouseButtonEventHandler MouseLeftButtonDown;
        public event DragEventHandler Drop;

        internal void OnKeyDown(KeyEventArgs e) { if (KeyDown != null) KeyDown(this, e); }
        internal void OnMouseMove(MouseEventArgs e) { if (MouseMove != null) MouseMove(this, e); }
        internal void OnMouseEnter(MouseEventArgs e) { if (MouseEnter != null) MouseEnter(this, e); }
        internal void OnMouseLeave(MouseEventArgs e) { if (MouseLeave != null) MouseLeave(this, e); }
        internal void OnDrop(DragEventArgs e) { if (AllowDrop && Drop != null) Drop(this, e); }

        internal void OnMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            if (MouseLeftButtonDown != null) MouseLeftButtonDown(this, e);
            RaiseEvent(MouseLeftButtonDownEvent, e);
        }
    }

    public sealed class RoutedEvent
    {
        internal RoutedEvent(string name) { Name = name; }
        public string Name { get; private set; }
    }

    public class FrameworkElement : UIElement
    {
        public FrameworkElement() { Width = double.NaN; Height = double.NaN; Resources = new ResourceDictionary(); }

        public string Name { get; set; }
        public double Width { get; set; }
        public double Height { get; set; }
        /// <summary>
        /// This gives Width, or 0 when no width is set, since nothing is laid out; in Silverlight
        /// ActualWidth and ActualHeight come from layout, whatever Width says.
        /// </summary>
        public double ActualWidth { get { return double.IsNaN(Width) ? 0 : Width; } }
        public double ActualHeight { get { return double.IsNaN(Height) ? 0 : Height; } }
        public Thickness Margin { get; set; }
        public HorizontalAlignment HorizontalAlignment { get; set; }
        public VerticalAlignment VerticalAlignment { get; set; }
        public ResourceDictionary Resources { get; private set; }
        public DependencyObject Parent { get; internal set; }

        private object dataContext;
        /// <summary>The data context, inherited from the parent when not set here.</summary>
        public object DataContext
        {
            get
            {
                if (dataContext != null) return dataContext;
                FrameworkElement parent = Parent as FrameworkElement;
                return parent == null ? null : parent.DataContext;
            }
            set
            {
                if (dataContext == value) return;
                dataContext = value;
                ForTree(this, e => e.Bindings.ForEach(b => b.Refresh()));
            }
        }

        /// <summary>The bindings written on this element or on the triggers and actions attached to it.</summary>
        internal readonly List<BindingExpression> Bindings = new List<BindingExpression>();

        public event RoutedEventHandler Loaded;
        internal void OnLoaded() { ForTree(this, e => { e.IsLoaded = true; if (e.Loaded != null) e.Loaded(e, new RoutedEventArgs { OriginalSource = e }); }); }

        /// <summary>Whether the element is in a tree that has been shown (its Loaded was raised).</summary>
        internal bool IsLoaded { get; private set; }

        /// <summary>Runs the action on this element and on each element below it, parents first.</summary>
        internal static void ForTree(FrameworkElement element, Action<FrameworkElement> action)
        {
            action(element);
            for (int i = 0; i < Media.VisualTreeHelper.GetChildrenCount(element); i++)
            {
                FrameworkElement child = Media.VisualTreeHelper.GetChild(element, i) as FrameworkElement;
                if (child != null) ForTree(child, action);
            }
        }

        internal Dictionary<string, object> NameScope;

        /// <summary>Finds a named element of the XAML this element was loaded from or belongs to.</summary>
        public object FindName(string name)
        {
            for (FrameworkElement e = this; e != null; e = e.Parent as FrameworkElement)
            {
                object found;
                if (e.NameScope != null && e.NameScope.TryGetValue(name, out found)) return found;
            }
            return null;
        }
    }

    /// <summary>
    /// The body is empty here, so GoToState is missing; in Silverlight, VisualStateManager switches
    /// a control's visual states through GoToState.
    /// </summary>
    public class VisualStateManager : DependencyObject
    {
    }

    public class VisualStateGroup : DependencyObject
    {
    }

    public class VisualState : DependencyObject
    {
    }
}
