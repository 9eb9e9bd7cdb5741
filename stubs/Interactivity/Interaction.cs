// Stand-in for the Blend SDK's System.Windows.Interactivity, as the player's XAML uses it:
// Interaction.Triggers holds an element's triggers; an EventTrigger runs its actions when the
// element raises the named event, handing each the event's argument; InvokeCommandAction runs its
// command with its CommandParameter when the command can run.
using System;
using System.Collections.ObjectModel;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Input;
using System.Windows.Markup;

namespace System.Windows.Interactivity
{
    public static class Interaction
    {
        private static readonly ConditionalWeakTable<DependencyObject, TriggerCollection> triggers = new ConditionalWeakTable<DependencyObject, TriggerCollection>();

        public static TriggerCollection GetTriggers(DependencyObject obj)
        {
            return triggers.GetValue(obj, o => new TriggerCollection(o));
        }
    }

    /// <summary>An element's triggers: each one added is attached to the element.</summary>
    public class TriggerCollection : Collection<TriggerBase>
    {
        private readonly DependencyObject owner;
        internal TriggerCollection(DependencyObject owner) { this.owner = owner; }

        protected override void InsertItem(int index, TriggerBase item)
        {
            base.InsertItem(index, item);
            item.Attach(owner);
        }
    }

    /// <summary>A trigger's actions: each one added acts on the trigger's element.</summary>
    public class TriggerActionCollection : Collection<TriggerAction>
    {
        private readonly TriggerBase owner;
        internal TriggerActionCollection(TriggerBase owner) { this.owner = owner; }

        protected override void InsertItem(int index, TriggerAction item)
        {
            base.InsertItem(index, item);
            item.AssociatedObject = owner.AssociatedObject;
        }
    }

    [ContentProperty("Actions")]
    public abstract class TriggerBase : DependencyObject
    {
        protected TriggerBase() { Actions = new TriggerActionCollection(this); }

        public TriggerActionCollection Actions { get; private set; }
        public DependencyObject AssociatedObject { get; private set; }

        internal void Attach(DependencyObject obj)
        {
            AssociatedObject = obj;
            foreach (TriggerAction action in Actions) action.AssociatedObject = obj;
            OnAttached();
        }

        protected virtual void OnAttached() { }

        protected void InvokeActions(object parameter)
        {
            foreach (TriggerAction action in Actions) action.CallInvoke(parameter);
        }
    }

    /// <summary>Runs its actions when the element raises the event named EventName (Loaded by default).</summary>
    public class EventTrigger : TriggerBase
    {
        public EventTrigger() { EventName = "Loaded"; }
        public string EventName { get; set; }

        protected override void OnAttached()
        {
            EventInfo e = AssociatedObject.GetType().GetEvent(EventName);
            if (e == null) throw new ArgumentException("No event " + EventName + " on " + AssociatedObject.GetType());
            MethodInfo handler = typeof(EventTrigger).GetMethod("OnEvent", BindingFlags.NonPublic | BindingFlags.Instance);
            e.AddEventHandler(AssociatedObject, Delegate.CreateDelegate(e.EventHandlerType, this, handler));
        }

        private void OnEvent(object sender, EventArgs e) { InvokeActions(e); }
    }

    public abstract class TriggerAction : DependencyObject
    {
        public DependencyObject AssociatedObject { get; internal set; }
        internal void CallInvoke(object parameter) { Invoke(parameter); }
        protected abstract void Invoke(object parameter);
    }

    public abstract class TriggerAction<T> : TriggerAction where T : DependencyObject
    {
        protected new T AssociatedObject { get { return (T)base.AssociatedObject; } }
    }

    public sealed class InvokeCommandAction : TriggerAction<DependencyObject>
    {
        public ICommand Command { get; set; }
        public object CommandParameter { get; set; }

        protected override void Invoke(object parameter)
        {
            if (Command != null && Command.CanExecute(CommandParameter)) Command.Execute(CommandParameter);
        }
    }
}
