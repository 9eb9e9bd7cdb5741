/*
 * A Silverlight child window for logging in, whose data context is a LoginViewModel given the main
 * view model and the window itself.
 */
using System.Windows.Controls;
using TORVATRA.Player.Data;
using TORVATRA.Player.Silverlight.ViewModel;

namespace TORVATRA.Player.Silverlight.View
{
    /// <summary>
    /// ログインウィンドウ（Silverlight用）
    /// </summary>
    public partial class LoginWindow : ChildWindow
    {
        /// <summary>
        /// コンストラクタ
        /// </summary>
        public LoginWindow(MainViewModel mainViewModel)
        {
            InitializeComponent();

            this.DataContext = new LoginViewModel(mainViewModel, this);
        }
    }
}
