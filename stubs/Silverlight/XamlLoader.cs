// Stand-in for the XAML parser behind Silverlight's Application.LoadComponent: it creates a view's
// elements with their XAML types, nests them as the XAML does, sets the attributes that map to plain
// properties (text, numbers, enums, booleans) and registers each x:Name in the view's name scope.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Controls;
using System.Xml.Linq;

namespace System.Windows
{
    internal static class XamlLoader
    {
        private const string Presentation = "http://schemas.microsoft.com/winfx/2006/xaml/presentation";
        private const string Sdk = "http://schemas.microsoft.com/winfx/2006/xaml/presentation/sdk";
        private const string Xaml = "http://schemas.microsoft.com/winfx/2006/xaml";

        private static readonly string[] PresentationNamespaces =
        {
            "System.Windows", "System.Windows.Controls", "System.Windows.Controls.Primitives",
            "System.Windows.Media", "System.Windows.Media.Animation", "System.Windows.Shapes",
        };

        internal static void Load(object component, Stream xaml)
        {
            XElement root = XElement.Load(xaml);
            Dictionary<string, object> scope = new Dictionary<string, object>();
            FrameworkElement element = component as FrameworkElement;
            if (element != null) element.NameScope = scope;
            Fill(component, root, scope);
        }

        private static object Create(XElement xml, Dictionary<string, object> scope)
        {
            Type type = ResolveType(xml.Name);
            object instance = Activator.CreateInstance(type);
            Fill(instance, xml, scope);
            return instance;
        }

        private static void Fill(object instance, XElement xml, Dictionary<string, object> scope)
        {
            foreach (XAttribute attribute in xml.Attributes())
            {
                if (attribute.IsNamespaceDeclaration) continue;
                if (attribute.Name.Namespace == Xaml)
                {
                    if (attribute.Name.LocalName == "Name") Register(instance, attribute.Value, scope);
                    continue;
                }
                SetProperty(instance, attribute.Name.LocalName, attribute.Value);
            }

            foreach (XElement child in xml.Elements())
            {
                int dot = child.Name.LocalName.IndexOf('.');
                if (dot > 0)
                {
                    // A property element: its children belong to that property of the owner.
                    object[] values = child.Elements().Select(e => Create(e, scope)).ToArray();
                    SetPropertyElement(instance, child.Name.LocalName.Substring(dot + 1), values);
                }
                else
                {
                    AddChild(instance, Create(child, scope));
                }
            }
        }

        private static void Register(object instance, string name, Dictionary<string, object> scope)
        {
            scope[name] = instance;
            PropertyInfo property = instance.GetType().GetProperty("Name");
            if (property != null && property.CanWrite) property.SetValue(instance, name, null);
        }

        private static Type ResolveType(XName name)
        {
            string ns = name.NamespaceName;
            IEnumerable<string> candidates;
            if (ns == Presentation) candidates = PresentationNamespaces.Select(n => n + "." + name.LocalName);
            else if (ns == Sdk) candidates = new[] { "System.Windows.Controls." + name.LocalName };
            else if (ns.StartsWith("clr-namespace:", StringComparison.Ordinal))
            {
                string clr = ns.Substring("clr-namespace:".Length).Split(';')[0];
                candidates = new[] { clr + "." + name.LocalName };
            }
            else throw new NotSupportedException("XAML namespace " + ns);

            foreach (string fullName in candidates)
            {
                foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
                {
                    Type type = assembly.GetType(fullName);
                    if (type != null) return type;
                }
            }
            throw new TypeLoadException("No XAML type " + name);
        }

        private static void SetProperty(object instance, string name, string text)
        {
            if (name.Contains(".")) return;   // attached properties (Grid.Row and the like) are not laid out here
            PropertyInfo property = instance.GetType().GetProperty(name);
            if (property == null || !property.CanWrite) return;
            Type type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
            object value;
            if (type == typeof(string) || type == typeof(object)) value = text;
            else if (type.IsEnum) value = Enum.Parse(type, text);
            else if (type.IsPrimitive) value = Convert.ChangeType(text, type, System.Globalization.CultureInfo.InvariantCulture);
            else return;   // brushes, thicknesses and other drawing values
            property.SetValue(instance, value, null);
        }

        private static void SetPropertyElement(object instance, string name, object[] values)
        {
            PropertyInfo property = instance.GetType().GetProperty(name);
            if (property == null) return;   // attached property elements (VisualStateGroups, ToolTip)
            IDictionary dictionary = property.GetValue(instance, null) as IDictionary;
            if (dictionary != null)
            {
                foreach (object value in values) dictionary[KeyOf(value)] = value;
            }
            else if (values.Length == 1 && property.CanWrite)
            {
                property.SetValue(instance, values[0], null);
            }
        }

        private static object KeyOf(object value)
        {
            PropertyInfo name = value.GetType().GetProperty("Name");
            object key = name == null ? null : name.GetValue(value, null);
            return key ?? value;
        }

        private static void AddChild(object parent, object child)
        {
            if (parent is Panel) ((Panel)parent).Children.Add((UIElement)child);
            else if (parent is UserControl) ((UserControl)parent).Content = (UIElement)child;
            else if (parent is ContentControl) ((ContentControl)parent).Content = child;
            else if (parent is Border) ((Border)parent).Child = (UIElement)child;
        }
    }
}
