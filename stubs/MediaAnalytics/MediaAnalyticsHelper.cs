// Stand-in for the media analytics plug-in's helper, an analytics service that can't be had here.
// Plain: it loads no plug-in and sends nothing; it keeps what the player asked of it, in order, as
// text ("LoadMediaAnalytics <plug-in> <configuration>", "AssignMediaElement <session>",
// "SetData <name>=<value>"), in Calls.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace org.OpenVideoPlayer
{
    public static class MediaAnalyticsHelper
    {
        private static readonly List<string> calls = new List<string>();

        /// <summary>What the player asked of the analytics, oldest first.</summary>
        public static IList<string> Calls { get { lock (calls) return calls.ToList(); } }

        private static void Record(string call) { lock (calls) calls.Add(call); }

        public static void LoadMediaAnalytics(Uri plugin, Uri configuration) { Record("LoadMediaAnalytics " + plugin + " " + configuration); }

        public static void AssignMediaElement(FrameworkElement mediaElement, bool isLive, bool startSession, string sessionName) { Record("AssignMediaElement " + sessionName); }

        public static void SetData(string name, string value) { Record("SetData " + name + "=" + value); }
    }
}
