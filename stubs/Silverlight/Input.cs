// Stand-in for Silverlight's keyboard, mouse and drop event arguments, and for the user's input:
// UserInput raises on an element the events that the runtime raises when a user clicks, selects,
// presses a key, moves the mouse, drags a slider's thumb or drops files. Keys and drops bubble up
// to the element's parents, as Silverlight's routed events do.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace System.Windows.Input
{
    public enum Key { None, Enter, Escape, Left, Up, Right, Down }

    public delegate void KeyEventHandler(object sender, KeyEventArgs e);

    public class KeyEventArgs : RoutedEventArgs
    {
        public KeyEventArgs(Key key) { Key = key; }
        public Key Key { get; private set; }
        public bool Handled { get; set; }
    }

    public delegate void MouseEventHandler(object sender, MouseEventArgs e);
    public delegate void MouseButtonEventHandler(object sender, MouseButtonEventArgs e);

    public class MouseEventArgs : RoutedEventArgs
    {
        private readonly Point position;
        public MouseEventArgs(Point position) { this.position = position; }

        /// <summary>The position relative to the element that raised the event (nothing is laid out here).</summary>
        public Point GetPosition(UIElement relativeTo) { return position; }
    }

    public class MouseButtonEventArgs : MouseEventArgs
    {
        public MouseButtonEventArgs(Point position) : base(position) { }
        public bool Handled { get; set; }
    }
}

namespace System.Windows
{
    using System.Windows.Input;

    public interface IDataObject
    {
        object GetData(string format);
    }

    public static class DataFormats
    {
        public const string FileDrop = "FileDrop";
    }

    public delegate void DragEventHandler(object sender, DragEventArgs e);

    /// <summary>A drop of files from the desktop: the data answers FileDrop with the files.</summary>
    public class DragEventArgs : RoutedEventArgs, IDataObject
    {
        private readonly FileInfo[] files;
        public DragEventArgs(FileInfo[] files) { this.files = files; }
        public IDataObject Data { get { return this; } }
        public bool Handled { get; set; }
        public object GetData(string format) { return format == DataFormats.FileDrop ? files : null; }
    }

    /// <summary>A user's input, raised on the elements as the runtime raises it.</summary>
    public static class UserInput
    {
        public static void Click(ButtonBase button) { if (button.IsEnabled) button.OnClick(); }

        public static void Select(Selector list, object item) { list.SelectedItem = item; }

        public static void PressKey(UIElement element, Key key)
        {
            KeyEventArgs e = new KeyEventArgs(key) { OriginalSource = element };
            foreach (UIElement x in Route(element).TakeWhile(x => !e.Handled)) x.OnKeyDown(e);
        }

        public static void Drop(UIElement element, params FileInfo[] files)
        {
            DragEventArgs e = new DragEventArgs(files) { OriginalSource = element };
            foreach (UIElement x in Route(element).TakeWhile(x => !e.Handled)) x.OnDrop(e);
        }

        /// <summary>The way a bubbling event goes: the element, then its parents up to the root.</summary>
        private static IEnumerable<UIElement> Route(UIElement element)
        {
            for (UIElement x = element; x != null; x = (x as FrameworkElement)?.Parent as UIElement) yield return x;
        }

        public static void MouseEnter(UIElement element, Point at) { element.OnMouseEnter(new MouseEventArgs(at) { OriginalSource = element }); }
        public static void MouseMove(UIElement element, Point at) { element.OnMouseMove(new MouseEventArgs(at) { OriginalSource = element }); }
        public static void MouseLeave(UIElement element) { element.OnMouseLeave(new MouseEventArgs(new Point()) { OriginalSource = element }); }
        public static void MouseLeftButtonDown(UIElement element, Point at) { element.OnMouseLeftButtonDown(new MouseButtonEventArgs(at) { OriginalSource = element }); }

        /// <summary>Drags a slider's thumb: the drag starts, the slider's value becomes the one given, the drag ends.</summary>
        public static void DragThumb(Thumb thumb, RangeBase slider, double value)
        {
            thumb.OnDragStarted();
            slider.Value = value;
            thumb.OnDragCompleted();
        }
    }
}
