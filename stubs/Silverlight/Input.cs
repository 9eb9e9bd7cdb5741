// Stand-in for Silverlight's keyboard and mouse event arguments. Plain: the runtime (a host or a
// test) creates them with the key or position of the input.
using System;

namespace System.Windows.Input
{
    public enum Key { None, Enter, Escape, Left, Up, Right, Down }

    public class KeyEventArgs : RoutedEventArgs
    {
        public KeyEventArgs(Key key) { Key = key; }
        public Key Key { get; private set; }
        public bool Handled { get; set; }
    }

    public delegate void MouseButtonEventHandler(object sender, MouseButtonEventArgs e);

    public class MouseButtonEventArgs : RoutedEventArgs
    {
        private readonly Point position;
        public MouseButtonEventArgs(Point position) { this.position = position; }
        public bool Handled { get; set; }

        /// <summary>The position relative to the element that raised the event (nothing is laid out here).</summary>
        public Point GetPosition(UIElement relativeTo) { return position; }
    }
}
