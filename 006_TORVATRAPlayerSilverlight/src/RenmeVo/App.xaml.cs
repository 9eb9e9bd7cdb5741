/*
 * Application entry point for the player. The constructor wires the startup, exit and
 * unhandled-exception handlers and installs the browser URL encode and decode functions into the
 * shared string utility. It then initialises the service code from the assembly version, the
 * Japanese culture and the settings singletons, and only after that loads the markup. Startup
 * builds the main view and reports any failure in a message box. Exit releases the logout stream.
 * Unhandled exceptions are marked handled, shown to the user, and, outside a debugger, rethrown as
 * a script error in the hosting page.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using System.IO;
using TORVATRA.File;
using TORVATRA.Player.Data;
using TORVATRA.Player.Data.WWW;
using TORVATRA.Log;
using TORVATRA.Player.Silverlight;
using System.Reflection;
using TORVATRA.Player.Silverlight.Settings;
using System.Windows.Browser;
using TORVATRA.Environment;
using TORVATRA.Player.Silverlight.ViewModel;
using TORVATRA.Error;
using TORVATRA.Player.Silverlight.RenmeVo.View;
using TORVATRA.Player.Silverlight.RenmeVo.Settings;
using TORVATRA.Util;

namespace TORVATRA.Player.Silverlight.RenmeVo
{
    public partial class App : System.Windows.Application
    {
        //ログアウト用
        Stream logoutStream = null;

        /// <summary>
        /// ロガー
        /// </summary>
        private static TORVATRA.Log.Logger log = new TORVATRA.Log.Logger(typeof(App));

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public App()
        {
            // All three handlers are attached before the markup is loaded, so they are in place
            // for the first startup event.
            this.Startup += this.Application_Startup;
            this.Exit += this.Application_Exit;
            this.UnhandledException += this.Application_UnhandledException;

            // The shared string utility takes its URL encoding and decoding from these delegates,
            // so they must be set before any code calls it.
            StringConvertUtil.UrlEncode = HttpUtility.UrlEncode;
            StringConvertUtil.UrlDecode = HttpUtility.UrlDecode;

            //サービス情報を初期化
            string fullName = Assembly.GetExecutingAssembly().FullName;
            AssemblyName assemblyName = new AssemblyName(fullName);
            string version = assemblyName.Version.ToString();
            ServiceCode.Initialize(ServiceCode.AppType.SlSingle, ServiceCode.RunType.Trial, ServiceCode.ServiceType.RenmeVo, ServiceCode.Language.Japanese, version);

            // With a null argument the culture settings object is used only to switch the culture
            // to Japanese.
            CultureSettings cultureSetting = new CultureSettings(null);
            cultureSetting.ChangeCulture("ja-JP");

            //設定を初期化
            EvteNorSettings.getInstance();

            //API設定を初期化
            EvteNorSettings.getInstance().OpenApiSettings = OpenApiSettings.getInstance();

            // The markup is loaded only after the string utility, service code, culture and
            // settings are set up.
            this.InitializeComponent();
        }

        /// <summary>
        /// アプリケーション初期化
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            try
            {
                // Construction of the main view gets the startup arguments, and any exception it
                // throws lands in one of the two catches below.
                this.RootVisual = new Main(e);
            }
            catch (TORVATRA.Error.CommonError ex)
            {
                MessageBox.Show("初期化に失敗しました。\n\n" + ex.DisplayMessage);
                log.Error("初期化に失敗しました", ex);
                // Both extra values are optional and are logged only when present, each on its own
                // line.
                if (ex.Added0 != null)
                {
                    log.Error("値1 : " + ex.Added0.ToString());
                }
                if (ex.Added1 != null)
                {
                    log.Error("値2 : " + ex.Added1.ToString());
                }
                // Closing the main window (out of browser, where there is one) after the message
                // means the user never gets a half-initialised player.
                if (Application.Current.IsRunningOutOfBrowser) Application.Current.MainWindow.Close();
            }
            catch (Exception ex)
            {
                // For exceptions that are not the application's own error type, the raw message
                // and stack trace are shown, and nothing is logged.
                MessageBox.Show(ex.Message + ex.StackTrace);
                if (Application.Current.IsRunningOutOfBrowser) Application.Current.MainWindow.Close();
            }
        }

        /// <summary>
        /// アプリケーション終了
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Application_Exit(object sender, EventArgs e)
        {
            // ログアウト用ストリームを破棄する
            if (logoutStream != null)
            {
                try
                {
                    // Disposal errors are swallowed so that shutdown always completes.
                    logoutStream.Dispose();
                }
                catch
                {
                    //失敗しても無視
                }
                // Clearing the field makes a repeated exit call skip the disposal.
                logoutStream = null;
            }
        }

        /// <summary>
        /// 未対処例外ハンドラー
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Application_UnhandledException(object sender, ApplicationUnhandledExceptionEventArgs e)
        {
            // Outside a debugger, reporting to the page is queued on the dispatcher, so it runs
            // after this handler returns.
            if (!System.Diagnostics.Debugger.IsAttached)
            {
                e.Handled = true;
                Deployment.Current.Dispatcher.BeginInvoke(delegate
                {
                    ReportErrorToDOM(e);
                });
            }


            // The application's own error interface is looked for first on the exception itself,
            // then on its inner exception. A plain exception leaves error null, and a plain
            // message is shown instead.
            IError error = e.ExceptionObject as IError;
            if (error == null)
            {
                // When the exception object is null, error stays null.
                error = e.ExceptionObject == null ? null : e.ExceptionObject.InnerException as IError;
            }
            // Handled is set again without any condition, so the exception is marked handled even
            // with a debugger attached.
            e.Handled = true;

            try
            {
                // With a main window, the message box is posted through that window's dispatcher.
                // Without one, it is shown directly on this call.
                if (this.MainWindow != null)
                {
                    this.MainWindow.Dispatcher.BeginInvoke(delegate
                    {
                        try
                        {
                            if (error == null)
                            {
                                MessageBox.Show(e.ExceptionObject.Message);
                            }
                            else
                            {
                                Exception nativeException = error as Exception;
                                // For the application's own error type, the exception message, if
                                // it is an exception, is put on a line above the display message.
                                MessageBox.Show((nativeException == null ? "" : nativeException.Message + "\n") + error.DisplayMessage);
                            }
                        }
                        catch (Exception)
                        {
                            // The app is unhandled; there is not much we can do
                        }
                    });
                }
                else
                {
                    try
                    {
                        MessageBox.Show(e.ExceptionObject.Message);
                    }
                    catch (Exception)
                    {
                        // The app is unhandled; there is not much we can do
                    }
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// ブラウザエラー
        /// </summary>
        /// <param name="e"></param>
        private void ReportErrorToDOM(ApplicationUnhandledExceptionEventArgs e)
        {
            try
            {
                // Double quotes become single quotes, and CRLF becomes a literal backslash-n, so
                // the text fits inside the double-quoted script string built below.
                String stackTrace = (e.ExceptionObject.Message + e.ExceptionObject.StackTrace)
                    .Replace('"', '\'')
                    .Replace("\r\n", @"\n");
                // The evaluated script throws a script Error carrying the message and stack trace,
                // which surfaces the failure in the hosting page's error reporting.
                HtmlPage.Window.Eval(
                    "throw new Error(\"" + "Unhandled Error in Silverlight Application "
                    + stackTrace + "\");");
            }
            catch (System.Exception)
            {
                //失敗しても無視
            }
        }
    }
}
