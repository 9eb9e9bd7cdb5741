// Stand-in for the Silverlight Media Framework's captions (the timed-text style, caption regions and
// elements, and the presenter that shows them) and its GetVisualChild extension. The presenter is a
// renderer: it draws nothing.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Microsoft.SilverlightMediaFramework.Core.Accessibility.Captions
{
    public enum LengthUnit { Pixel, Percentage }
    public enum DisplayAlign { Before, Center, After }

    public class Length
    {
        public LengthUnit Unit { get; set; }
        public double Value { get; set; }
    }

    public class Origin
    {
        public Origin() { Left = new Length(); Top = new Length(); }
        public Length Left { get; set; }
        public Length Top { get; set; }
    }

    public class Extent
    {
        public Extent() { Width = new Length(); Height = new Length(); }
        public Length Width { get; set; }
        public Length Height { get; set; }
    }

    public class Padding
    {
        public Padding() { Left = new Length(); Right = new Length(); Top = new Length(); Bottom = new Length(); }
        public Length Left { get; set; }
        public Length Right { get; set; }
        public Length Top { get; set; }
        public Length Bottom { get; set; }
    }

    public class TimedTextStyle
    {
        public TimedTextStyle()
        {
            Origin = new Origin();
            Extent = new Extent();
            Padding = new Padding();
            FontSize = new Length();
            OutlineWidth = new Length();
        }

        public Color BackgroundColor { get; set; }
        public Color Color { get; set; }
        public Color OutlineColor { get; set; }
        public Length OutlineWidth { get; set; }
        public Origin Origin { get; set; }
        public Extent Extent { get; set; }
        public Padding Padding { get; set; }
        public DisplayAlign DisplayAlign { get; set; }
        public TextWrapping WrapOption { get; set; }
        public FontFamily FontFamily { get; set; }
        public Length FontSize { get; set; }
    }

    public class CaptionElement
    {
        public CaptionElement() { Style = new TimedTextStyle(); }
        public TimeSpan Begin { get; set; }
        public TimeSpan End { get; set; }
        public object Content { get; set; }
        public TimedTextStyle Style { get; private set; }
    }

    public class CaptionRegion
    {
        public CaptionRegion() { Style = new TimedTextStyle(); Children = new List<CaptionElement>(); }
        public TimedTextStyle Style { get; private set; }
        public IList<CaptionElement> Children { get; private set; }
    }
}

namespace Microsoft.SilverlightMediaFramework.Core.Accessibility.Controls
{
    using Microsoft.SilverlightMediaFramework.Core.Accessibility.Captions;

    public class CaptionBlockRegion : Control
    {
        public CaptionRegion CaptionRegion { get; set; }
    }

    public class CaptionsPresenter : ItemsControl
    {
        public Size RenderSize { get { return new Size(ActualWidth, ActualHeight); } }
        /// <summary>
        /// Nothing in this stub raises this event, whereas Silverlight raises SizeChanged on a
        /// control when layout changes its size.
        /// </summary>
        public event SizeChangedEventHandler SizeChanged;

        /// <summary>Would draw the captions of its regions that the position falls in; nothing is drawn here.</summary>
        public void UpdateCaptions(TimeSpan mediaPosition, bool isSeeking) { }
    }
}

namespace Microsoft.SilverlightMediaFramework.Utilities.Extensions
{
    public static class VisualTreeExtensions
    {
        /// <summary>The first element of type T below this one in the visual tree (depth first), or null.</summary>
        public static T GetVisualChild<T>(this DependencyObject element) where T : DependencyObject
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(element); i++)
            {
                DependencyObject child = VisualTreeHelper.GetChild(element, i);
                T found = child as T ?? child.GetVisualChild<T>();
                if (found != null) return found;
            }
            return null;
        }
    }
}
