/*
 * Builds the installed player's folder paths for playlists, subtitles, chapters and logs under the
 * user's Videos folder in an EvteNor subfolder. Each path ends with a separator, which is a
 * forward slash on Mac and a backslash elsewhere.
 */
using System;
using System.Windows;

using TORVATRA.Log;
using TORVATRA.Player.Settings;

namespace TORVATRA.Player.Silverlight.EvteNor.Settings
{
    public class LocalFolderPathSettings : ILocalFolderPathSettings
    {
        /// <summary>
        /// Both values are read once, when the class is first used, and are shared by all
        /// instances.
        /// </summary>
        private static readonly string VIDEO_PATH = System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyVideos);
        private static readonly bool isMac = System.Environment.OSVersion.Platform == PlatformID.MacOSX;

        /// <summary>
        /// On Windows this gives the Videos path followed by \EvteNor\playlist\.
        /// </summary>
        public string Playlist { get { return VIDEO_PATH + (isMac ? "/EvteNor/playlist/" : "\\EvteNor\\playlist\\"); } }
        public string Subtitle { get { return VIDEO_PATH + (isMac ? "/EvteNor/subtitle/" : "\\EvteNor\\subtitle\\"); } }
        public string Chapter { get { return VIDEO_PATH + (isMac ? "/EvteNor/chapter/" : "\\EvteNor\\chapter\\"); } }
        public string Log { get { return VIDEO_PATH + (isMac ? "/EvteNor/log/" : "\\EvteNor\\log\\"); } }


    }
}
