/*
 * An ICommand that passes Execute and CanExecute on to delegates given at construction. Without a
 * canExecute delegate the command can always run. CanExecuteChanged fires only when
 * RaiseCanExecuteChanged is called.
 */
using System;
using System.Windows.Input;

namespace TORVATRA.Common
{
    /// <summary>
    /// Action を実行する ICommand。
    /// </summary>
    public class Command : ICommand
    {
        public Command(Action<object> execute, Func<object, bool> canExecute = null)
        {
            this.execute = execute;
            this.canExecute = canExecute;
        }

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            // A null predicate means the command can always execute.
            return canExecute == null || canExecute(parameter);
        }

        public void Execute(object parameter)
        {
            execute(parameter);
        }

        public void RaiseCanExecuteChanged()
        {
            // Copied to a local so an unsubscribe between the check and the call cannot cause a
            // null invocation.
            EventHandler handler = CanExecuteChanged;
            if (handler != null) { handler(this, EventArgs.Empty); }
        }

        private readonly Action<object> execute;
        private readonly Func<object, bool> canExecute;
    }
}
