/*
 * Sets up the Silverlight application and its start, exit and unhandled-error events. The
 * constructor wires URL encoding, the service code with the build version, and a fixed Japanese
 * culture. Startup fixes the page player size when hosted in a browser, sets the Player view as
 * the root visual, and out of browser restores the saved window size. Unhandled errors are shown
 * in a message box and, when no debugger is attached, also raised as a script error in the hosting
 * page. Exit disposes the stream kept open for logout.
 */
#region 使用

using System;
using System.Windows;
using System.Windows.Controls;

using TORVATRA.Log;
using TORVATRA.Util;
using TORVATRA.Error;
using TORVATRA.Environment;
using TORVATRA.Player.Data;

using TORVATRA.Player.Silverlight;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Player.Silverlight.EvteNor.Settings;

using System.Windows.Browser;
using System.Threading;
using System.Reflection;
using System.IO;
using System.Windows.Threading;

#endregion 使用

namespace TORVATRA.Player.Silverlight.EvteNor
{
    public partial class App : System.Windows.Application
    {
        /// <summary>
        /// ログ出力クラス
        /// </summary>
        private static Logger log = new Logger(typeof(App));

        /// <summary>
        /// UI スレッド取得
        /// </summary>
        private SynchronizationContext context;

        /// <summary>
        /// ログアウト処理に使用する streamandsev への接続維持のため
        /// </summary>
        private Stream logoutStream;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public App()
        {
            // The handlers are attached before InitializeComponent so that Startup, Exit and error
            // events raised after construction all reach this class.
            this.Startup += this.Application_Startup;
            this.Exit += this.Application_Exit;
            this.UnhandledException += this.Application_UnhandledException;

            //HTTP処理
            StringConvertUtil.UrlEncode = HttpUtility.UrlEncode;
            // Shared string helpers call through these delegates, so encoding follows the
            // browser's HttpUtility rules.
            StringConvertUtil.UrlDecode = HttpUtility.UrlDecode;
            AssemblyName assemblyName = new AssemblyName(Assembly.GetExecutingAssembly().FullName);
            Version version = assemblyName.Version;
            // The run type is chosen from IsRunningOutOfBrowser: Local_SL for an installed window,
            // Browser_SL inside a page.
            ServiceCode.Initialize(ServiceCode.AppType.TORVATRA_Silverlight,
                                    Application.Current.IsRunningOutOfBrowser ? ServiceCode.RunType.Local_SL : ServiceCode.RunType.Browser_SL,
                                    ServiceCode.ServiceType.Normal, ServiceCode.Language.JP, version.ToString());
            // Culture固定の設定
            CultureSettings cultureSettings = new CultureSettings(null);
            cultureSettings.ChangeCulture("ja-JP");

            this.InitializeComponent();
        }

        /// <summary>
        /// 起動時
        /// </summary>
        /// <param name="sender">起動時</param>
        /// <param name="e">EventArgs</param>
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            try
            {
                // These calls expect page script functions named resizePlayer and setNewPlayer,
                // and there is no such page out of browser.
                if (!Application.Current.IsRunningOutOfBrowser)
                {
                    // ブラウザ上での実行の場合はHTML上のモジュールを操作する
                    HtmlPage.Window.Invoke("resizePlayer", new object[] { 640, 480 });           // 発行先プレイヤーは640x480で固定のため
                    HtmlPage.Window.Invoke("setNewPlayer", new object[0]);
                }

                // The startup arguments are passed to the view, which uses them to build the
                // browser-side view model.
                this.RootVisual = new TORVATRA.Player.Silverlight.View.Player(e);

                // 最終保存ウィンドウサイズ
                EvteNorSettings settings = EvteNorSettings.getInstance();
                if (Application.Current.IsRunningOutOfBrowser)
                {
                    int width = settings.WindowWidth;
                    int height = settings.WindowHeight;
                    // Zero width or height means no size has been saved, so the default window
                    // size is kept.
                    if (width != 0 && height != 0)
                    {
                        // Any failure while setting the window size is ignored so that startup
                        // still completes.
                        try
                        {
                            Application.Current.MainWindow.Width = width;
                            Application.Current.MainWindow.Height = height;
                        }
                        catch (Exception) { }
                    }
                }
            }
            catch (CommonError ex)
            {
                // DisplayMessage is the user-facing text of CommonError. Added0 and Added1 are
                // extra values that are logged only when present.
                MessageBox.Show(
                    "初期化に失敗しました。"
                    + "\n\n" +  ex.DisplayMessage
                );
                log.Error("初期化に失敗しました", ex);
                if (ex.Added0 != null) log.Error("値1 : " + ex.Added0);
                if (ex.Added1 != null) log.Error("値2 : " + ex.Added1);
                // After a failed start the out-of-browser window is closed. In a browser the page
                // stays open with no player.
                if (Application.Current.IsRunningOutOfBrowser) Application.Current.MainWindow.Close();
            }
            catch (Exception ex)
            {
                log.Error("初期化に失敗しました", ex);
                if (Application.Current.IsRunningOutOfBrowser) Application.Current.MainWindow.Close();
            }
        }

        /// <summary>
        /// ウィンドウクローズ
        /// </summary>
        /// <param name="obj"></param>
        private void WindowClose(string obj)
        {
            // サブスレッドからの呼び出し時に正しくCloseを行えないため、メインスレッド上に処理を投げます
            context.Post(WindowClose, null);
        }

        /// <summary>
        /// ウィンドウクローズ
        /// </summary>
        /// <param name="state"></param>
        private static void WindowClose(Object state)
        {
            // Only an out-of-browser application owns a MainWindow that it can close.
            if (Application.Current.IsRunningOutOfBrowser)
            {
                Application.Current.MainWindow.Close();
            }
        }

        /// <summary>
        /// 終了時
        /// </summary>
        /// <param name="sender">アプリケーション終了時</param>
        /// <param name="e">EventArgs</param>
        private void Application_Exit(object sender, EventArgs e)
        {
            // Setting the field to null afterwards makes a repeated Exit a no-op, and a failed
            // Dispose does not stop the shutdown.
            if (logoutStream != null)
            {
                try
                {
                    logoutStream.Dispose();
                }
                catch { }
                logoutStream = null;
            }
        }

        /// <summary>
        /// エラー発生時
        /// </summary>
        /// <param name="sender">エラー発生時</param>
        /// <param name="e">EventArgs</param>
        private void Application_UnhandledException(object sender, ApplicationUnhandledExceptionEventArgs e)
        {

            // デバッグ中はエラー通知用JSを起動しない
            if (!System.Diagnostics.Debugger.IsAttached)
            {
                e.Handled = true;
                // The page report is queued on the dispatcher, so it runs after this handler has
                // returned.
                Deployment.Current.Dispatcher.BeginInvoke(delegate { ReportErrorToDOM(e); });
            }

            // An IError is looked for first on the exception itself and then one level down on its
            // InnerException. Deeper nesting is not searched.
            IError error = e.ExceptionObject as IError;
            if (error == null) error = e.ExceptionObject == null ? null : e.ExceptionObject.InnerException as IError;

            // This is set whether or not a debugger is attached, so the error is always marked as
            // handled.
            e.Handled = true;

            // エラー画面
            try
            {
                if (IsRunningOutOfBrowser && MainWindow != null)
                {
                    // The message box is posted to the window's dispatcher and not shown directly
                    // from the event handler.
                    MainWindow.Dispatcher.BeginInvoke(delegate
                    {
                        try { if (error == null)
                            {
                                MessageBox.Show(e.ExceptionObject.Message);
                            }
                            else
                            {
                                Exception ex = error as Exception;
                                // If the IError is also an Exception, the text is its Message, a
                                // newline, then DisplayMessage. Otherwise only DisplayMessage is
                                // shown.
                                MessageBox.Show((ex == null?"":ex.Message + "\n")   + error.DisplayMessage);
                            }
                        }
                        catch (Exception) { }
                    });
                }
                else
                {
                    try
                    {
                        MessageBox.Show(e.ExceptionObject.Message);
                    }
                    catch (Exception) { }
                }

            }
            catch (Exception ) { }
        }

        /// <summary>
        /// エラー発生 Silverlight -> Flash　に渡す
        /// </summary>
        /// <param name="e">エラーオブジェクト</param>
        private void ReportErrorToDOM(ApplicationUnhandledExceptionEventArgs e)
        {
            try
            {
                string errMsg = e.ExceptionObject.Message + e.ExceptionObject.StackTrace;
                // Backslashes are doubled first, so the \n sequences added later are not doubled
                // again. "\r\n" is replaced before "\n" and "\r", so "a\r\nb" becomes a, a
                // backslash, n, b (one line break, not two). Double quotes become single quotes,
                // so the text cannot end the script string early.
                errMsg = errMsg.Replace(@"\", @"\\").Replace('"', '\'').Replace("\r\n", @"\n").Replace("\n", @"\n").Replace("\r", @"\n");
                // Throwing a script Error in the page makes the failure visible to the page and
                // its error handling.
                HtmlPage.Window.Eval("throw new Error(\"Unhandled Error in Silverlight Application " + errMsg + "\");");
            }
            catch (Exception) { }
        }
    }
}
