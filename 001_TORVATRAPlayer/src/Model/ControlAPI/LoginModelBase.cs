/*
 * Holds the ID and password typed into a login window on behalf of a view model, and exposes OK
 * and cancel commands built from callbacks the caller supplies. Setting either value sends a
 * property-changed notification to the owning view model under a configurable property name. It
 * then asks the OK command to recheck whether it can run.
 */
using System;

using TORVATRA.Error;
using TORVATRA.Common;

namespace TORVATRA.Player.Model.ControlAPI
{
    /// <summary>
    /// ログイン情報表示に関するModelの基底クラスです。
    /// </summary>
    public class LoginModelBase
    {
        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="viewModelBase">ログインウィンドウに対応するViewModel</param>
        /// <param name="OKButton">OKボタンのCommandインスタンスとして用いるAction関数</param>
        /// <param name="CloseButton">キャンセルボタンのCommandインスタンスとして用いるAction関数</param>
        /// <param name="idPropertyName">ID textbox に対応する ViewModel 上のプロパティ名</param>
        /// <param name="passwordPropertyName">PW passwordbox に対応するViewModel上のプロパティ名</param>
        public LoginModelBase(ViewModelBase viewModelBase, Action<object> OKButton, Action<object> CloseButton, string idPropertyName = "ID", string passwordPropertyName = "Password")
        {
            // Each argument failure reports its own position, 0 to 4, so the error code shows
            // which argument was bad. The two property names are also rejected when blank.
            if (viewModelBase == null)
            {
                throw new ArgumentNullAssert("viewModelBase", 0, _errorType);
            }
            if (OKButton == null)
            {
                throw new ArgumentNullAssert("OKButton", 1, _errorType);
            }
            if (CloseButton == null)
            {
                throw new ArgumentNullAssert("CloseButton", 2, _errorType);
            }
            if (idPropertyName == null)
            {
                throw new ArgumentNullAssert("idPropertyName", 3, _errorType);
            }
            if (string.IsNullOrWhiteSpace(idPropertyName))
            {
                throw new ArgumentEmptyAssert("idPropertyName", 3, _errorType);
            }
            if (passwordPropertyName == null)
            {
                throw new ArgumentNullAssert("passwordPropertyName", 4, _errorType);
            }
            if (string.IsNullOrWhiteSpace(passwordPropertyName))
            {
                throw new ArgumentEmptyAssert("passwordPropertyName", 4, _errorType);
            }

            // バインド等でデッドロックが起こると困るので、staticにしたりキャッシュして渡したりしない

            this.viewModelBase_ = viewModelBase;

            // CanOKButton always returns true, so rechecking it after each edit never reports the
            // OK command as unavailable. The cancel command is built without a check.
            OKButtonCommand = new Command(OKButton, this.CanOKButton);
            CloseButtonCommand = new Command(CloseButton);

            idPropertyName_ = idPropertyName;
            passwordPropertyName_ = passwordPropertyName;
        }

        /// <summary>
        /// ログインウィンドウのID textboxに対応するViewModel側のプロパティです。
        /// </summary>
        public string ID {
            get { return id_; }
            set {
                this.id_ = value;
                // The notification uses the name given to the constructor (default "ID"). It must
                // match the view model property that the text box binds to, or the view will not
                // show the new value.
                this.viewModelBase_.RaisePropertyChanged(idPropertyName_);
                this.OKButtonCommand.RaiseCanExecuteChanged();
            }
        } private string id_ = "";

        /// <summary>
        /// ログインウィンドウのPW passwordboxに対応するViewModel側のプロパティです。
        /// </summary>
        public string Password {
            get { return this.password_; }
            set {
                this.password_ = value;
                // Works like ID, using the password property name (default "Password"). Both
                // fields start as empty strings, so neither getter returns null unless a caller
                // assigns null.
                this.viewModelBase_.RaisePropertyChanged(passwordPropertyName_);
                this.OKButtonCommand.RaiseCanExecuteChanged();
            }
        } private string password_ = "";

        /// <summary>
        /// OKボタンが実行可能か確認します。
        /// </summary>
        /// <param name="o">コマンドに渡す CommandParameters</param>
        /// <returns>常に true</returns>
        public bool CanOKButton(object o = null)
        {
            return true;
        }

        /// <summary>
        /// OKボタンのCommandインスタンス
        /// CommandからはCommandの引数としてはloginModel内のViewModel側のプロパティを利用してください。
        /// </summary>
        public Command OKButtonCommand { get; private set; }

        /// <summary>
        /// キャンセルボタンのCommandインスタンス
        /// CommandからはCommandの引数としてはloginModel内のViewModel側のプロパティを利用してください。
        /// </summary>
        public Command CloseButtonCommand { get; private set; }

        /// <summary> ViewModel </summary>
        private ViewModelBase viewModelBase_;

        /// <summary>ID_のBindingPathの文字列</summary>
        private string idPropertyName_;

        /// <summary>Password_のBindingPathの文字列</summary>
        private string passwordPropertyName_;

        /// <summary> エラーコードプロセスタイプ </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Player, MinorCode.Model, ProcessType.LOGINMODEL);
    }
}
