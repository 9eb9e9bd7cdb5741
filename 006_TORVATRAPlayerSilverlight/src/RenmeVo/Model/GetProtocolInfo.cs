/*
 * Reads launch information that a protocol handler writes to a text file, and splits it into a
 * lower-cased type, a key/value parameter map, a free-play flag and a decoded license identifier.
 * The constructor picks the file location, a fixed file under local application data, or, on
 * macOS, a per-service file under Library/Application Support. The stored write time starts at
 * DateTime.MinValue. isUpdate and checkFile compare the file's current write time with it, and
 * checkFile reparses on any difference. parse records the new write time before reading, so a file
 * that fails to parse is not reparsed until it changes again.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Linq;
using System.IO;
using TORVATRA.File;
using System.Text;
using TORVATRA.Error;
using TORVATRA.Environment;

namespace TORVATRA.Player.Silverlight.RenmeVo.Model
{
    /// <summary>
    /// プロトコル情報取得モデル
    /// </summary>
    public class GetProtocolInfo
    {
        /// <summary>
        /// エラー種類
        /// </summary>
        private static ErrorCodesAndType _errorType = new ErrorCodesAndType(MajorCode.Game, MinorCode.ParamansControl, ProcessType.StageOption);
        /// <summary>
        /// パラメータ
        /// </summary>
        private IDictionary<string, string> _parameters = null;

        /// <summary>
        /// タイプ取得
        /// </summary>
        public string Type { get; private set; }
        /// <summary>
        /// 無料プレイ取得
        /// </summary>
        public bool IsFree { get; private set; }
        /// <summary>
        /// ライセンスUID取得
        /// </summary>
        public string LicenseUID { get; private set; }
        /// <summary>
        /// パラメータ取得
        /// </summary>
        public IDictionary<string, string> Parameters
        {
            get
            {
                // Returns the map built by the last successful parse. It is null before any parse,
                // and it is replaced, not merged, on each reparse.
                return this._parameters;
            }
        }
        /// <summary>
        /// プロトコル情報保存ファイルパス
        /// </summary>
        public string protocolFilePath;
        /// <summary>
        /// プロトコル情報更新時間
        /// </summary>
        private DateTime protocolFileUpdateTime;

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public GetProtocolInfo()
        {
            //ProtocolHandlerのファイルパスを取得
            protocolFilePath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData);
            // The Windows-style relative path is appended to the local application data folder. On
            // macOS it is replaced entirely below.
            protocolFilePath += @"\TORVATRA\RenmeVo\Protocol.txt";

            //Macの場合は環境依存文字を置き換える
            if (System.Environment.OSVersion.Platform == PlatformID.MacOSX)
            {
                String mydoc = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments);
                // When the documents path contains "Documents", its last segment is removed to get
                // the home folder. For example, /Users/x/Documents becomes /Users/x.
                if (mydoc.IndexOf("Documents") != -1)
                {
                    mydoc = mydoc.Substring(0, mydoc.LastIndexOf('/'));
                }
                String path = mydoc + "/Library/Application Support/TORVATRA/";

                // The file name depends on the running service type. A service type not listed
                // leaves the path ending at the TORVATRA folder with no file name.
                switch (ServiceCode.Instance.ServiceTypeValue)
                {
                    case ServiceCode.ServiceType.Player:                    //Player購入視聴
                        path = path + "EvteNorPlayPath";      //Player用のファイル名
                        break;
                    case ServiceCode.ServiceType.CalnoNia:            //R18現実Player購入体験
                        path = path + "CalnoNiaPlayPath";        //R18現実Player用のファイル名
                        break;
                    case ServiceCode.ServiceType.PlayerForNifty:            //Nifty版Player
                        path = path + "EvteNorForNiftyPlayPath";      //Nifty版Player用のファイル名
                        break;
                    case ServiceCode.ServiceType.PlayerForTELMETIA:          //TELMETIA版Player
                        path = path + "EvteNorForTELMETIAPlayPath";      //TELMETIA版Player用のファイル名
                        break;
                    case ServiceCode.ServiceType.NetTVPlayer:               //NetTV版Player
                        path = path + "NetTVPlayerPlayPath";      //NetTV版Player用のファイル名
                        break;
                    case ServiceCode.ServiceType.PlayerForR18ch:            //R18photochannel版Player
                        path = path + "EvteNorForR18chPlayPath";      //R18photochannel版Player用のファイル名
                        break;
                    case ServiceCode.ServiceType.Svod:                      //EvteNor for SVOD Stage
                        path = path + "EvteNorPlayPath";      //Player用のファイル名
                        break;
                    case ServiceCode.ServiceType.RenmeVo:        //for Chrome
                        path = path + "RenmeVoPlayPath";      //for Chrome用のファイル名
                        break;
                }


                // On macOS this replaces the path built above.
                protocolFilePath = path;
            }
            //プロトコル情報更新時間を初期化
            this.protocolFileUpdateTime = DateTime.MinValue;
        }

        /// <summary>
        /// プロトコル情報更新チェック
        /// </summary>
        public bool isUpdate(object sender = null, EventArgs e = null)
        {
            //ファイル時間が同じでない場合のみ更新
            if (!System.IO.File.GetLastWriteTime(this.protocolFilePath).Equals(this.protocolFileUpdateTime))
            {
                // True whenever the write time differs in either direction, including the first
                // call, while the stored time is still DateTime.MinValue.
                return true;
            }
            return false;
        }

        /// <summary>
        /// プロトコル情報ファイルチェック
        /// </summary>
        public void checkFile(object sender = null, EventArgs e = null)
        {
            //ファイル時間が同じでない場合のみ更新
            if (!System.IO.File.GetLastWriteTime(this.protocolFilePath).Equals(this.protocolFileUpdateTime))
            {
                // Reparsing happens only on a change of write time. parse stores the new time
                // before reading, so a failed parse is not retried until the file changes again.
                this.parse();
            }
        }

        /// <summary>
        /// パース
        /// </summary>
        public void parse()
        {
            //以下を基本として解析する
            //Type:somestring:somekey=somevalue&somekey2=somevalue2
            //以下は解析を行わない
            //Type:somestring

            try
            {
                //ファイル更新時間取得
                DateTime wt = System.IO.File.GetLastWriteTime(this.protocolFilePath);
                //プロトコル情報更新時間に保存
                this.protocolFileUpdateTime = wt;
                //ファイルクラスを初期化
                IFile f = new LocalFile();

                //プロトコル情報ファイルを開く
                Stream stream = f.OpenReadFile(this.protocolFilePath);
                //ストリーム読み込み
                StreamReader sr = new StreamReader(stream);
                //テキストに一括変換
                string data = sr.ReadToEnd().Trim();
                // The whole file is read at once and trimmed, so leading and trailing whitespace
                // or newlines do not reach the URI parse.
                sr.Dispose();

                //ストリームを閉じる
                stream.Dispose();

                //プロトコル情報の空文字チェック
                if (string.IsNullOrWhiteSpace(data))
                {
                    // Empty content is raised as a type-mismatch error, but the catch below
                    // rewraps it as a format error.
                    throw new CommonError("protocol parse", _errorType, CommonType.TypeMismatchAssertion, null, null);
                }

                //受け取ったプロトコル情報の文字列からUriクラスのインスタンスを構築
                Uri u = new Uri(data);
                //プロトコル情報内容をパースする
                Match m = Regex.Match(u.OriginalString.Substring(u.Scheme.Length + 1), "^(?<type>[^:]+):(?<params>.*)$", RegexOptions.IgnoreCase | RegexOptions.ExplicitCapture | RegexOptions.Singleline);

                //成功チェック
                if (!m.Success)
                {
                    //プロトコル情報の形式が異なる場合
                    throw new CommonError("protocol parse", _errorType, CommonType.FormatError, null, null);
                }

                //タイプ取得
                Type = m.Groups["type"].Value.ToLower();

                //パースして格納
                //paramsからパラメータ部分を取得し、Matchesで=で区切って抜き出す
                _parameters =
                    Regex.Matches(
                        m.Groups["params"].Value,
                        @"(?<key>[^&=]*)=(?<value>[^&]*)",
                        RegexOptions.ExplicitCapture | RegexOptions.Singleline)
                    .OfType<Match>().ToDictionary(x => x.Groups["key"].Value, x => x.Groups["value"].Value);

                // The scheme and its colon are stripped from the original text, and everything up
                // to the next colon becomes the type. Every key=value pair after that goes into
                // the map. For example, scheme:Play:free=1&lid=X gives type "play" and the keys
                // free and lid. IsFree is reset first, so a reparse without free=1 clears an
                // earlier true.
                IsFree = false;
                if (_parameters.ContainsKey("free") && "1" == _parameters["free"].Trim())
                {
                    // Only a free value that trims to exactly "1" counts. Values such as "true" or
                    // "01" leave IsFree false.
                    IsFree = true;
                }

                // LicenseUID is reset to empty, so a reparse without lid does not keep the
                // previous identifier.
                LicenseUID = "";
                if (_parameters.ContainsKey("lid"))
                {
                    //paramの値はBase64化されているため、デコードを行う
                    byte[] base64Decode = System.Convert.FromBase64String(_parameters["lid"]);
                    // The lid value is Base64-decoded and the bytes read as UTF-8. Invalid Base64
                    // throws and is wrapped by the catch below.
                    LicenseUID = System.Text.Encoding.UTF8.GetString(base64Decode, 0, base64Decode.Length);
                }
            }
            catch (Exception ex)
            {
                // Every failure, including the two errors thrown above, a malformed URI, a key
                // repeated in the parameters (which makes ToDictionary throw) and bad Base64,
                // leaves as one format error wrapping the original exception.
                throw new CommonError("publish appid API", ex, _errorType, CommonType.FormatError, null, null);
            }
        }
    }
}
