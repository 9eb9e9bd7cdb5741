/*
 * Base class that lets view models notify bindings by raising PropertyChanged with a property
 * name.
 */
using System.ComponentModel;

namespace TORVATRA.Common
{
    /// <summary>
    /// プロパティ変更を通知する ViewModel の基底クラス。
    /// </summary>
    public class ViewModelBase : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        public void RaisePropertyChanged(string propertyName)
        {
            // Copied to a local so a handler removed between the check and the call cannot cause a
            // null invocation.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null) { handler(this, new PropertyChangedEventArgs(propertyName)); }
        }
    }
}
