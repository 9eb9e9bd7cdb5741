/*
 * Supplies the text that XAML bindings display. Each string property looks up the key that shares
 * its name in a dictionary taken from a CultureSettings object. The constructor fetches that
 * dictionary once. After a culture change, UpdateResource fetches it again and raises a change
 * notification for each key, so bindings pick up the new text. The Resource property returns one
 * static instance, so bindings that go through it share a single dictionary whichever instance is
 * their data context. Two numbered lookup methods build key names from an integer and return an
 * empty string for an unknown key, while the fixed properties let the dictionary indexer throw.
 */
using System;
using TORVATRA.Common;
using TORVATRA.Player.Silverlight.Settings;
using System.Collections.Generic;

namespace TORVATRA.Player.Silverlight.ViewModel
{
    /// <summary>
    /// リソース取得用のVM
    /// </summary>
    public class MessageResourceViewModel : ViewModelBase
    {

        /// <summary>
        /// シングルトン
        /// </summary>
        private static readonly MessageResourceViewModel _instance = new MessageResourceViewModel();

        /// <summary>
        /// リソースの取得IFプロパティ
        /// 
        /// ※使用方法
        ///  OutputString="{Binding Path=Resource.UI_Welcome_Left_On_NavTitle}"
        /// </summary>
        public MessageResourceViewModel Resource
        {
            // This returns the static instance, not this object. A binding path such as
            // Resource.UI_Welcome_Left_On_NavTitle therefore reaches the shared state even when
            // XAML creates a separate MessageResourceViewModel as its data context. UpdateResource
            // must be called on that static instance for its notifications to reach such bindings.
            get
            {
                // The static initializer builds this object through the public constructor the
                // first time the type is used. Every read after that returns the same reference,
                // whichever instance the getter was called on.
                return _instance;
            }
        }

        /// <summary>
        /// カルチャー情報制御用クラス
        /// </summary>
        private CultureSettings _culture;

        /// <summary>
        /// リソース一覧
        /// </summary>
        private Dictionary<string, string> _resource;

        /// <summary>
        /// コンストラクタ
        /// 
        /// カルチャー情報制御クラスのインスタンスを初期化し
        /// リソース情報取得する。
        /// </summary>
        public MessageResourceViewModel()
        {
            // The instance is passed to CultureSettings during construction. When this runs from
            // the static initializer, the object passed is the one that becomes _instance, but the
            // static field itself stays unassigned until this constructor returns.
            _culture = new CultureSettings(this);
            // Only the dictionary reference is stored here. Every string property reads whatever
            // _resource points to when the getter runs, so they keep returning this dictionary's
            // text until UpdateResource replaces the reference.
            _resource = _culture.Resource;
        }

        /// <summary>
        /// カルチャー情報の切り替えに伴い、リソース情報を取得しRisePropertyChanged
        /// </summary>
        public void UpdateResource()
        {
            // 新リソースをセット
            _resource = _culture.Resource;

            // リソースを１つ取得してはRaisePropertyChangedする
            foreach (var resoucre in _resource)
            {
                // The loop runs after _resource has been replaced, so a listener that re-reads a
                // property in response already sees the new culture's text. Each key is raised as
                // a property name. That refreshes properties spelled exactly like their key, and a
                // key present only in the previous dictionary gets no notification.
                RaisePropertyChanged(resoucre.Key);
            }
        }

        #region リソースプロパティ（表示文言取得）
            /// <summary>
            /// ログインエラー コード
            /// </summary>
            public string ERR_LoginWindow_ErrorCode
            {
                // The getter has no backing field. It reads _resource on every call, so it always
                // reflects the dictionary from the last constructor run or UpdateResource call.
                get
                {
                    // The Dictionary indexer throws KeyNotFoundException when the current
                    // dictionary has no such key. A missing resource entry therefore appears as an
                    // exception from this getter, not as an empty label.
                    return _resource["ERR_LoginWindow_ErrorCode"];    //ログインエラー コード
                }
            }
            /// <summary>
            /// ログインエラー アカウント欠如
            /// </summary>
            public string ERR_LoginWindow_MissingAccount
            {
                // This property has no setter. A binding can read it but cannot write text back,
                // and the only way its value changes is by replacing the whole dictionary.
                get
                {
                    // The key string matches the property name exactly. That match is what lets
                    // the notification UpdateResource raises for this key refresh bindings on this
                    // property, so renaming one without the other breaks the refresh.
                    return _resource["ERR_LoginWindow_MissingAccount"]; //ログインエラー アカウント欠如
                }
            }
            /// <summary>
            /// ログインエラー ライセンス取得に必要なSTART URIまたは、UIDを取得できなかった。
            /// </summary>
            public string ERR_LoginWindow_MissingLicenseServerURI_OR_UID
            {
                // The lookup is one dictionary read with no formatting step, so the text is
                // returned exactly as the resource data stores it.
                get
                {
                    // The text is not filled with any values here. If the stored text holds
                    // placeholders, they reach the caller unfilled, and any substitution has to
                    // happen where the text is used.
                    return _resource["ERR_LoginWindow_MissingLicenseServerURI_OR_UID"]; //ログインエラー ライセンス取得に必要なSTART URIまたは、UIDを取得できなかった。
                }
            }
            /// <summary>
            /// This property has no summary but follows the same pattern: a read-only getter whose
            /// key equals its own name, so it takes part in UpdateResource's notifications like the
            /// documented ones.
            /// </summary>
            public string ERR_LoginWindow_UploadStringCompletedEvent
            {
                get
                {
                    // The lookup is by exact key. This entry has to exist in every culture's
                    // dictionary that UpdateResource may install, or reading the property after a
                    // switch throws.
                    return _resource["ERR_LoginWindow_UploadStringCompletedEvent"];
                }
            }
            /// <summary>
            /// The prefix is "Err_" in mixed case, unlike the "ERR_" keys above. The key is still
            /// passed exactly as spelled and matches this property's own name, which is all the
            /// notification link requires.
            /// </summary>
            public string Err_PlayerContenerIF_DGCPartError
            {
                get
                {
                    // The text goes to the caller unchanged, and the getter does nothing to it
                    // between the dictionary and the binding.
                    return _resource["Err_PlayerContenerIF_DGCPartError"];
                }
            }
            /// <summary>
            /// ファイルが開けないエラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_DragAndDrop_ArgException
            {
                // Several properties below share one summary yet read different keys. The resource
                // data can give each case its own wording even though their descriptions here
                // match.
                get
                {
                    // No logic here maps a caught exception to one of these properties. Choosing
                    // among the drag-and-drop messages happens wherever they are read; this getter
                    // only returns its own key's text.
                    return _resource["Err_PlayerContenerIF_DL_DragAndDrop_ArgException"];         //ファイルが開けないエラー
                }
            }
            /// <summary>
            /// ファイルが開けないエラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_DragAndDrop_DirectoryNotFoundException
            {
                // The key names the exception type it is meant for. Adding a message for another
                // exception type means adding both a property and a resource entry, because no
                // general lookup covers these keys.
                get
                {
                    // The space before the semicolon has no effect; the key string is identical to
                    // the property name, as UpdateResource's notifications need.
                    return _resource["Err_PlayerContenerIF_DL_DragAndDrop_DirectoryNotFoundException"] ; //ファイルが開けないエラー
                }
            }
            /// <summary>
            /// ファイルが開けないエラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_DragAndDrop_Exception
            {
                // This key and the next differ only by a trailing digit. Each is a separate
                // dictionary entry, so both must be present in the data.
                get
                {
                    // A missing entry throws only when this property is read, not when the
                    // dictionary is installed. A gap in one culture's data therefore stays hidden
                    // until a binding or caller asks for this message.
                    return _resource["Err_PlayerContenerIF_DL_DragAndDrop_Exception"];            //ファイルが開けないエラー
                }
            }
            /// <summary>
            /// ファイルが開けないエラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_DragAndDrop_Exception1
            {
                // The trailing "1" is part of the key and is not parsed as a number. This is a
                // plain fixed lookup, unlike getUILangageType below.
                get
                {
                    // The text comes from the same dictionary as its sibling above, so switching
                    // culture changes both together after UpdateResource runs.
                    return _resource["Err_PlayerContenerIF_DL_DragAndDrop_Exception1"];           //ファイルが開けないエラー
                }
            }
            /// <summary>
            /// ファイルが開けないエラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_DragAndDrop_Extension_Exception
            {
                // This key sits alongside the exception-named keys but names a file extension
                // case. It is read the same way, and nothing here checks the dropped file.
                get
                {
                    // The getter only returns text. Deciding that an extension is unsupported
                    // happens elsewhere, and this property supplies the wording for that case.
                    return _resource["Err_PlayerContenerIF_DL_DragAndDrop_Extension_Exception"];            //ファイルが開けないエラー
                }
            }
            /// <summary>
            /// ファイルが開けないエラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_DragAndDrop_FileNotFoundException
            {
                // Like every property in this region, the result depends only on the current
                // dictionary, never on arguments or other state of this object.
                get
                {
                    // The indexer throws for a missing key, as above. Code that reads this message
                    // while handling an exception would then raise a second exception.
                    return _resource["Err_PlayerContenerIF_DL_DragAndDrop_FileNotFoundException"];       //ファイルが開けないエラー
                }
            }
            /// <summary>
            /// ファイルが開けないエラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_DragAndDrop_NotSupported
            {
                // The exact key is passed, so the resource data has to use the same spelling,
                // including "NotSupported" without an "Exception" suffix.
                get
                {
                    // The message is returned unchanged to whoever shows it.
                    return _resource["Err_PlayerContenerIF_DL_DragAndDrop_NotSupported"];                //ファイルが開けないエラー
                }
            }
            /// <summary>
            /// ファイルが開けないエラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_DragAndDrop_UnauthorizedAccessException
            {
                // This entry is read on demand rather than copied at construction, so a dictionary
                // installed later by UpdateResource serves it.
                get
                {
                    // The key must exist in each culture's data. Because it names an error path, a
                    // missing entry would go unnoticed until that path runs.
                    return _resource["Err_PlayerContenerIF_DL_DragAndDrop_UnauthorizedAccessException"]; //ファイルが開けないエラー
                }
            }
            /// <summary>
            /// ファイル選択エラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_Dialog_ArgException
            {
                // The file-dialog error properties follow; they share one summary but read
                // distinct keys, so each case can be worded separately in the data.
                get
                {
                    // A missing key throws KeyNotFoundException from the getter, on top of
                    // whatever failure led to the message being read.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_Dialog_ArgException"];             //ファイル選択エラー
                }
            }
            /// <summary>
            /// ファイル選択エラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_Dialog_Exception
            {
                // This property has no setter, so code cannot override the message per call; the
                // dictionary is the only source.
                get
                {
                    // The returned text is not formatted or trimmed here; any whitespace stored in
                    // the entry reaches the screen as stored.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_Dialog_Exception"];                //ファイル選択エラー   
                }
            }
            /// <summary>
            /// ファイル選択エラー               
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_DirectoryNotFoundException
            {
                // The space before the semicolon does not change the key, which still matches the
                // property name.
                get
                {
                    // Each read is a fresh dictionary lookup, so a culture switch followed by
                    // UpdateResource changes what this returns next time.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_DirectoryNotFoundException"] ;     //ファイル選択エラー 
                }
            }
            /// <summary>
            /// ファイル選択エラー                      
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_ParameterException
            {
                // The key names a parameter failure in the file-open path. This getter does no
                // check of its own and only supplies the text.
                get
                {
                    // The lookup is by the exact key string. A property and an entry that differ
                    // even in case do not pair up through the dictionary lookup as written.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_ParameterException"] ;             //ファイル選択エラー  
                }
            }
            /// <summary>
            /// ファイル選択エラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_UnauthorizedAccessException
            {
                // This is the same pattern as its neighbours: no caching and no fallback, and the
                // result is tied to the current dictionary reference.
                get
                {
                    // An absent entry throws rather than returning null or an empty string; only
                    // the two numbered lookup methods further down fall back to an empty string.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_UnauthorizedAccessException"]  ;    //ファイル選択エラー  
                }
            }
            /// <summary>
            /// ファイル選択エラー                       
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_SecurityException
            {
                // The text is returned as stored. Any line breaks or special characters in it are
                // part of the resource data, not added here.
                get
                {
                    // This key's notification from UpdateResource carries this property's exact
                    // name, which refreshes bindings to it.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_SecurityException"];                //ファイル選択エラー                       
                }
            }
            /// <summary>
            /// ファイル選択エラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_PathTooLongException
            {
                // This property follows the same read-only, key-equals-name pattern as the other
                // file-open messages.
                get
                {
                    // A missing entry would throw here and not at construction, because the
                    // constructor never reads individual keys.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_PathTooLongException"] ;           //ファイル選択エラー                   
                }
            }
            /// <summary>
            /// ファイル選択エラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_IOException_Win
            {
                // The _Win and _Mac keys are two separate entries. This class does not pick
                // between them, so whoever reads them selects the one for the running system.
                get
                {
                    // Only the stored text for this key is returned; nothing here inspects the
                    // platform.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_IOException_Win"];                 //ファイル選択エラー                       
                }
            }
            /// <summary>
            /// ファイル選択エラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_IOException_Mac
            {
                // This is the counterpart of the _Win property above. Both entries must exist in
                // the data, since each getter reads only its own key.
                get
                {
                    // The getter returns the stored text unchanged.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_IOException_Mac"];                 //ファイル選択エラー                                          
                }
            }
            /// <summary>
            /// ファイル選択エラー
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_Exception
            {
                // This is the general file-open message, read by exact key like the specific ones,
                // with no fallback from a specific key to it.
                get
                {
                    // If a specific exception message is missing, this property is not consulted
                    // automatically; the specific getter throws on its own.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_Exception"];                       //ファイル選択エラー  
                }
            }
            /// <summary>
            /// ファイル選択filter
            /// </summary>
            public string SYS_PlayerContenerIF_DL_FileOpen_FileFilter
            {
                // This getter supplies a file-dialog filter string rather than display text. It
                // comes from the same dictionary, so it can differ per culture.
                get
                {
                    // The value goes out exactly as stored, with no check that it has the shape a
                    // file-dialog filter expects. A malformed entry in one culture's data is
                    // passed on unchanged.
                    return _resource["SYS_PlayerContenerIF_DL_FileOpen_FileFilter"];                      //ファイル選択filter                      
                }
            }
            /// <summary>
            /// This property has no summary; it is read-only and its key equals its name, so
            /// UpdateResource's notifications reach it.
            /// </summary>
            public string Err_PlayerContenerIF_DL_FileOpen_FileNotFoundException
            {
                get
                {
                    // A missing entry throws KeyNotFoundException from here.
                    return _resource["Err_PlayerContenerIF_DL_FileOpen_FileNotFoundException"];
                }
            }
            /// <summary>
            /// The key names an XML failure while loading a chapter list. The getter only returns
            /// the wording and does no parsing.
            /// </summary>
            public string Err_PlayerContenerIF_DL_LoadLocalChapterList_XMLException
            {
                get
                {
                    // The text is returned unchanged, with no details of the failure added here.
                    return _resource["Err_PlayerContenerIF_DL_LoadLocalChapterList_XMLException"] ;
                }
            }
            /// <summary>
            /// This is another fixed lookup; the key's meaning is carried only by its name, and the
            /// code treats it like any other entry.
            /// </summary>
            public string Err_PlayerContenerIF_DL_MediaFailed_NotGetDRM_Error
            {
                get
                {
                    // The key must be present in each dictionary UpdateResource can install, or
                    // reading it after a switch throws.
                    return _resource["Err_PlayerContenerIF_DL_MediaFailed_NotGetDRM_Error"];
                }
            }
            /// <summary>
            /// The three ResultPostDL keys in a row are independent entries; reading one does not
            /// depend on the others being present.
            /// </summary>
            public string Err_PlayerContenerIF_DL_ResultPostDL_Communication_Error
            {
                get
                {
                    // The stored text is returned as is.
                    return _resource["Err_PlayerContenerIF_DL_ResultPostDL_Communication_Error"];
                }
            }
            /// <summary>
            /// The name suggests an error number, but this getter does not append one. The caller
            /// combines the text with any code it has.
            /// </summary>
            public string Err_PlayerContenerIF_DL_ResultPostDL_ErrorNo
            {
                get
                {
                    // The text is returned unformatted, so any slot for a number stays as stored.
                    return _resource["Err_PlayerContenerIF_DL_ResultPostDL_ErrorNo"];
                }
            }
            /// <summary>
            /// This is a separate key from the communication error above, so the two can be worded
            /// differently per culture.
            /// </summary>
            public string Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_DL_ResultPostDL_License_Communication_Error"];
                }
            }
            /// <summary>
            /// The key ends in MissingAccount like others in this class, but each prefix makes a
            /// distinct entry with its own text.
            /// </summary>
            public string Err_PlayerContenerIF_DL_ResultPostDL_MissingAccount
            {
                get
                {
                    // A lookup failure here throws; nothing falls back to the login window's
                    // MissingAccount text.
                    return _resource["Err_PlayerContenerIF_DL_ResultPostDL_MissingAccount"];
                }
            }
            /// <summary>
            /// The MediaFailed group follows, each property reading one fixed key with no shared
            /// logic between them.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_Exception
            {
                get
                {
                    // The stored text is returned unchanged.
                    return _resource["Err_PlayerContenerIF_MediaFailed_Exception"];
                }
            }
            /// <summary>
            /// This property returns only text; nothing here looks at addresses.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_IP_Address_Error
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_IP_Address_Error"];
                }
            }
            /// <summary>
            /// Reissue and server errors use two keys so they can carry different wording.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_LicenseReissueError
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_LicenseReissueError"];
                }
            }
            /// <summary>
            /// This property follows the same pattern: exact key, no cache, and an exception when
            /// the key is missing.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_LicenseServerError
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_LicenseServerError"];
                }
            }
            /// <summary>
            /// The key is spelled "LicensingExpired", and the resource data must match it exactly
            /// for the lookup to succeed.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_LicensingExpired
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_LicensingExpired"];
                }
            }
            /// <summary>
            /// This message is independent of the license server one; neither getter reads the
            /// other's key.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_LocalLicenseError
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_LocalLicenseError"];
                }
            }
            /// <summary>
            /// This key differs from the LoginWindow and PlayerContener login keys elsewhere, so
            /// each has its own entry.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_LoginError
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_LoginError"];
                }
            }
            /// <summary>
            /// MissingAccount text for this path comes from its own key, separate from the
            /// similarly named keys above.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_MissingAccount
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_MissingAccount"];
                }
            }
            /// <summary>
            /// Only the key's text is returned; this getter does not check that content exists.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_MissingContents
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_MissingContents"] ;
                }
            }
            /// <summary>
            /// The getter is a plain lookup like the others.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_MonthlyMembershipError
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_MonthlyMembershipError"];
                }
            }
            /// <summary>
            /// The key uses underscores between words, and the property name matches it character
            /// for character.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_Not_yet_purchased
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_Not_yet_purchased"];
                }
            }
            /// <summary>
            /// This is a fixed lookup whose text changes only when UpdateResource installs another
            /// dictionary.
            /// </summary>
            public string Err_PlayerContenerIF_MediaFailed_Obsolete
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_MediaFailed_Obsolete"];
                }
            }
            /// <summary>
            /// This URI-format message is one of several parsing-failure texts; each is read by its
            /// own key.
            /// </summary>
            public string Err_PlayerContenerIF_PlayDataResult_UriFormatException
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_PlayDataResult_UriFormatException"] ;
                }
            }
            /// <summary>
            /// The key is read as is and the text returned unchanged.
            /// </summary>
            public string Err_PlayerContenerIF_PlayDataResult_XMLException
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_PlayDataResult_XMLException"];
                }
            }
            /// <summary>
            /// The sample-path keys below come in pairs that differ only by suffix, and each suffix
            /// is a separate entry.
            /// </summary>
            public string Err_PlayerContenerIF_Sample_HTTPPostParamSample_ResultError
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_Sample_HTTPPostParamSample_ResultError"];
                }
            }
            /// <summary>
            /// The XML-failure text for the sample path is distinct from the PlayDataResult one
            /// above.
            /// </summary>
            public string Err_PlayerContenerIF_Sample_HTTPPostParamSample_XmlException
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_Sample_HTTPPostParamSample_XmlException"];
                }
            }
            /// <summary>
            /// The key is read exactly as spelled and the text returned unchanged.
            /// </summary>
            public string Err_PlayerContenerIF_Sample_PlaySampleMovie_UriFormatException
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_Sample_PlaySampleMovie_UriFormatException"] ;
                }
            }
            /// <summary>
            /// "DataParthError" is used as spelled; the resource key must carry the same spelling
            /// for the lookup to find it.
            /// </summary>
            public string Err_PlayerContenerIF_SetMovieData_DataParthError
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_SetMovieData_DataParthError"];
                }
            }
            /// <summary>
            /// This is a separate result-error key for the movie-data path, independent of the
            /// sample one.
            /// </summary>
            public string Err_PlayerContenerIF_SetMovieData_ResultError
            {
                get
                {
                    return _resource["Err_PlayerContenerIF_SetMovieData_ResultError"];
                }
            }
            /// <summary>
            /// This is a general application error text read like the rest, and a missing entry
            /// throws here too.
            /// </summary>
            public string MSG_App_Error_Message
            {
                get
                {
                    return _resource["MSG_App_Error_Message"];
                }
            }
            /// <summary>
            /// The key's prefix is PASS_, not UI_ or Err_, but it is read the same way and reacts
            /// to UpdateResource in the same way.
            /// </summary>
            public string PASS_AddChapter_ImagePath
            {
                get
                {
                    // The value is read from the culture dictionary even though the key names an
                    // image path. Switching culture and calling UpdateResource can change it along
                    // with the display text.
                    return _resource["PASS_AddChapter_ImagePath"];
                }
            }
            /// <summary>
            /// The chapter tab properties below come in On/Off pairs, each pair member reading its
            /// own key.
            /// </summary>
            public string UI_CtrParts_Chapter_InfoDelete
            {
                get
                {
                    return _resource["UI_CtrParts_Chapter_InfoDelete"];
                }
            }
            public string UI_CtrParts_Chapter_Off_TabTitle
            {
                get
                {
                    // This is the Off tab title, and the On title below reads a separate entry.
                    return _resource["UI_CtrParts_Chapter_Off_TabTitle"];
                }
            }
            public string UI_CtrParts_Chapter_On_TabTitle
            {
                get
                {
                    // The On and Off titles are looked up independently, so one can be present
                    // while the other is missing.
                    return _resource["UI_CtrParts_Chapter_On_TabTitle"];
                }
            }
            /// <summary>
            /// Active and Inactive playlist texts are two entries; this class does not choose
            /// between them by playlist state.
            /// </summary>
            public string UI_CtrParts_Config_Playlist_Active
            {
                get
                {
                    return _resource["UI_CtrParts_Config_Playlist_Active"];
                }
            }
            public string UI_CtrParts_Config_Playlist_Inactive
            {
                get
                {
                    return _resource["UI_CtrParts_Config_Playlist_Inactive"];
                }
            }
            /// <summary>
            /// The button labels are fixed lookups; their text reaches the button only through the
            /// binding.
            /// </summary>
            public string UI_CtrParts_Config_Playlist_Release_Button_Label
            {
                get
                {
                    return _resource["UI_CtrParts_Config_Playlist_Release_Button_Label"];
                }
            }
            public string UI_CtrParts_Config_Playlist_Settings_Off_TabTitle
            {
                get
                {
                    // This is the playlist settings tab's Off title; its On counterpart follows.
                    return _resource["UI_CtrParts_Config_Playlist_Settings_Off_TabTitle"];
                }
            }
            public string UI_CtrParts_Config_Playlist_Settings_On_TabTitle
            {
                get
                {
                    return _resource["UI_CtrParts_Config_Playlist_Settings_On_TabTitle"];
                }
            }
            public string UI_CtrParts_Config_Playlist_Set_Button_Label
            {
                get
                {
                    // A missing label key throws during binding evaluation in the same way as a
                    // missing message.
                    return _resource["UI_CtrParts_Config_Playlist_Set_Button_Label"];
                }
            }
            public string UI_CtrParts_Config_VersionInfo_Off_TabTitle
            {
                get
                {
                    // The version-info tab titles also come in On/Off pairs, read separately.
                    return _resource["UI_CtrParts_Config_VersionInfo_Off_TabTitle"];
                }
            }
            public string UI_CtrParts_Config_VersionInfo_On_TabTitle
            {
                get
                {
                    return _resource["UI_CtrParts_Config_VersionInfo_On_TabTitle"];
                }
            }
            public string UI_CtrParts_NewVersion_Cancel_Button_Label
            {
                get
                {
                    // The new-version dialog's labels follow; the two OK labels are distinct keys
                    // numbered 1 and 2.
                    return _resource["UI_CtrParts_NewVersion_Cancel_Button_Label"];
                }
            }
            public string UI_CtrParts_NewVersion_Ok_Button_Label_1
            {
                get
                {
                    // The "_1" suffix is part of the key; nothing here combines label 1 and label
                    // 2.
                    return _resource["UI_CtrParts_NewVersion_Ok_Button_Label_1"];
                }
            }
            public string UI_CtrParts_NewVersion_Ok_Button_Label_2
            {
                get
                {
                    // This is read separately from label 1, so the resource data supplies each
                    // part.
                    return _resource["UI_CtrParts_NewVersion_Ok_Button_Label_2"];
                }
            }
            public string UI_CtrParts_Playlist_Off_TabTitle
            {
                get
                {
                    // This is the playlist tab's Off title, independent of the On title below.
                    return _resource["UI_CtrParts_Playlist_Off_TabTitle"];
                }
            }
            public string UI_CtrParts_Playlist_On_TabTitle
            {
                get
                {
                    return _resource["UI_CtrParts_Playlist_On_TabTitle"];
                }
            }
            public string UI_InfoWindow_NewVersion
            {
                get
                {
                    // The text is returned unchanged for the info window.
                    return _resource["UI_InfoWindow_NewVersion"];
                }
            }
            public string UI_InstallApp_Shortcut_Hint
            {
                get
                {
                    // The stored hint text is returned as is.
                    return _resource["UI_InstallApp_Shortcut_Hint"];
                }
            }
            public string UI_LoginWindow_ID_AND_Password
            {
                get
                {
                    // The plain login prompt uses this key, and the _R18 variant further down
                    // reads a different one.
                    return _resource["UI_LoginWindow_ID_AND_Password"];
                }
            }
            public string UI_LoginWindow_Password
            {
                get
                {
                    return _resource["UI_LoginWindow_Password"];
                }
            }
            public string UI_LoginWindow_UserID_OR_Mailaddress
            {
                get
                {
                    // The key spells "Mailaddress" as one word, and the data must match exactly.
                    return _resource["UI_LoginWindow_UserID_OR_Mailaddress"];
                }
            }
            public string UI_PlayerContenerIF_DL_PlayerTitle
            {
                get
                {
                    // The DL and Sample player titles are separate keys from the general
                    // PlayerTitle further down.
                    return _resource["UI_PlayerContenerIF_DL_PlayerTitle"];
                }
            }
            public string UI_PlayerContenerIF_Sample_PlayerTitle
            {
                get
                {
                    return _resource["UI_PlayerContenerIF_Sample_PlayerTitle"];
                }
            }
            public string UI_PlayerContener_Buffering
            {
                get
                {
                    // This is the base Buffering text, and the numbered _Anime_1 to _Anime_5 keys
                    // follow as five separate entries.
                    return _resource["UI_PlayerContener_Buffering"];
                }
            }
            public string UI_PlayerContener_Buffering_Anime_1
            {
                get
                {
                    // The Anime steps are separate properties, not an indexed lookup. Code that
                    // cycles through them picks each by name, and every step's key must exist or
                    // that step's getter throws.
                    return _resource["UI_PlayerContener_Buffering_Anime_1"];
                }
            }
            public string UI_PlayerContener_Buffering_Anime_2
            {
                get
                {
                    // The second Buffering step is read independently of the others.
                    return _resource["UI_PlayerContener_Buffering_Anime_2"];
                }
            }
            public string UI_PlayerContener_Buffering_Anime_3
            {
                get
                {
                    // The third step is an independent entry with its own text.
                    return _resource["UI_PlayerContener_Buffering_Anime_3"];
                }
            }
            public string UI_PlayerContener_Buffering_Anime_4
            {
                get
                {
                    // The fourth step is another separate key; there is no count or loop in this
                    // class.
                    return _resource["UI_PlayerContener_Buffering_Anime_4"];
                }
            }
            public string UI_PlayerContener_Buffering_Anime_5
            {
                get
                {
                    // The fifth and last Buffering step; adding a sixth would need both a new
                    // property and a new entry.
                    return _resource["UI_PlayerContener_Buffering_Anime_5"];
                }
            }
            public string UI_PlayerContener_CamInitDisplay
            {
                get
                {
                    // The camera labels below are plain lookups.
                    return _resource["UI_PlayerContener_CamInitDisplay"];
                }
            }
            public string UI_PlayerContener_CamHD
            {
                get
                {
                    // The HD camera label is read by exact key.
                    return _resource["UI_PlayerContener_CamHD"];
                }
            }
            public string UI_PlayerContener_CamFixedPoint
            {
                get
                {
                    // The fixed-point camera label is its own entry.
                    return _resource["UI_PlayerContener_CamFixedPoint"];
                }
            }
            public string UI_PlayerContener_TORVATRAServer_Communication
            {
                get
                {
                    // The server-communication status base text; its animation steps are further
                    // down as ServerComm_Anime_1 to 5.
                    return _resource["UI_PlayerContener_TORVATRAServer_Communication"];
                }
            }
            public string UI_PlayerContener_GetLicense
            {
                get
                {
                    // This is the GetLicense status base text, followed by its five animation-step
                    // keys.
                    return _resource["UI_PlayerContener_GetLicense"];
                }
            }
            public string UI_PlayerContener_GetLicense_Anime_1
            {
                get
                {
                    // This is the first of five GetLicense steps, each a separate dictionary
                    // entry.
                    return _resource["UI_PlayerContener_GetLicense_Anime_1"];
                }
            }
            public string UI_PlayerContener_GetLicense_Anime_2
            {
                get
                {
                    // The second GetLicense step is read on its own.
                    return _resource["UI_PlayerContener_GetLicense_Anime_2"];
                }
            }
            public string UI_PlayerContener_GetLicense_Anime_3
            {
                get
                {
                    // The third GetLicense step.
                    return _resource["UI_PlayerContener_GetLicense_Anime_3"];
                }
            }
            public string UI_PlayerContener_GetLicense_Anime_4
            {
                get
                {
                    // The fourth GetLicense step.
                    return _resource["UI_PlayerContener_GetLicense_Anime_4"];
                }
            }
            public string UI_PlayerContener_GetLicense_Anime_5
            {
                get
                {
                    // The fifth GetLicense step; the set of steps is fixed by these five
                    // properties.
                    return _resource["UI_PlayerContener_GetLicense_Anime_5"];
                }
            }
            public string UI_PlayerContener_LocalReadError_1
            {
                get
                {
                    // The local read error message is split into three numbered keys. This class
                    // does not join them, so the caller assembles the parts.
                    return _resource["UI_PlayerContener_LocalReadError_1"];
                }
            }
            public string UI_PlayerContener_LocalReadError_2
            {
                get
                {
                    // The second part of the local read error is its own entry.
                    return _resource["UI_PlayerContener_LocalReadError_2"];
                }
            }
            public string UI_PlayerContener_LocalReadError_3
            {
                get
                {
                    // The third part; each part can be missing independently, and a missing one
                    // throws on read.
                    return _resource["UI_PlayerContener_LocalReadError_3"];
                }
            }
            public string UI_PlayerContener_LoginError_1
            {
                get
                {
                    // The login error is also split into three numbered keys, read separately.
                    return _resource["UI_PlayerContener_LoginError_1"];
                }
            }
            public string UI_PlayerContener_LoginError_2
            {
                get
                {
                    // The second login error part.
                    return _resource["UI_PlayerContener_LoginError_2"];
                }
            }
            public string UI_PlayerContener_LoginError_3
            {
                get
                {
                    // The third login error part.
                    return _resource["UI_PlayerContener_LoginError_3"];
                }
            }
            public string UI_PlayerContener_OpenMovie
            {
                get
                {
                    // This is the OpenMovie base status text; its five animation keys follow.
                    return _resource["UI_PlayerContener_OpenMovie"];
                }
            }
            public string UI_PlayerContener_OpenMovie_Anime_1
            {
                get
                {
                    // The first OpenMovie animation step.
                    return _resource["UI_PlayerContener_OpenMovie_Anime_1"];
                }
            }
            public string UI_PlayerContener_OpenMovie_Anime_2
            {
                get
                {
                    // The second OpenMovie step.
                    return _resource["UI_PlayerContener_OpenMovie_Anime_2"];
                }
            }
            public string UI_PlayerContener_OpenMovie_Anime_3
            {
                get
                {
                    // The third OpenMovie step.
                    return _resource["UI_PlayerContener_OpenMovie_Anime_3"];
                }
            }
            public string UI_PlayerContener_OpenMovie_Anime_4
            {
                get
                {
                    // The fourth OpenMovie step.
                    return _resource["UI_PlayerContener_OpenMovie_Anime_4"];
                }
            }
            public string UI_PlayerContener_OpenMovie_Anime_5
            {
                get
                {
                    // The fifth OpenMovie step.
                    return _resource["UI_PlayerContener_OpenMovie_Anime_5"];
                }
            }
            public string UI_PlayerContener_PlayerTitle
            {
                get
                {
                    // This general player title is separate from the DL and Sample titles above.
                    return _resource["UI_PlayerContener_PlayerTitle"];
                }
            }
            public string UI_PlayerContener_ServerComm_Anime_1
            {
                get
                {
                    // The ServerComm animation steps are read separately from the
                    // UI_PlayerContener_TORVATRAServer_Communication base text above.
                    return _resource["UI_PlayerContener_ServerComm_Anime_1"];
                }
            }
            public string UI_PlayerContener_ServerComm_Anime_2
            {
                get
                {
                    // The second ServerComm step.
                    return _resource["UI_PlayerContener_ServerComm_Anime_2"];
                }
            }
            public string UI_PlayerContener_ServerComm_Anime_3
            {
                get
                {
                    // The third ServerComm step.
                    return _resource["UI_PlayerContener_ServerComm_Anime_3"];
                }
            }
            public string UI_PlayerContener_ServerComm_Anime_4
            {
                get
                {
                    // The fourth ServerComm step.
                    return _resource["UI_PlayerContener_ServerComm_Anime_4"];
                }
            }
            public string UI_PlayerContener_ServerComm_Anime_5
            {
                get
                {
                    // The fifth ServerComm step.
                    return _resource["UI_PlayerContener_ServerComm_Anime_5"];
                }
            }
            public string UI_PlayerContener_ToolTip_AddChapter
            {
                get
                {
                    // The tooltip properties below each read one key, and their text changes on a
                    // culture switch like any label.
                    return _resource["UI_PlayerContener_ToolTip_AddChapter"];
                }
            }
            public string UI_PlayerContener_ToolTip_Config
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_Config"];
                }
            }
            public string UI_PlayerContener_ToolTip_DeleteChapter
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_DeleteChapter"];
                }
            }
            public string UI_PlayerContener_ToolTip_EndFullscreen
            {
                get
                {
                    // EndFullscreen and StartFullscreen are separate keys, as is the plain
                    // Fullscreen one above.
                    return _resource["UI_PlayerContener_ToolTip_EndFullscreen"];
                }
            }
            public string UI_PlayerContener_ToolTip_Fullscreen
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_Fullscreen"];
                }
            }
            public string UI_PlayerContener_ToolTip_List
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_List"];
                }
            }
            public string UI_PlayerContener_ToolTip_Subtitles
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_Subtitles"] ;
                }
            }
            public string UI_PlayerContener_ToolTip_Mute
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_Mute"];
                }
            }
            public string UI_PlayerContener_ToolTip_NextChapter
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_NextChapter"];
                }
            }
            public string UI_PlayerContener_ToolTip_OpenMovie
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_OpenMovie"] ;
                }
            }
            public string UI_PlayerContener_ToolTip_PlayControll
            {
                get
                {
                    // "PlayControll" is used as spelled, so the entry must match.
                    return _resource["UI_PlayerContener_ToolTip_PlayControll"];
                }
            }
            public string UI_PlayerContener_ToolTip_PrevChapter
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_PrevChapter"];
                }
            }
            public string UI_PlayerContener_ToolTip_SelectBitrate
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_SelectBitrate"];
                }
            }
            public string UI_PlayerContener_ToolTip_SelectCam
            {
                get
                {
                    return _resource["UI_PlayerContener_ToolTip_SelectCam"];
                }
            }
            public string UI_PlayerContener_ToolTip_StartFullscreen
            {
                get
                {
                    // This is the start counterpart of EndFullscreen; the two are looked up
                    // independently.
                    return _resource["UI_PlayerContener_ToolTip_StartFullscreen"];
                }
            }
            public string UI_Playlist_Chapter_InfoMsg_1
            {
                get
                {
                    // The chapter info message is split across three numbered keys that callers
                    // combine.
                    return _resource["UI_Playlist_Chapter_InfoMsg_1"];
                }
            }
            public string UI_Playlist_Chapter_InfoMsg_2
            {
                get
                {
                    return _resource["UI_Playlist_Chapter_InfoMsg_2"];
                }
            }
            public string UI_Playlist_Chapter_InfoMsg_3
            {
                get
                {
                    return _resource["UI_Playlist_Chapter_InfoMsg_3"];
                }
            }
            public string UI_Playlist_Chapter_InfoTitle
            {
                get
                {
                    // The space before the semicolon does not change the key.
                    return _resource["UI_Playlist_Chapter_InfoTitle"] ;
                }
            }
            public string UI_Playlist_Chapter_NavDelete
            {
                get
                {
                    return _resource["UI_Playlist_Chapter_NavDelete"];
                }
            }
            public string UI_Playlist_Chapter_NavTime
            {
                get
                {
                    // This is a label text, not a time value; no time formatting happens here.
                    return _resource["UI_Playlist_Chapter_NavTime"];
                }
            }
            public string UI_Playlist_Empty_InfoMsg_1
            {
                get
                {
                    // The empty-playlist message has four numbered parts plus a title, each its
                    // own entry.
                    return _resource["UI_Playlist_Empty_InfoMsg_1"];
                }
            }
            public string UI_Playlist_Empty_InfoMsg_2
            {
                get
                {
                    return _resource["UI_Playlist_Empty_InfoMsg_2"];
                }
            }
            public string UI_Playlist_Empty_InfoMsg_3
            {
                get
                {
                    return _resource["UI_Playlist_Empty_InfoMsg_3"] ;
                }
            }
            public string UI_Playlist_Empty_InfoMsg_4
            {
                get
                {
                    // This is the fourth part, and a missing entry throws when it is read.
                    return _resource["UI_Playlist_Empty_InfoMsg_4"];
                }
            }
            public string UI_Playlist_Empty_InfoTitle
            {
                get
                {
                    return _resource["UI_Playlist_Empty_InfoTitle"] ;
                }
            }
            public string UI_Playlist_Off_InfoMsg_1
            {
                get
                {
                    // The Off message is split into two parts and a margin entry.
                    return _resource["UI_Playlist_Off_InfoMsg_1"];
                }
            }
            public string UI_Playlist_Off_InfoMsg_2
            {
                get
                {
                    return _resource["UI_Playlist_Off_InfoMsg_2"];
                }
            }
            public string UI_Playlist_Off_InfoMsg_Margin
            {
                get
                {
                    // The margin value is returned as a string like the text entries. Any
                    // conversion to a layout value happens wherever it is bound, not here.
                    return _resource["UI_Playlist_Off_InfoMsg_Margin"];
                }
            }
            public string UI_Playlist_Off_InfoTitle
            {
                get
                {
                    return _resource["UI_Playlist_Off_InfoTitle"];
                }
            }
            public string UI_Playlist_On_IntoTitle
            {
                get
                {
                    // "IntoTitle" is used as spelled, so the key in the data must match.
                    return _resource["UI_Playlist_On_IntoTitle"];
                }
            }
            public string UI_Setting_Precaution1
            {
                get
                {
                    // The precaution notices are two numbered keys read separately.
                    return _resource["UI_Setting_Precaution1"] ;
                }
            }
            public string UI_Setting_Precaution2
            {
                get
                {
                    return _resource["UI_Setting_Precaution2"] ;
                }
            }
            public string UI_Setting_ToS
            {
                get
                {
                    return _resource["UI_Setting_ToS"] ;
                }
            }
            public string UI_Setting_ToS_HyperLink
            {
                get
                {
                    // The hyperlink text comes from the culture dictionary like any label.
                    return _resource["UI_Setting_ToS_HyperLink"];
                }
            }

            public string UI_Setting_EvteNorInfo
            {
                get
                {
                    // "EvteNor" is used as spelled in all related keys; the lookups depend on
                    // exact matches.
                    return _resource["UI_Setting_EvteNorInfo"];
                }
            }
            public string UI_Setting_HyperLink_EvteNor_HowToUse
            {
                get
                {
                    return _resource["UI_Setting_HyperLink_EvteNor_HowToUse"];
                }
            }
            public string UI_Setting_HyperLink_EvteNor_Info
            {
                get
                {
                    // This is the link text; the matching _Uri key further down is a separate
                    // entry.
                    return _resource["UI_Setting_HyperLink_EvteNor_Info"];
                }
            }
            public string UI_Setting_PlaylistSettingMSG_Line
            {
                get
                {
                    return _resource["UI_Setting_PlaylistSettingMSG_Line"] ;
                }
            }
            public string UI_Setting_VersionInfomation_Prefix
            {
                get
                {
                    // The prefix and suffix are stored as separate keys. This class does not join
                    // them with a version string, so the caller places the version between them.
                    return _resource["UI_Setting_VersionInfomation_Prefix"];
                }
            }
            public string UI_Welcome_Center_InfoTitle
            {
                get
                {
                    return _resource["UI_Welcome_Center_InfoTitle"];
                }
            }
            public string UI_Welcome_Left_Empty_InfoMsg_1
            {
                get
                {
                    // The welcome screen's empty-state message has four numbered parts, read
                    // separately.
                    return _resource["UI_Welcome_Left_Empty_InfoMsg_1"];
                }
            }
            public string UI_Welcome_Left_Empty_InfoMsg_2
            {
                get
                {
                    return _resource["UI_Welcome_Left_Empty_InfoMsg_2"];
                }
            }
            public string UI_Welcome_Left_Empty_InfoMsg_3
            {
                get
                {
                    return _resource["UI_Welcome_Left_Empty_InfoMsg_3"];
                }
            }
            public string UI_Welcome_Left_Empty_InfoMsg_4
            {
                get
                {
                    // This is the fourth welcome empty-state part; it throws if missing like the
                    // others.
                    return _resource["UI_Welcome_Left_Empty_InfoMsg_4"] ;
                }
            }
            public string UI_Welcome_Left_Empty_InfoTitle
            {
                get
                {
                    return _resource["UI_Welcome_Left_Empty_InfoTitle"];
                }
            }
            public string UI_Welcome_Left_Off_InfoMsg_1
            {
                get
                {
                    // The welcome Off message has three numbered parts plus a margin entry.
                    return _resource["UI_Welcome_Left_Off_InfoMsg_1"];
                }
            }
            public string UI_Welcome_Left_Off_InfoMsg_2
            {
                get
                {
                    return _resource["UI_Welcome_Left_Off_InfoMsg_2"] ;
                }
            }
            public string UI_Welcome_Left_Off_InfoMsg_3
            {
                get
                {
                    return _resource["UI_Welcome_Left_Off_InfoMsg_3"] ;
                }
            }
            public string UI_Welcome_Left_Off_InfoMsg_Margin
            {
                get
                {
                    // This margin entry is returned as a string, the same as the playlist margin
                    // above.
                    return _resource["UI_Welcome_Left_Off_InfoMsg_Margin"];
                }
            }
            public string UI_Welcome_Left_Off_InfoTitle
            {
                get
                {
                    return _resource["UI_Welcome_Left_Off_InfoTitle"];
                }
            }
            public string UI_Welcome_Left_On_NavTitle
            {
                get
                {
                    // This is the key used in the Resource binding example, and it follows the
                    // same key-equals-name rule as every other property here.
                    return _resource["UI_Welcome_Left_On_NavTitle"];
                }
            }
            public string UI_Welcome_PlaylistChangeButtonLabel
            {
                get
                {
                    return _resource["UI_Welcome_PlaylistChangeButtonLabel"];
                }
            }
            public string UI_Welcome_Right_InfoCaution
            {
                get
                {
                    // The caution text is returned as stored.
                    return _resource["UI_Welcome_Right_InfoCaution"];
                }
            }
            public string UI_Welcome_Right_InfoDragAndDrop
            {
                get
                {
                    return _resource["UI_Welcome_Right_InfoDragAndDrop"];
                }
            }
            public string UI_Welcome_Right_InfoFileOpen
            {
                get
                {
                    return _resource["UI_Welcome_Right_InfoFileOpen"];
                }
            }
            public string UI_Welcome_Right_InfoTitle
            {
                get
                {
                    // The right-panel title is a fixed lookup.
                    return _resource["UI_Welcome_Right_InfoTitle"];
                }
            }
            public string UI_Setting_VersionInfomation_Suffix
            {
                get
                {
                    // This is the suffix counterpart of UI_Setting_VersionInfomation_Prefix, read
                    // by its own key.
                    return _resource["UI_Setting_VersionInfomation_Suffix"];
                }
            }
            /// <summary>
            /// V6.0シナリオ対応
            /// </summary>
            public string UI_Welcome_Left_On_InfoTitle
            {
                get
                {
                    // The key is distinct from UI_Welcome_Left_On_NavTitle, so the two texts can
                    // differ.
                    return _resource["UI_Welcome_Left_On_InfoTitle"];
                }
            }
            /// <summary>
            /// ログイン画面OKボタンラベルリソース追加
            /// </summary>
            public string UI_CtrParts_Login_OK_Button_Label
            {
                get
                {
                    // The login OK label is read by exact key.
                    return _resource["UI_CtrParts_Login_OK_Button_Label"];
                }
            }
            /// <summary>
            /// チャプター追加時のメッセージリソース追加
            /// </summary>
            public string UI_AddChapter_Info
            {
                get
                {
                    // The add-chapter message is returned unchanged.
                    return _resource["UI_AddChapter_Info"];
                }
            }
            /// <summary>
            /// 言語設定
            /// </summary>
            public string UI_Setting_Language_Info
            {
                get
                {
                    // This is the language settings text; it comes from the dictionary being
                    // switched, so after UpdateResource it appears in the new language.
                    return _resource["UI_Setting_Language_Info"];
                }
            }

            /// <summary>
            /// 設定OFF_TAB表示
            /// </summary>
            public string UI_CtrParts_Language_Off_TabTitle
            {
                get
                {
                    // The language tab's Off title, separate from its On title.
                    return _resource["UI_CtrParts_Language_Off_TabTitle"];
                }
            }

            /// <summary>
            /// 設定ON_TAB表示
            /// </summary>
            public string UI_CtrParts_Language_On_TabTitle
            {
                get
                {
                    // The language tab's On title, read independently.
                    return _resource["UI_CtrParts_Language_On_TabTitle"];
                }
            }

            /// <summary>
            /// プレイリスト要求失敗エラーメッセージ
            /// </summary>
            public string Err_PlayerContenerIF_Playlist_Request_Failed
            {
                get
                {
                    // The playlist request failure message is a fixed lookup that throws if
                    // missing.
                    return _resource["Err_PlayerContenerIF_Playlist_Request_Failed"];
                }
            }

            /// <summary>
            /// 言語選択 自動選択
            /// </summary>
            public string UI_Setting_Language_Select_Automatic
            {
                get
                {
                    // The automatic-selection label is read by key; this class does not decide the
                    // language.
                    return _resource["UI_Setting_Language_Select_Automatic"];
                }
            }
            /// <summary>
            /// 言語選択 英語
            /// </summary>
            public string UI_Setting_Language_Select_English
            {
                get
                {
                    // The English option label comes from the current dictionary, so its wording
                    // follows the active culture.
                    return _resource["UI_Setting_Language_Select_English"];
                }
            }

            /// <summary>
            /// 言語選択 日本語
            /// </summary>
            public string UI_Setting_Language_Select_Japanese
            {
                get
                {
                    // The Japanese option label, read by key like the English one.
                    return _resource["UI_Setting_Language_Select_Japanese"];
                }
            }

            /// <summary>
            /// ログイン画面:IDとパスワードの入力（項目部） 2013/11/15
            /// </summary>
            public string UI_LoginWindow_ID_AND_Password_R18
            {
                get
                {
                    // The _R18 variant is a separate key from UI_LoginWindow_ID_AND_Password.
                    return _resource["UI_LoginWindow_ID_AND_Password_R18"];
                }
            }

            /// <summary>
            /// TORVATRA.豆プレーヤーインフォハイパーリンク先  20131115
            /// </summary>
            public string UI_Setting_HyperLink_EvteNor_Info_Uri
            {
                get
                {
                    // The link target is kept as a string in the culture dictionary, so it can
                    // differ per culture. Nothing here checks that it is a well-formed URI.
                    return _resource["UI_Setting_HyperLink_EvteNor_Info_Uri"];
                }
            }
            /// <summary>
            /// 豆プレーヤーHowToUseハイパーリンク先 2013/11/15
            /// </summary>
            public string UI_Setting_HyperLink_EvteNor_HowToUse_Uri
            {
                get
                {
                    // This is another link target read as a plain string, and it changes with the
                    // dictionary after UpdateResource.
                    return _resource["UI_Setting_HyperLink_EvteNor_HowToUse_Uri"];
                }
            }

        #endregion

        #region 動的リソース取得メソッド
            /// <summary>
            /// 言語名称を切替える
            /// </summary>
            /// <param name="no">リソース番号</param>
            public string getUILangageType(int no)
            {
                // The format "{0:00}" pads to at least two digits. For example, 3 gives
                // "UI_Langage_Type03", 12 gives "UI_Langage_Type12", 123 gives
                // "UI_Langage_Type123" and -1 gives "UI_Langage_Type-01".
                String ResourceName = string.Format("UI_Langage_Type{0:00}", no);
                // Checking the key first turns an unknown number into an empty string instead of
                // the KeyNotFoundException the fixed properties throw. Callers can pass any
                // integer without guarding the call.
                if (_resource.ContainsKey(ResourceName) == false)
                {
                    // An empty result can also come from an entry whose stored text is empty, so
                    // an empty string alone does not show that the key is absent.
                    return "";
                }
                // The second lookup reads the same key from the same dictionary reference that the
                // check just confirmed contains it.
                return _resource[ResourceName];
            }

            /// <summary>
            /// 言語コードを切替える
            /// </summary>
            /// <param name="no">リソース番号</param>
            public string getUILangageCode(int no)
            {
                // This is the same padding as getUILangageType with a different prefix. For
                // example, 5 gives "UI_Langage_Code05" and 17 gives "UI_Langage_Code17".
                String ResourceName = string.Format("UI_Langage_Code{0:00}", no);
                // A missing code key returns an empty string rather than throwing, the same as the
                // type lookup.
                if (_resource.ContainsKey(ResourceName) == false)
                {
                    // Callers get an empty string for both an absent key and an empty entry.
                    return "";
                }
                // The entry's text is returned once the key is known to be present.
                return _resource[ResourceName];
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_OFF
            {
                // The key differs from the property name. This property returns the same entry as
                // getUILangageType(0), since 0 formats to "00".
                get
                {
                    // This is a direct indexer read, so a missing "UI_Langage_Type00" throws here,
                    // whereas getUILangageType(0) would return an empty string.
                    return _resource["UI_Langage_Type00"];    //言語リスト 言語表示の初期値
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Japanese
            {
                // This returns the same entry as getUILangageType(1).
                get
                {
                    // The key "UI_Langage_Type01" is not this property's name, so a notification
                    // raised under that key name does not carry this property's name.
                    return _resource["UI_Langage_Type01"];    //言語リスト 日本語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_English
            {
                // This returns the same entry as getUILangageType(2).
                get
                {
                    return _resource["UI_Langage_Type02"];    //言語リスト 英語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Chinese
            {
                // This returns the same entry as getUILangageType(3).
                get
                {
                    return _resource["UI_Langage_Type03"];    //言語リスト 簡体中国語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Spanish
            {
                // This returns the same entry as getUILangageType(4).
                get
                {
                    return _resource["UI_Langage_Type04"];    //言語リスト スペイン語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_French
            {
                // This returns the same entry as getUILangageType(5).
                get
                {
                    return _resource["UI_Langage_Type05"];    //言語リスト フランス語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_German
            {
                // This returns the same entry as getUILangageType(6).
                get
                {
                    return _resource["UI_Langage_Type06"];    //言語リスト ドイツ語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Italian
            {
                // This returns the same entry as getUILangageType(7).
                get
                {
                    return _resource["UI_Langage_Type07"];    //言語リスト イタリア語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Russian
            {
                // This returns the same entry as getUILangageType(8).
                get
                {
                    return _resource["UI_Langage_Type08"];    //言語リスト ロシア語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Korean
            {
                // This returns the same entry as getUILangageType(9).
                get
                {
                    return _resource["UI_Langage_Type09"];    //言語リスト 朝鮮語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Arabic
            {
                // This returns the same entry as getUILangageType(10); from 10 on, the two digits
                // come from the number itself with no padding.
                get
                {
                    return _resource["UI_Langage_Type10"];    //言語リスト アラビア語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Greek
            {
                // This returns the same entry as getUILangageType(11).
                get
                {
                    return _resource["UI_Langage_Type11"];    //言語リスト ギリシャ語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Indonesian
            {
                // This returns the same entry as getUILangageType(12).
                get
                {
                    return _resource["UI_Langage_Type12"];    //言語リスト インドネシア語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Malay
            {
                // This returns the same entry as getUILangageType(13).
                get
                {
                    return _resource["UI_Langage_Type13"];    //言語リスト マレー語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Thai
            {
                // This returns the same entry as getUILangageType(14).
                get
                {
                    return _resource["UI_Langage_Type14"];    //言語リスト タイ語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Vietnamese
            {
                // This returns the same entry as getUILangageType(15).
                get
                {
                    return _resource["UI_Langage_Type15"];    //言語リスト ベトナム語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Portuguese
            {
                // This returns the same entry as getUILangageType(16).
                get
                {
                    return _resource["UI_Langage_Type16"];    //言語リスト ポルトガル語
                }
            }
            /// <summary>
            /// 言語名称も切替え
            /// </summary>
            /// <returns>切替えられたの言語</returns>
            public string UI_Langage_Type_Hindi
            {
                // This is the last fixed language-name property and returns the same entry as
                // getUILangageType(17). Higher numbers are reachable only through the method.
                get
                {
                    // A missing entry throws here, while the method form returns an empty string
                    // for the same key.
                    return _resource["UI_Langage_Type17"];    //言語リスト ヒンディー語
                }
            }
        #endregion

            #region エラーメッセージなど


            /// <summary>
            /// SYSTEM-はHDCPの規格に違反しています
            /// </summary>
            public string Err_PlayerContenerIF_HDCP6030
            {
                // The HDCP-prefixed keys below end in a number that is part of the key string;
                // nothing here parses it.
                get
                {
                    // The text is returned as stored, with no error code appended by this getter.
                    return _resource["Err_PlayerContenerIF_HDCP6030"];
                }
            }
            /// <summary>
            ///  エラーコード1(SYSTEM    -    1010126031)
            /// </summary>
            public string Err_PlayerContenerIF_HDCP6031
            {
                // This is a separate entry from the one above; each numbered key needs its own
                // text in the data.
                get
                {
                    return _resource["Err_PlayerContenerIF_HDCP6031"];
                }
            }
            /// <summary>
            ///  エラーコード2(SYSTEM    -    1010126032)
            /// </summary>
            public string Err_PlayerContenerIF_HDCP6032
            {
                // This is read by exact key, and a missing entry throws.
                get
                {
                    return _resource["Err_PlayerContenerIF_HDCP6032"];
                }
            }
            /// <summary>
            ///  エラーコード3(SYSTEM    -    1010126033)
            /// </summary>
            public string Err_PlayerContenerIF_HDCP6033
            {
                // This is an independent entry in the numbered series.
                get
                {
                    return _resource["Err_PlayerContenerIF_HDCP6033"];
                }
            }
            /// <summary>
            ///  エラーコード4(SYSTEM    -    1010126034)
            /// </summary>
            public string Err_PlayerContenerIF_HDCP6034
            {
                // Reading this key does not depend on any other in the series.
                get
                {
                    return _resource["Err_PlayerContenerIF_HDCP6034"];
                }
            }
            /// <summary>
            ///  エラーコード5(SYSTEM    -    1010126035)
            /// </summary>
            public string Err_PlayerContenerIF_HDCP6035
            {
                // Like its neighbours, it is a fixed lookup that changes only when the dictionary
                // is replaced.
                get
                {
                    return _resource["Err_PlayerContenerIF_HDCP6035"];
                }
            }
            /// <summary>
            ///  エラーコード6(SYSTEM    -    1010126036)
            /// </summary>
            public string Err_PlayerContenerIF_HDCP6036
            {
                // This entry follows the same key-equals-name rule, so UpdateResource's
                // notifications reach it.
                get
                {
                    return _resource["Err_PlayerContenerIF_HDCP6036"];
                }
            }
            /// <summary>
            ///   (SYSTEM    -    1010126037)
            /// </summary>
            public string Err_PlayerContenerIF_HDCP6037
            {
                // This is the last property in the series; it throws if its key is absent from the
                // current dictionary.
                get
                {
                    // The stored text is returned unchanged.
                    return _resource["Err_PlayerContenerIF_HDCP6037"];
                }
            }
            #endregion
    }
}
