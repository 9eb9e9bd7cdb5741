// Stand-in for the Blend SDK's Microsoft.Expression.Interactions, as the player's XAML uses it:
// ChangePropertyAction sets a property of its target (TargetObject, or the element named TargetName,
// or else the trigger's element) to its Value, at once.
using System;
using System.Globalization;
using System.Reflection;
using System.Windows;
using System.Windows.Interactivity;

namespace Microsoft.Expression.Interactivity.Core
{
    public class ChangePropertyAction : TriggerAction<DependencyObject>
    {
        public object TargetObject { get; set; }
        public string TargetName { get; set; }
        public string PropertyName { get; set; }
        public object Value { get; set; }

        protected override void Invoke(object parameter)
        {
            object target = TargetObject;
            if (target == null && TargetName != null) target = ((FrameworkElement)AssociatedObject).FindName(TargetName);
            target = target ?? AssociatedObject;
            PropertyInfo property = target.GetType().GetProperty(PropertyName);
            Type type = property.PropertyType;
            object value = Value is string && type.IsEnum ? Enum.Parse(type, (string)Value) : Convert.ChangeType(Value, type, CultureInfo.InvariantCulture);
            property.SetValue(target, value, null);
        }
    }
}
