/*
 * Application entry point for the Silverlight player. The constructor registers the startup, exit
 * and unhandled-exception handlers and wires URL encoding into StringConvertUtil. It also
 * initializes ServiceCode with the assembly version and run mode, switches the culture to
 * Japanese, and then loads the XAML resources. Startup creates the root Player view and, when
 * running out of browser, restores a stored window size; if startup fails, it shows a message and
 * closes the main window. Unhandled exceptions are marked handled, reported to the hosting page
 * when no debugger is attached, and shown in a message box.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using TORVATRA.Log;
using TORVATRA.Player.Data;
using TORVATRA.Player.Silverlight.Settings;
using TORVATRA.Environment;
using System.Windows.Controls.Primitives;
using TORVATRA.Player.Silverlight.View;
using TORVATRA.Error;
using System.IO;
using TORVATRA.Util;
using System.Windows.Browser;
using System.Reflection;
using System.Diagnostics;

namespace TORVATRA.Player.Silverlight.WelveTia
{
    public partial class App : Application
    {
        /// <summary>クラスで使用するロガーオブジェクト</summary>
        private static TORVATRA.Log.Logger log = new TORVATRA.Log.Logger(typeof(App));

        /// <summary>
        /// Disposed and cleared by Application_Exit when it is non-null.
        /// </summary>
        private Stream logoutStream;

        public App()
        {
            // イベントハンドラの登録
            this.Startup += this.Application_Startup;
            this.Exit += this.Application_Exit;
            this.UnhandledException += this.Application_UnhandledException;

            // StringConvertUtil receives the browser HttpUtility encoder and decoder as delegates;
            // they are set here, in the constructor, before startup runs.
            StringConvertUtil.UrlEncode = HttpUtility.UrlEncode;
            StringConvertUtil.UrlDecode = HttpUtility.UrlDecode;

            // The version is parsed out of the assembly's full display name and passed to
            // ServiceCode.
            String full = Assembly.GetExecutingAssembly().FullName;

            AssemblyName asmAssemblyName = new AssemblyName(full);

            String asmVersion = asmAssemblyName.Version.ToString();

            // The run type is Local when running out of browser and Player inside the browser
            // page.
            ServiceCode.Initialize(ServiceCode.AppType.SilveelightVideoPlayerApp
                                            , Current.IsRunningOutOfBrowser ? ServiceCode.RunType.Local : ServiceCode.RunType.Player
                                            , ServiceCode.ServiceType.TORVATRA
                                            , ServiceCode.Language.Japanese, asmVersion);

            var cultureSettings = new CultureSettings(null);

            cultureSettings.ChangeCulture("ja-JP");

            // InitializeComponent runs last, after the handlers, delegates, service code and
            // culture are in place.
            this.InitializeComponent();
        }

        /// <summary>
        /// アプリケーション初期化処理<br/>
        /// </summary>
        /// <param name="sender">System.Object</param>
        /// <param name="e">ApplicationStartupEventArgs</param>
        private void Application_Startup(object sender, StartupEventArgs e)
        {
            try
            {
                // 重要な警告：ここの　RootVisual　設定項目を消さないでちゃんと .Net 2.0 と　.Net 4.0　テストを行なってください。
                // 異なるランタイムの環境に動作するため、System.MissingMethodException を回避するための設定がとても必要です
                this.RootVisual = new View.Player(e);

                EvteNorSettings instance = EvteNorSettings.getInstance();

                if (Application.Current.IsRunningOutOfBrowser)
                {
                    // Only out-of-browser windows are resized, and only when both stored
                    // dimensions are non-zero; a failure while setting them is ignored so startup
                    // continues.
                    int width = instance.WindowWidth;
                    int height = instance.WindowHeight;
                    if (width != 0 && height != 0)
                    {
                        try
                        {
                            Application.Current.MainWindow.Width = width;
                            Application.Current.MainWindow.Height = height;
                        }
                        catch (Exception)
                        {
                        }
                    }
                }
            }
            catch (CommonError err)
            {
                // A CommonError shows its DisplayMessage, is logged together with any non-null
                // Added0 and Added1 values, and then the main window is closed.
                MessageBox.Show("初期化に失敗しました。\n\n" + err.DisplayMessage);
                log.Error("初期化に失敗しました", err);

                if (err.Added0 != null)
                {
                    log.Error("値1 : " + err.Added0.ToString());
                }

                if (err.Added1 != null)
                {
                    log.Error("値2 : " + err.Added1.ToString());
                }

                Application.Current.MainWindow.Close();
            }
            catch (Exception err)
            {
                // Any other exception is shown with its message and stack trace before the window
                // is closed.
                MessageBox.Show(err.Message + err.StackTrace);

                Application.Current.MainWindow.Close();
            }
        }

        /// <summary>
        /// アプリケーションのクローズ処理を実行<br/>
        /// ※ 本メソッドはデリゲートにより実行されます<br/>
        /// </summary>
        /// <param name="sender">System.Object</param>
        /// <param name="e">System.EventArgs</param>
        private void Application_Exit(object sender, EventArgs e)
        {
            // Disposal errors are swallowed and the field is set to null in the finally block, so
            // a repeated exit does nothing.
            if (logoutStream != null)
            {
                try
                {
                    logoutStream.Dispose();
                }
                catch { }
                finally
                {
                    logoutStream = null;
                }
            }
        }

        /// <summary>
        /// 例外を補足する<br/>
        /// </summary>
        /// <param name="sender">System.Object</param>
        /// <param name="e">System.Windows.ApplicationUnhandledExceptionEventArgs</param>
        private void Application_UnhandledException(object sender, ApplicationUnhandledExceptionEventArgs e)
        {
            // Without an attached debugger, the exception is marked handled and reported to the
            // page asynchronously through the dispatcher.
            if (!Debugger.IsAttached)
            {
                e.Handled = true;

                Deployment.Current.Dispatcher.BeginInvoke(() => ReportErrorToDOM(e));
            }

            // An IError is looked for on the exception itself and then on its inner exception; if
            // neither is found, cerr stays null and the plain exception message is shown.
            IError cerr = e.ExceptionObject as IError;

            if (cerr == null)
            {
                cerr = e.ExceptionObject == null ? null : e.ExceptionObject.InnerException as IError;
            }

            // Handled is set again here, so the exception counts as handled even when a debugger
            // is attached.
            e.Handled = true;

            try
            {
                if (MainWindow != null)
                {
                    // The message box is shown through the main window's dispatcher; when the
                    // IError is also an Exception, its Message comes first, followed by a line
                    // break and DisplayMessage.
                    MainWindow.Dispatcher.BeginInvoke(() =>
                    {
                        try
                        {
                            if (cerr == null)
                            {
                                MessageBox.Show(e.ExceptionObject.Message);
                            }
                            else
                            {
                                Exception ex = cerr as Exception;
                                String outputMessage = "";
                                if(ex != null)
                                {
                                    outputMessage = ex.Message + "\n";
                                }
                                
                                MessageBox.Show( outputMessage + cerr.DisplayMessage );
                            }
                        }
                        catch (Exception) {

                        }
                    });
                }
                else
                {
                    // Without a main window, the message is shown directly; all failures while
                    // displaying are swallowed.
                    try
                    {
                        MessageBox.Show(e.ExceptionObject.Message);
                    }
                    catch (Exception) { }
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// ドキュメントオブジェクトモデルに例外情報をレポートする<br/>
        /// ※ これは動的ブラウザページにより使用されます。<br/>
        /// </summary>
        /// <param name="e">System.Windows.ApplicationUnhandledExceptionEventArgs</param>
        private void ReportErrorToDOM(ApplicationUnhandledExceptionEventArgs e)
        {
            try
            {
                String errorMsg = e.ExceptionObject.Message + e.ExceptionObject.StackTrace;
                // Backslashes are doubled first, so the escapes added afterwards are not doubled
                // again. Double quotes become single quotes, and \r\n is replaced before \n and \r
                // so a CRLF pair becomes one \n. For example, a"b\c followed by CRLF becomes
                // a'b\\c\n, which remains a valid JavaScript string literal.
                errorMsg = errorMsg.Replace("\\", "\\\\").Replace('"', '\'').Replace("\r\n", "\\n").Replace("\n", "\\n").Replace("\r", "\\n");
                // The script throws a JavaScript Error in the host page carrying the escaped
                // message and stack trace; any failure to evaluate it is ignored.
                HtmlPage.Window.Eval("throw new Error(\"Unhandled Error in Silverlight Application " + errorMsg + "\");");
            }
            catch (Exception) { }
        }
    }
}
