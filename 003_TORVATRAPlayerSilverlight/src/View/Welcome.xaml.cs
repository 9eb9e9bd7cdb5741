using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using System.IO.IsolatedStorage;
using System.Windows.Markup;

namespace TORVATRA.Player.Silverlight.View
{
    /// <summary>
    /// プレイヤー「EvteNor」の Welcome 画面の View（表示）です。
    /// </summary>
    public partial class Welcome : UserControl
    {
        /// <summary>
        /// 「Welcome」クラス の新しいインスタンスを初期化します。
        /// </summary>
        public Welcome()
        {
            InitializeComponent();
        }
    }
}
