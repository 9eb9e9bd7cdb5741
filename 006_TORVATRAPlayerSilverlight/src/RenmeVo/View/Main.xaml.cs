/*
 * Builds the screen by loading its XAML, then asks the server for the live initial settings. The
 * viewer is added only when the model calls back.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using TORVATRA.Player.Silverlight.Model.WebAPI;
using TORVATRA.Player.Silverlight.RenmeVo.Settings;
using TORVATRA.Player.Silverlight.View;

namespace TORVATRA.Player.Silverlight.RenmeVo.View
{
    /// <summary>
    /// RenmeVo の画面。ページの shop_name と product_id から LOD ライブの初期設定をサーバーから取得し、
    /// 取得できたら LOD ビューアを表示します。
    /// </summary>
    public partial class Main : UserControl
    {
        public Main(StartupEventArgs e)
        {
            InitializeComponent();

            new GetLODInitParamsModel(WebServerSettings.getInstance(), new Dictionary<string, string>(e.InitParams), () =>
            {
                // BeginInvoke queues the add on the UI thread, whatever thread runs the callback.
                Dispatcher.BeginInvoke(() => LayoutRoot.Children.Add(new LODViewer()));
                return null;
            }).execute();
        }
    }
}
