/*
 * Runs one or more web login pages in a child window's WebBrowser and closes the window with
 * success once each page reaches a success address. LoginUri and SuccessUri are parallel queues,
 * PPV first and then Shop, and both heads are removed together when a load matches. Loading starts
 * one second after the browser's Loaded command fires; on close, LoginComplatedExecute runs only
 * if every login finished, otherwise the error state is reset and the dialog result set to false.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using TORVATRA.Error;
using TORVATRA.Log;
using System.Windows.Threading;
using System.Windows.Controls;
using TORVATRA.Common;
using TORVATRA.Player.Silverlight.Model;
using TORVATRA.Player.Data.WWW;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    public abstract class WebLoginViewModel : ViewModelBase
    {
        #region private static member

        private static readonly Logger log = new Logger(typeof(LoginViewModel));
        private static readonly ErrorCodesAndType _errorType = new ErrorCodesAndType(
                                            MajorCode.UI,
                                            MinorCode.LoginViewModel,
                                            ProcessType.UI_LOGIN);
        #endregion

        private WebBrowser _webBrowser;
        private MainViewModel _mainViewModel;
        private ChildWindow _webLoginWindow;
        private DispatcherTimer _showLoginPageTimer;

        /// <summary>
        /// Called from WindowClosed once all login pages have succeeded; subclasses supply the
        /// follow-up.
        /// </summary>
        protected abstract void LoginComplatedExecute();

        public WebLoginViewModel(MainViewModel mainViewModel, ChildWindow webLoginWindow, WebInitParam webInitParam)
        {
            if (mainViewModel == null)
            {
                throw new ArgumentNullAssert("webViewModel", 10, _errorType);
            }


            if (webLoginWindow == null)
            {
                throw new ArgumentNullAssert("loginWindow", 11, _errorType);
            }

            if (webInitParam == null)
            {
                throw new ArgumentNullAssert("webInitParam", 12, _errorType);
            }

            _mainViewModel = mainViewModel;
            _webLoginWindow = webLoginWindow;

            LoginUri = new List<Uri>();
            SuccessUri = new List<IList<Uri>>();

            // Each login address is queued with its success list at the same index, and a missing
            // login address skips its pair; the success list itself may be null.
            if (webInitParam.PPVUri != null)
            {
                LoginUri.Add(webInitParam.PPVUri);
                SuccessUri.Add(webInitParam.PPVSuccessUri);
            }

            if (webInitParam.ShopUri != null)
            {
                LoginUri.Add(webInitParam.ShopUri);
                SuccessUri.Add(webInitParam.ShopSuccessUri);
            }

            // With neither login address there is nothing to show, so construction fails.
            if (LoginUri.Count == 0)
            {
                throw new ParameterEmptyException("webInitParam", 13, _errorType);
            }

            LoadedCommand = new Command(Loaded);

            // Subscribing to Closed lets both a user close and the DialogResult set below end in
            // WindowClosed.
            _webLoginWindow.Closed += WindowClosed;
        }

        private void Loaded(object sender)
        {
            _webBrowser = sender as WebBrowser;
            _webBrowser.LoadCompleted += WebBrowser_LoadCompleted;

            // A one-shot delay: ShowLoginPage stops the timer on its first tick, so the first
            // login page is requested about one second after the browser loads.
            _showLoginPageTimer = new DispatcherTimer();
            _showLoginPageTimer.Interval = TimeSpan.FromMilliseconds(1000);
            _showLoginPageTimer.Tick += ShowLoginPage;
            _showLoginPageTimer.Start();
        }
        public Command LoadedCommand
        {
            get;
            private set;
        }


        private void ShowLoginPage(object sender, EventArgs e)
        {
            _webBrowser.Source = LoginUri.First();
            _showLoginPageTimer.Stop();
        }


        private void WebBrowser_LoadCompleted(object sender, System.Windows.Navigation.NavigationEventArgs e)
        {
            //読み込めなかった場合なにもしない
            if (e == null || e.Uri == null || string.IsNullOrWhiteSpace(e.Uri.OriginalString))
            {
                return;
            }

            string uri = e.Uri.OriginalString;

            // A null or missing success list for the current page means any completed load counts
            // as success.
            var successUri = SuccessUri.Count == 0 || SuccessUri.First() == null ? null : SuccessUri.First();

            bool findSuccess = successUri == null;
            if (!findSuccess)
            {
                foreach (var suc in successUri)
                {
                    // Matching is a plain substring test on the original strings: a loaded address
                    // ending in /done?id=1 matches a success entry of /done.
                    if (uri.IndexOf(suc.OriginalString) != -1)
                    {
                        findSuccess = true;
                    }
                }

                if (!findSuccess)
                { 
                    return;
                }
            }

            // Both queues drop their head together so the next login address stays paired with its
            // own success list.
            LoginUri.RemoveAt(0);
            SuccessUri.RemoveAt(0);

            if (LoginUri.Count==0)
            {
                // Setting DialogResult closes the window, which runs WindowClosed with an empty
                // queue and so calls LoginComplatedExecute.
                _webLoginWindow.DialogResult = true;
            }
            else
            {
                //再表示
                _webBrowser.Source = LoginUri.First();
                _webLoginWindow.Visibility = Visibility.Collapsed;
            }
        }

        private void WindowClosed(object sender, EventArgs e)
        {
            if (LoginUri.Count != 0)
            {
                _mainViewModel.ErrorReset();
                _webLoginWindow.DialogResult = false;
                return;
            }

            LoginComplatedExecute();
        }

        public IList<Uri> LoginUri
        {
            get;
            private set;
        }
        public IList<IList<Uri>> SuccessUri
        {
            get;
            private set;
        }
    }
}
