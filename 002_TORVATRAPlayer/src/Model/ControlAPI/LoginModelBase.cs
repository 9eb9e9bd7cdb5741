/*
 * Holds the ID and password typed into a login form, plus the OK and Close commands for it, on
 * behalf of a view model. The constructor checks every argument, then stores the view model and
 * the two notification names. After that, each set of ID or Password stores the value, raises a
 * change notification on the view model under the configured name, and asks the OK command to
 * refresh. The OK command is built with CanOKButton, which returns true for any argument.
 */
using TORVATRA.Common;
using TORVATRA.Error;
using System;

namespace TORVATRA.Player.Model.ControlAPI
{
    /// <summary>
    /// ログインモデルの基底クラス
    /// </summary>
    public class LoginModelBase
    {
        /// <summary>
        /// 呼び出し元となるビューモデルベース
        /// 変更通知の発信に使う
        /// </summary>
        ViewModelBase _viewModelBase;

        /// <summary>
        /// ID
        /// </summary>
        string _id = "";

        /// <summary>
        /// パスワード
        /// </summary>
        string _password = "";

        /// <summary>
        /// 変更通知時に使われるプロパティ名(ID)
        /// </summary>
        string _idPropertyName;

        /// <summary>
        /// 変更通知時に使われるプロパティ名(パスワード)
        /// </summary>
        string _passwordPropertyName;

        /// <summary>
        /// エラー時に付与する情報
        /// </summary>
        private static ErrorCodesAndType _errorType =
            new ErrorCodesAndType(MajorCode.ControlError, MinorCode.ModelLayerFault, ProcessType.LoginModelBaseInit);
        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="viewModelBase">呼出し元のビューモデルベースのインスタンス</param>
        /// <param name="OKButton">OKボタンの挙動</param>
        /// <param name="CloseButton">閉じるボタンの挙動</param>
        /// <param name="idPropertyName">IDの変更通知に使われるプロパティ名</param>
        /// <param name="passwordPropertyName">パスワードの変更通知に使われるプロパティ名</param>
        /// <exception cref="ArgumentNullAssert">呼出し元のViewModelBase、OKButton、CloseButton、はnull、idPropertyName、passwordPropertyNameはnullか空白</exception>
        public LoginModelBase(ViewModelBase viewModelBase, Action<Object> OKButton, Action<Object> CloseButton, string idPropertyName = "ID", string passwordPropertyName = "Password")
        {
            // Checks run in parameter order, so when several arguments are bad the exception names
            // the first one. The number passed with each is that parameter's zero-based position.
            if (viewModelBase == null)
                throw new ArgumentNullAssert("viewModelBase", 0, _errorType);
            if (OKButton == null)
                throw new ArgumentNullAssert("OKButton", 1, _errorType);
            if (CloseButton == null)
                throw new ArgumentNullAssert("CloseButton", 2, _errorType);
            // Null is tested before whitespace, so null gives ArgumentNullAssert while "" or "   "
            // gives ArgumentEmptyAssert. The same pairing repeats for the password name.
            if (idPropertyName == null)
                throw new ArgumentNullAssert("idPropertyName", 3, _errorType);
            if (string.IsNullOrWhiteSpace(idPropertyName))
                throw new ArgumentEmptyAssert("idPropertyName", 3, _errorType);
            if (passwordPropertyName == null)
                throw new ArgumentNullAssert("passwordPropertyName", 4, _errorType);
            if (string.IsNullOrWhiteSpace(passwordPropertyName))
                throw new ArgumentEmptyAssert("passwordPropertyName", 4, _errorType);
            
            // Both setters call into this reference, so it is never null once construction
            // finishes.
            _viewModelBase = viewModelBase; // 呼び出し元のビューモデルベースをメンバーに入れる

            // CanOKButton is passed to the OK command alongside its action. The Close command gets
            // only its action.
            OKButtonCommand = new Command(OKButton, CanOKButton); //OKボタンコマンドを作る

            CloseButtonCommand = new Command(CloseButton); // 閉じるボタンコマンドを作る

            _idPropertyName = idPropertyName; // IDの変更通知に使われるプロパティ名

            _passwordPropertyName = passwordPropertyName; // パスワードの変更通知に使われるプロパティ名 
        }

        /// <summary>
        /// IDプロパティ
        /// 値が変更されたときビューモデルベースのRaisePropertyChanged(プロパティ名)を発行する
        /// </summary>
        public string ID
        {
            get { return _id; }
            set
            {
                // The value is stored before notifying, so handlers that read ID back see the new
                // value. There is no equality check: assigning the same string still raises both
                // notifications, and null is accepted.
                _id = value; // 値を更新する
                // With the default name this raises "ID". If "UserId" was passed to the
                // constructor, it raises "UserId" instead, although the property here is still ID.
                _viewModelBase.RaisePropertyChanged(_idPropertyName); // ビューモデルベースに通知する
                OKButtonCommand.RaiseCanExecuteChanged(); // 自分の方もCanExcuteChangedを発動する
            }
        }

        /// <summary>
        /// パスワードプロパティ
        /// 値が変更されたときビューモデルベースのRaisePropertyChanged(プロパティ名)を発行する
        /// </summary>
        public string Password
        {
            get { return _password; }
            set
            {
                // Same order as ID: store the value, notify under the password name (default
                // "Password"), then refresh the OK command.
                _password = value; // 値を更新する
                _viewModelBase.RaisePropertyChanged(_passwordPropertyName); // ビューモデルベースに通知する
                OKButtonCommand.RaiseCanExecuteChanged(); // 自分の方もCanExcuteChangedを発動する
            }
        }

        /// <summary>
        /// OKボタンを押せるかどうかを判別する
        /// </summary>
        /// <param name="o">コマンドパラメータ</param>
        /// <returns>OKボタンを押せるかどうか</returns>
        public bool CanOKButton(Object o = null)
        {
            // Returns true whatever the parameter, so the refresh raised by the setters never
            // changes the result.
            return true;
        }

        /// <summary>
        /// OKボタンコマンドプロパティ
        /// </summary>
        public Command OKButtonCommand { get; private set; }

        /// <summary>
        /// 閉じるボタンコマンドプロパティ
        /// </summary>
        public Command CloseButtonCommand { get; private set; }
    }
}
