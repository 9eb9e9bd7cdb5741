using TORVATRA.Common;
namespace TORVATRA.Error
{
    /// <summary>
    /// パラメータ類のエラーを示す列挙型
    /// </summary>
    public enum CommonType : int
    {
        /// <summary>
        /// パラメータのNullもしくは空文字列を示す。
        /// </summary>
        ArgumentNull = 1,
        /// <summary>
        /// パラメータの空を示す。
        /// </summary>
        ArgumentEmpty = 2,
        /// <summary>
        /// パラメータの範囲を示す。
        /// </summary>
        ArgumentRange = 3,
        /// <summary>
        /// パラメータの型を示す。
        /// </summary>
        ArgumentType = 4,
        /// <summary>
        /// パラメータの解析を示す。
        /// </summary>
        ArgumentParse = 5,
        /// <summary>
        /// パラメータのXML解析を示す。
        /// </summary>
        ArgumentXMLPerse = 7,
        /// <summary>
        /// パラメータの変換を示す。
        /// </summary>
        ArgumentConvert = 8,
        /// <summary>
        /// パラメータが期待値と異なることを示す。
        /// </summary>
        ArgumentMissMatch = 9,
        /// <summary>
        /// パラメータのNullもしくは空文字列を示す。
        /// </summary>
        ParameterNull = 11,
        /// <summary>
        /// パラメータの空を示す。
        /// </summary>
        ParameterEmpty = 12,
        /// <summary>
        /// パラメータの範囲を示す。
        /// </summary>
        ParameterRange = 13,
        /// <summary>
        /// パラメータの型を示す。
        /// </summary>
        ParameterType = 14,
        /// <summary>
        /// パラメータの解析を示す。
        /// </summary>
        ParameterParse = 15,
        /// <summary>
        /// パラメータのXML解析を示す。
        /// </summary>
        ParameterXMLPerse = 17,
        /// <summary>
        /// パラメータの変換を示す。
        /// </summary>
        ParameterConvert = 18,
        /// <summary>
        /// パラメータが期待値と異なることを示す。
        /// </summary>
        ParameterMissMatch = 19,
        /// <summary>
        /// XMLパース自体に失敗したことを示す。
        /// </summary>
        XMLParseError = 20,
        /// <summary>
        /// XMLパース時、期待するElement名がXMLファイル内に存在しなかったことを示す。
        /// </summary>
        XMLElementNotFound = 21,
        /// <summary>
        /// XMLパース時、期待するAttribute名がXMLファイル内に存在しなかったことを示す。
        /// </summary>
        XMLAttributeNotFound = 22,
        /// <summary>
        /// XMLパース時、期待するAttribueの値が空だったことを示す。
        /// </summary>
        XMLValueEmpty = 23,
        /// <summary>
        /// ファイルの読み込みに失敗したことを示す。
        /// </summary>
        FileReadFailed = 30,
        /// <summary>
        /// ファイルの書き出しに失敗したことを示す。
        /// </summary>
        FileWriteFailed = 31,
        /// <summary>
        /// ファイルの削除に失敗したことを示す。
        /// </summary>
        FileDeleteFailed = 32,
        /// <summary>
        /// ディレクトリの作成に失敗したことを示す。
        /// </summary>
        CreateDirectory = 33,
        /// <summary>
        /// ファイルのアクセス許可に失敗したことを示す。
        /// </summary>
        FileUnauthorizedAccessException = 34,
        /// <summary>
        /// ファイルのセキュリィティで引っかかったことを示す。
        /// </summary>
        FileSecurityException = 35,
        /// <summary>
        /// ファイルの絶対パスが長すぎたことを示す。
        /// </summary>
        FilePathTooLongException = 36,
        /// <summary>
        /// ファイルIOにて一般的なエラーだったことを示す。
        /// </summary>
        FileIOException = 37,
        /// <summary>
        /// WMVファイルではないファイルをWMVファイルとして扱おうとしたことを示す。
        /// </summary>
        FileNotWMV = 38,
        /// <summary>
        /// ネットワークなどの通信関係のエラーを示す。
        /// </summary>
        NetworkError = 40,
        /// <summary>
        /// メディア再生中のエラーなどを示す
        /// </summary>
        PlayError = 50,
        /// <summary>
        /// 捕捉された例外であることを示す
        /// </summary>
        CatchException = 99,
        /// <summary>
        /// パラメータの値が誤っていることを示す。
        /// </summary>
        ArgumentError = 10,
        /// <summary>
        /// 解析に必要な値が無いことを示す。
        /// </summary>
        PARSE_MISSING = 16,
        /// <summary>
        /// 解析した値が取り得ない値であることを示す。
        /// </summary>
        PARSE_MISTYPE = 29,
        /// <summary>
        /// XMLパース自体に失敗したことを示す。
        /// </summary>
        XmlParseError = XMLParseError,
        /// <summary>
        /// XMLパース時、期待するElement名がXMLファイル内に存在しなかったことを示す。
        /// </summary>
        XmlElementNothing = XMLElementNotFound,
        /// <summary>
        /// XMLのルート要素が無いことを示す。
        /// </summary>
        XmlRootNothing = 24,
        /// <summary>
        /// XMLの値が誤っていることを示す。
        /// </summary>
        XmlValueError = 25,
        /// <summary>
        /// XMLのcontent要素の解析に失敗したことを示す。
        /// </summary>
        XmlContentParseError = 26,
        MediaElement = 51,
        Media = 52,
        NotSmoothStreaming = 53,
        NotConnected = 54,
        ErrorMessage = 55,
        MessageExceptionError = 56,
        PlayInfoParseError = 57,
        WebInitParameterError = 58,
        SuccessMethodException = 59,
        RetryCountOver = 60,
        SampleSetManipulationError = 61,
        TransitionFailureOfType = 62,
        PARTS_CHECKSUM = 63,
        PMM_ERR_HTTP = 64,
        PMM_ERR_XML = 65,
        OTHER_URL_ERROR = 66,
        NETWORK_ERROR = NetworkError,
        WebAPINetworkError = NetworkError,
        XMLPARSE = XMLParseError,
        OutOfRange = ArgumentRange,
        Type = ArgumentType,
        InstanceCastError = ArgumentType,
        TypeMismatch = ArgumentType,
        TypeMismatchAssertion = ArgumentType,
        FormatError = PARSE_MISTYPE,
        Invalid = ArgumentMissMatch,
        ElementObjectNotFound = XMLElementNotFound,
        DefaultException = CatchException,
        /// <summary>
        /// WebAPIが返したエラーコードに足す基数を示す。
        /// </summary>
        WebAPIErrorStart = 1000,
        /// <summary>
        /// OpenAPIが返したエラーコードに足す基数を示す。
        /// </summary>
        OPENAPI_ERROR = 2000,
        /// <summary>
        /// 処理の1番目の段階で失敗したことを示す。
        /// </summary>
        No1 = 41,
        /// <summary>
        /// 処理の2番目の段階で失敗したことを示す。
        /// </summary>
        No2 = 42,
        /// <summary>
        /// 処理の3番目の段階で失敗したことを示す。
        /// </summary>
        No3 = 43,
        /// <summary>
        /// その他のエラーを示す。
        /// </summary>
        Other = 9999,
    }
}
