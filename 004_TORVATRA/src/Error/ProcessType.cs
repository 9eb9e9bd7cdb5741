namespace TORVATRA.Error
{
    /// <summary>
    /// エラーの発生した処理を示す列挙型
    /// </summary>
    public enum ProcessType : int
    {
        //0=Initialize
        InitParam = 1,
        TORVATRASettings = 2,
        CultureSettings = 3,
        LogSettings = 4,
        ByteConvertUtil = 5,
        HttpRequestUtil = 6,
        XMLUtil = 7,
        Command = 8,

        //2=Playlist
        IPlaylist = 10,
        IPlaylistItem = 11,
        IPlayInfo = 12,
        IPlayUri = 13,

        //3  Chapter
        IChapterInfo = 14,
        ChapterItem = 15,

        //7 License
        LicenseInfo = 16,

        PlayerInfo = 17,


        AbstractWebAPIModel = 20,
        GetLicenseUIDModel = 21,
        GetPurchasedPlayInfoModel = 22,
        GetPurchasedPlaylistModel = 23,
        GetSampleLicenseServerUriModel = 24,
        GetWWWEnvironment = 25,
        GetLoginUriModel = 26,
        GetPurchasedDataModel = 27,
        GetPlayerInfoModel = 28,
        GetSubtitlesModel = 29,
        AnimationModel = 30,
        LoginModel = 31,
        BitrateComboBoxModel = 32,
        ChangeDisplayModeModel = 33,
        ChapterModel = 34,
        KeyboardModel = 35,
        OpenFileModel = 36,
        PlayListButtonModel = 37,
        SeekBarModel = 38,
        SeekTimeDisplayModel = 39,
        SettingButtonModel = 40,
        VolumeModel = 41,
        MediaModel = 42,
        WebLoginUri = 43,
        ASFObject = 50,
        ASFHeaderObject = 51,
        ASFFilePropertiesObject = 52,
        ASFFileStream = 53,
        ASFExtendedContentEncryptionObject = 54,
        MediaElementManager = 60,
        TORVATRALicenseAcquirer = 61,
        GetLODLiveStageInfoModel = 70,
        MainViewModel = 80,
        PlayListViewModel = 81,
        SettingViewModel = 82,
        WelcomeViewModel = 83,
        LoginViewModel = 84,
        WebLoginViewModel = 85,
        InformationViewModel = 86,
        CaptionsPresenterViewModel = 87,
        CaptionListViewModel = 88,
        LicenseProcessSettings = 90,
        INITPARAM = InitParam,
        CreatePlaylist = IPlaylist,
        CreatePlaylistItem = IPlaylistItem,
        URINuvLodSetting = IPlayInfo,
        LocalLiveStreamingSetting = IPlayUri,
        CreateLocalPlayerInfo = PlayerInfo,
        WEBAPI_ABSTR = AbstractWebAPIModel,
        WEBAPI_LICENSE = GetLicenseUIDModel,
        WEBAPI_PLAY = GetPurchasedPlayInfoModel,
        LOGINMODEL = LoginModel,
        WEBINIT_PARAM = WebLoginUri,
        Other = 99,
    }
}
