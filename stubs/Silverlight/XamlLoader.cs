// Stand-in for the XAML parser behind Silverlight's Application.LoadComponent: it creates a view's
// elements with their XAML types, nests them as the XAML does, sets the attributes that map to plain
// properties (text, numbers, enums, booleans), applies {Binding} attribute values, fills attached
// collections (Interaction.Triggers), keeps a DataTemplate's XAML to be made for each item, and
// registers each x:Name in the view's name scope.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Controls;
using System.Windows.Markup;
using System.Xml.Linq;

namespace System.Windows.Markup
{
    /// <summary>Names the property that a type's XAML content fills.</summary>
    [AttributeUsage(AttributeTargets.Class, Inherited = true)]
    public sealed class ContentPropertyAttribute : Attribute
    {
        public ContentPropertyAttribute(string name) { Name = name; }
        public string Name { get; private set; }
    }
}

namespace System.Windows
{
    /// <summary>An item's look, kept as XAML: LoadContent makes its element anew.</summary>
    public class DataTemplate : DependencyObject
    {
        private readonly XElement xaml;
        internal DataTemplate(XElement xaml) { this.xaml = xaml; }
        public DependencyObject LoadContent() { return XamlLoader.LoadTemplate(xaml); }
    }

    internal static class XamlLoader
    {
        private const string Presentation = "http://schemas.microsoft.com/winfx/2006/xaml/presentation";
        private const string Sdk = "http://schemas.microsoft.com/winfx/2006/xaml/presentation/sdk";
        private const string Xaml = "http://schemas.microsoft.com/winfx/2006/xaml";
        private const string Interactivity = "http://schemas.microsoft.com/expression/2010/interactivity";
        private const string Interactions = "http://schemas.microsoft.com/expression/2010/interactions";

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
            Fill(component, root, scope, element);
        }

        private static object Create(XElement xml, Dictionary<string, object> scope, FrameworkElement context)
        {
            Type type = ResolveType(xml.Name);
            if (type == typeof(DataTemplate)) return new DataTemplate(xml.Elements().Single());
            object instance = Activator.CreateInstance(type);
            Fill(instance, xml, scope, context);
            return instance;
        }

        /// <summary>Makes the element that a template's XAML describes, in a name scope of its own.</summary>
        internal static FrameworkElement LoadTemplate(XElement xml)
        {
            return (FrameworkElement)Create(xml, new Dictionary<string, object>(), null);
        }

        /// <summary>Fills an instance from its XAML; context is the element whose DataContext its bindings read.</summary>
        private static void Fill(object instance, XElement xml, Dictionary<string, object> scope, FrameworkElement context)
        {
            context = instance as FrameworkElement ?? context;
            foreach (XAttribute attribute in xml.Attributes())
            {
                if (attribute.IsNamespaceDeclaration) continue;
                if (attribute.Name.Namespace == Xaml)
                {
                    if (attribute.Name.LocalName == "Name") Register(instance, attribute.Value, scope);
                    continue;
                }
                // Only {Binding} is treated as a markup extension here; any other, such as
                // {StaticResource}, reaches SetProperty as plain text, where Silverlight's parser
                // would resolve it.
                if (attribute.Value.StartsWith("{Binding", StringComparison.Ordinal)) Bind(instance, attribute.Name.LocalName, attribute.Value, scope, context);
                else SetProperty(instance, attribute.Name.LocalName, attribute.Value);
            }

            foreach (XElement child in xml.Elements())
            {
                int dot = child.Name.LocalName.IndexOf('.');
                if (dot > 0)
                {
                    // A property element: its children belong to that property of the owner.
                    object[] values = child.Elements().Select(e => Create(e, scope, context)).ToArray();
                    if (!SetPropertyElement(instance, child.Name.LocalName.Substring(dot + 1), values))
                    {
                        AddAttached(instance, child.Name, dot, values);
                    }
                }
                else
                {
                    AddChild(instance, Create(child, scope, context));
                }
            }
        }

        private static void Register(object instance, string name, Dictionary<string, object> scope)
        {
            scope[name] = instance;
            PropertyInfo property = instance.GetType().GetProperty("Name");
            if (property != null && property.CanWrite) property.SetValue(instance, name, null);
        }

        /// <summary>Applies "{Binding Path, Mode=TwoWay, ElementName=name}" to the property and reads its source once the context has one.</summary>
        private static void Bind(object instance, string name, string text, Dictionary<string, object> scope, FrameworkElement context)
        {
            PropertyInfo property = instance.GetType().GetProperty(name);
            if (property == null || context == null) return;
            System.Windows.Data.Binding binding = new System.Windows.Data.Binding();
            // Only the Path, Mode and ElementName keys are read; any other key, such as Converter
            // or Source, is dropped here, where Silverlight applies it.
            foreach (string part in text.Substring("{Binding".Length).TrimEnd('}').Split(',').Select(p => p.Trim()).Where(p => p.Length > 0))
            {
                int eq = part.IndexOf('=');
                string key = eq < 0 ? "Path" : part.Substring(0, eq).Trim();
                string value = eq < 0 ? part : part.Substring(eq + 1).Trim();
                if (key == "Path") binding.Path = value;
                else if (key == "Mode") binding.Mode = (System.Windows.Data.BindingMode)Enum.Parse(typeof(System.Windows.Data.BindingMode), value);
                else if (key == "ElementName") binding.ElementName = value;
            }
            System.Windows.Data.BindingExpression expression = new System.Windows.Data.BindingExpression(binding, context, instance, property, scope);
            context.Bindings.Add(expression);
            expression.Refresh();
        }

        /// <summary>An attached collection such as Interaction.Triggers: its owner's Get method gives the collection.</summary>
        private static void AddAttached(object instance, XName name, int dot, object[] values)
        {
            Type owner;
            try { owner = ResolveType(XName.Get(name.LocalName.Substring(0, dot), name.NamespaceName)); }
            catch (TypeLoadException) { return; }   // ToolTipService and the like are not modelled
            MethodInfo get = owner.GetMethod("Get" + name.LocalName.Substring(dot + 1), BindingFlags.Public | BindingFlags.Static);
            IList list = get == null ? null : get.Invoke(null, new[] { instance }) as IList;
            if (list != null) foreach (object value in values) list.Add(value);
        }

        private static Type ResolveType(XName name)
        {
            string ns = name.NamespaceName;
            IEnumerable<string> candidates;
            if (ns == Presentation) candidates = PresentationNamespaces.Select(n => n + "." + name.LocalName);
            else if (ns == Interactivity)
            {
                Assembly.Load("System.Windows.Interactivity");
                candidates = new[] { "System.Windows.Interactivity." + name.LocalName };
            }
            else if (ns == Interactions)
            {
                Assembly.Load("Microsoft.Expression.Interactions");
                candidates = new[] { "Microsoft.Expression.Interactivity.Core." + name.LocalName };
            }
            else if (ns == Sdk) candidates = new[] { "System.Windows.Controls." + name.LocalName };
            else if (ns.StartsWith("clr-namespace:", StringComparison.Ordinal))
            {
                string[] parts = ns.Substring("clr-namespace:".Length).Split(';');
                if (parts.Length > 1 && parts[1].StartsWith("assembly=", StringComparison.Ordinal))
                {
                    try { Assembly.Load(parts[1].Substring("assembly=".Length)); }
                    catch (IOException) { }   // a namespace of Silverlight's own, which this stand-in holds
                }
                candidates = new[] { parts[0] + "." + name.LocalName };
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
            // Silverlight reports an unknown element as a XamlParseException; this stub throws
            // TypeLoadException, which AddAttached relies on to skip owners it cannot find.
            throw new TypeLoadException("No XAML type " + name);
        }

        private static void SetProperty(object instance, string name, string text)
        {
            if (name.Contains(".")) return;   // attached properties (Grid.Row and the like) are not laid out here
            PropertyInfo property = instance.GetType().GetProperty(name);
            // An attribute that names no writable property is ignored in this stub, where
            // Silverlight's parser raises a XamlParseException.
            if (property == null || !property.CanWrite) return;
            Type type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
            object value;
            if (type == typeof(string) || type == typeof(object)) value = text;
            else if (type.IsEnum) value = Enum.Parse(type, text);
            else if (type.IsPrimitive) value = Convert.ChangeType(text, type, System.Globalization.CultureInfo.InvariantCulture);
            else return;   // brushes, thicknesses and other drawing values
            property.SetValue(instance, value, null);
        }

        private static bool SetPropertyElement(object instance, string name, object[] values)
        {
            PropertyInfo property = instance.GetType().GetProperty(name);
            if (property == null) return false;   // an attached property element (VisualStateGroups, ToolTip, Interaction.Triggers)
            IDictionary dictionary = property.GetValue(instance, null) as IDictionary;
            if (dictionary != null)
            {
                foreach (object value in values) dictionary[KeyOf(value)] = value;
            }
            else if (values.Length == 1 && property.CanWrite)
            {
                property.SetValue(instance, values[0], null);
            }
            return true;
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
            else
            {
                // A type that names its content property (an EventTrigger's Actions)
                ContentPropertyAttribute content = (ContentPropertyAttribute)Attribute.GetCustomAttribute(parent.GetType(), typeof(ContentPropertyAttribute));
                IList list = content == null ? null : parent.GetType().GetProperty(content.Name).GetValue(parent, null) as IList;
                // A child that the parent has no place for is dropped silently here, where
                // Silverlight's parser raises a XamlParseException.
                if (list != null) list.Add(child);
            }
        }
    }
}
