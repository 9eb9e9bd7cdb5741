/*
 * Builds the local folder paths for playlists, subtitles, chapters and logs under the user's
 * Videos folder. Each path is VIDEO_PATH plus an EvteNor subfolder with a trailing separator.
 * Forward slashes are used on Mac OS X and backslashes elsewhere.
 */
using TORVATRA.Environment;
using TORVATRA.Player.Settings;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Ink;
using System.Windows.Media.Animation;

namespace TORVATRA.Player.Silverlight.EvteNor.Settings
{
    /// <summary>ローカルファイルを取得するパス設定</summary>
    public class LocalFolderPathSettings : ILocalFolderPathSettings
    {
        private static readonly string VIDEO_PATH = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyVideos);
        /// <summary>
        /// Both values are read once when the type is first used, so every property returns a path
        /// built from the same folder and platform check.
        /// </summary>
        private static readonly bool isMac = System.Environment.OSVersion.Platform == PlatformID.MacOSX;

        /// <summary>プレイリストパス</summary>
        public string Playlist
        {
            get
            {
                return VIDEO_PATH + (isMac ? "/EvteNor/playlist/" : @"\EvteNor\playlist\");
            }
        }


        /// <summary>Subtitleリートパス</summary>
        public string Subtitle
        {
            get
            {
                return VIDEO_PATH + (isMac ? "/EvteNor/subtitle/" : @"\EvteNor\subtitle\");
            }
        }

        /// <summary>Chapterパス</summary>
        public string Chapter
        {
            get
            {
                return VIDEO_PATH + (isMac ? "/EvteNor/chapter/" : @"\EvteNor\chapter\");
            }
        }


        /// <summary>Logファイルパス</summary>
        public string Log
        {
            get
            {
                return VIDEO_PATH + (isMac ? "/EvteNor/log/" : @"\EvteNor\log\");
            }
        }
    }
}
