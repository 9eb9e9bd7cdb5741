// Stand-in for Silverlight's data binding, as far as the player's XAML writes it:
// {Binding Path, Mode=TwoWay, ElementName=name}. A binding reads its source (the element's
// DataContext, inherited down the tree, or the named element of the same XAML), follows the
// PropertyChanged of each object on its path, and a two-way binding writes the target's changes back.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Reflection;

namespace System.Windows.Data
{
    public enum BindingMode { OneWay, TwoWay }

    public class Binding
    {
        public string Path { get; set; }
        public BindingMode Mode { get; set; }
        public string ElementName { get; set; }
    }

    /// <summary>A binding applied to one property of one target; the context element gives its DataContext.</summary>
    internal sealed class BindingExpression
    {
        private readonly Binding binding;
        private readonly FrameworkElement context;
        private readonly object target;
        private readonly PropertyInfo property;
        private readonly IDictionary<string, object> nameScope;
        private readonly List<Action> unwatch = new List<Action>();
        private object leafOwner;
        private PropertyInfo leafProperty;
        private bool updating;

        internal BindingExpression(Binding binding, FrameworkElement context, object target, PropertyInfo property, IDictionary<string, object> nameScope)
        {
            this.binding = binding;
            this.context = context;
            this.target = target;
            this.property = property;
            this.nameScope = nameScope;
            DependencyObject d = target as DependencyObject;
            if (binding.Mode == BindingMode.TwoWay && d != null) d.ValueChanged += WriteBack;
        }

        /// <summary>Reads the source again and sets the target.</summary>
        internal void Refresh()
        {
            unwatch.ForEach(a => a());
            unwatch.Clear();
            object value = Source();
            leafOwner = null;
            leafProperty = null;
            foreach (string name in string.IsNullOrEmpty(binding.Path) ? new string[0] : binding.Path.Split('.'))
            {
                if (value == null) break;
                Watch(value, name);
                PropertyInfo p = value.GetType().GetProperties().FirstOrDefault(x => x.Name == name && x.GetIndexParameters().Length == 0);
                leafOwner = value;
                leafProperty = p;
                value = p == null ? null : p.GetValue(value, null);
            }
            updating = true;
            try { property.SetValue(target, Convert(value, property.PropertyType), null); }
            finally { updating = false; }
        }

        private object Source()
        {
            if (binding.ElementName != null)
            {
                object element;
                return nameScope.TryGetValue(binding.ElementName, out element) ? element : null;
            }
            // A binding of an element's own DataContext reads the DataContext that it inherits.
            if (target == context && property.Name == "DataContext")
            {
                FrameworkElement parent = context.Parent as FrameworkElement;
                return parent == null ? null : parent.DataContext;
            }
            return context.DataContext;
        }

        private void Watch(object source, string name)
        {
            INotifyPropertyChanged notifying = source as INotifyPropertyChanged;
            if (notifying == null) return;
            PropertyChangedEventHandler handler = (s, e) => { if (string.IsNullOrEmpty(e.PropertyName) || e.PropertyName == name) Refresh(); };
            notifying.PropertyChanged += handler;
            unwatch.Add(() => notifying.PropertyChanged -= handler);
        }

        private void WriteBack(string changed)
        {
            if (updating || changed != property.Name || leafProperty == null || !leafProperty.CanWrite) return;
            leafProperty.SetValue(leafOwner, Convert(property.GetValue(target, null), leafProperty.PropertyType), null);
        }

        private static object Convert(object value, Type type)
        {
            Type plain = Nullable.GetUnderlyingType(type) ?? type;
            if (value == null) return type.IsValueType && plain == type ? Activator.CreateInstance(type) : null;
            if (type.IsInstanceOfType(value)) return value;
            if (plain == typeof(string)) return value.ToString();
            if (value is IConvertible) return System.Convert.ChangeType(value, plain, CultureInfo.InvariantCulture);
            return type.IsValueType ? Activator.CreateInstance(type) : null;
        }
    }
}
