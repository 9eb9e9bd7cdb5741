/*
 * Code-behind for the login child window: it loads the XAML layout and binds it to a
 * LoginViewModel built from the main view model and this window.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using TORVATRA.EvteNor.Silverlight.Events;
using TORVATRA.Error;
using TORVATRA.Player.Data;
using TORVATRA.Player.Silverlight.Model;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.Silverlight.Settings;

namespace TORVATRA.Player.Silverlight.View
{
    /// <summary>ログイン画面のビュー</summary>
    public partial class LoginWindow : ChildWindow
    {
        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="mainViewModel"></param>
        public LoginWindow(MainViewModel mainViewModel)
        {
            // The layout is loaded before DataContext is set, so the bindings resolve against the
            // new view model.
            InitializeComponent();

            DataContext = new LoginViewModel(mainViewModel, this);
        }
    }
}
