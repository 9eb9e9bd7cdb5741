// Stand-in for the IIS Smooth Streaming client's media element. A media element is a renderer: this
// one decodes and shows nothing. Plain: a source opens it (Opening, then, on the dispatcher,
// MediaOpened and Stopped) with the duration that the source declares: an ASF (.wmv) header's play
// duration, or a Smooth Streaming manifest's Duration. Protected content (a manifest with
// Protection, an ASF file with a content encryption object) first asks its LicenseAcquirer for a
// licence, from the server that a manifest's PlayReady header names (none for an ASF file), and fails without one. A source that cannot be read raises MediaFailed. Play, Pause and Stop change its state, and each state change raises
// CurrentStateChanged; while it plays, its position follows the clock, and at the end it pauses
// and raises MediaEnded. A manifest's best video track is the one it plays (PlaybackTrackChanged).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Windows;
using System.Windows.Media;
using System.Xml.Linq;

namespace Microsoft.Web.Media.SmoothStreaming
{
    /// <summary>The element's states, as the numbers that CurrentState gives.</summary>
    public static class SmoothStreamingMediaElementState
    {
        public const int Closed = 0;
        public const int Opening = 1;
        public const int Buffering = 2;
        public const int Playing = 3;
        public const int Paused = 4;
        public const int Stopped = 5;
        public const int Individualizing = 6;
        public const int AcquiringLicense = 7;
    }

    public class SmoothStreamingErrorEventArgs : EventArgs
    {
        public SmoothStreamingErrorEventArgs(int errorCode, string errorMessage) { ErrorCode = errorCode; ErrorMessage = errorMessage; }
        public int ErrorCode { get; private set; }
        public string ErrorMessage { get; private set; }
    }

    public class TrackInfo
    {
        public ulong Bitrate { get; set; }
    }

    public class TrackChangedEventArgs : EventArgs
    {
        public TrackChangedEventArgs(TrackInfo newTrack) { NewTrack = newTrack; }
        public TrackInfo NewTrack { get; private set; }
    }

    public class SmoothStreamingMediaElement : FrameworkElement
    {
        private static readonly Guid AsfHeader = new Guid("75B22630-668E-11CF-A6D9-00AA0062CE6C");
        private static readonly Guid AsfFileProperties = new Guid("8CABDCA1-A947-11CF-8EE4-00C00C205365");
        private static readonly Guid AsfContentEncryption = new Guid("298AE614-2622-4C17-B935-DAE07EE9289C");

        public SmoothStreamingMediaElement() { Volume = 0.5; }

        public LicenseAcquirer LicenseAcquirer { get; set; }
        public double Volume { get; set; }
        public TimeSpan EndPosition { get; set; }
        public Duration NaturalDuration { get; set; }
        public int NaturalVideoWidth { get; set; }
        public int NaturalVideoHeight { get; set; }
        public Size RenderSize { get { return new Size(ActualWidth, ActualHeight); } }
        public bool CanPause { get { return CurrentState != SmoothStreamingMediaElementState.Closed; } }

        private TimeSpan position;
        private DateTime playedFrom;
        private Timer endTimer;
        private int opening;
        private TrackInfo track;

        /// <summary>The play position: while playing, it follows the clock up to the duration.</summary>
        public TimeSpan Position
        {
            get
            {
                if (CurrentState != SmoothStreamingMediaElementState.Playing) return position;
                TimeSpan now = position + (DateTime.UtcNow - playedFrom);
                return NaturalDuration.HasTimeSpan && now > NaturalDuration.TimeSpan ? NaturalDuration.TimeSpan : now;
            }
            set
            {
                position = value < TimeSpan.Zero ? TimeSpan.Zero : NaturalDuration.HasTimeSpan && value > NaturalDuration.TimeSpan ? NaturalDuration.TimeSpan : value;
                playedFrom = DateTime.UtcNow;
                ScheduleEnd();
            }
        }

        private int currentState;
        public int CurrentState
        {
            get { return currentState; }
            private set
            {
                if (currentState == value) return;
                if (currentState == SmoothStreamingMediaElementState.Playing) position = Position;
                if (value == SmoothStreamingMediaElementState.Playing) playedFrom = DateTime.UtcNow;
                currentState = value;
                ScheduleEnd();
                if (CurrentStateChanged != null) CurrentStateChanged(this, new RoutedEventArgs { OriginalSource = this });
            }
        }

        public event RoutedEventHandler CurrentStateChanged;
        public event RoutedEventHandler MediaOpened;
        public event RoutedEventHandler MediaEnded;
        public event EventHandler<ExceptionRoutedEventArgs> MediaFailed;
        public event SizeChangedEventHandler SizeChanged;
        public event EventHandler<SmoothStreamingErrorEventArgs> SmoothStreamingErrorOccurred;
        public event EventHandler<TrackChangedEventArgs> PlaybackTrackChanged;

        private Uri source;
        public Uri Source
        {
            get { return source; }
            set { source = value; OpenUri(value); }
        }

        private Uri smoothStreamingSource;
        public Uri SmoothStreamingSource
        {
            get { return smoothStreamingSource; }
            set { smoothStreamingSource = value; OpenUri(value); }
        }

        /// <summary>Opens a local stream; what it declares is read on the dispatcher, as the runtime reads it after the call.</summary>
        public void SetSource(Stream stream)
        {
            int ticket = BeginOpen(stream != null);
            if (stream != null) Dispatcher.BeginInvoke(() => Open(ticket, stream));
        }

        private void OpenUri(Uri uri)
        {
            int ticket = BeginOpen(uri != null);
            if (uri == null) return;
            ThreadPool.QueueUserWorkItem(o =>
            {
                byte[] data = null;
                Exception error = null;
                try { using (WebClient client = new WebClient()) { data = client.DownloadData(uri); } }
                catch (Exception e) { error = e; }
                Dispatcher.BeginInvoke(() =>
                {
                    if (ticket != opening) return;
                    if (error != null) Failed(new Exception("4001 AG_E_NETWORK_ERROR", error));
                    else Open(ticket, new MemoryStream(data));
                });
            });
        }

        private void Open(int ticket, Stream stream)
        {
            if (ticket != opening) return;
            bool isProtected;
            Uri licenseServerUri;
            try { isProtected = IsProtected(stream, out licenseServerUri); }
            catch (Exception e) { Failed(new Exception("3001 AG_E_INVALID_FILE_FORMAT", e)); return; }
            if (isProtected) AcquireLicense(ticket, licenseServerUri, () => ReadDuration(stream));
            else Opened(ticket, () => ReadDuration(stream));
        }

        /// <summary>
        /// Whether the content is protected: a manifest with Protection, or an ASF header with a content encryption
        /// object; and the licence server that a manifest's PlayReady header names (none for an ASF file: WMDRM names
        /// none to the acquirer).
        /// </summary>
        private static bool IsProtected(Stream stream, out Uri licenseServerUri)
        {
            licenseServerUri = null;
            Dictionary<Guid, byte[]> asf = AsfObjects(stream);
            if (asf != null) return asf.ContainsKey(AsfContentEncryption);
            long start = stream.Position;
            try
            {
                XElement protection = XElement.Load(stream).Element("Protection");
                if (protection == null) return false;
                licenseServerUri = LicenseServerOf(protection.Element("ProtectionHeader"));
                return true;
            }
            finally { stream.Position = start; }
        }

        /// <summary>The objects of an ASF header, by their GUID (null for a source that is not ASF).</summary>
        private static Dictionary<Guid, byte[]> AsfObjects(Stream stream)
        {
            long start = stream.Position;
            try
            {
                BinaryReader reader = new BinaryReader(stream);
                byte[] head = reader.ReadBytes(16);
                if (head.Length < 16 || new Guid(head) != AsfHeader) return null;
                reader.ReadUInt64();
                uint count = reader.ReadUInt32();
                reader.ReadBytes(2);
                Dictionary<Guid, byte[]> objects = new Dictionary<Guid, byte[]>();
                for (uint i = 0; i < count; i++)
                {
                    Guid guid = new Guid(reader.ReadBytes(16));
                    objects[guid] = reader.ReadBytes((int)reader.ReadUInt64() - 24);
                }
                return objects;
            }
            finally { stream.Position = start; }
        }

        /// <summary>
        /// The licence server that a PlayReady header names: the LA_URL of the WRM header in its PlayReady object
        /// (length, record count, then the record's type, length and UTF-16 text). Null for a header that names none.
        /// </summary>
        private static Uri LicenseServerOf(XElement header)
        {
            if (header == null) return null;
            try
            {
                byte[] pro = Convert.FromBase64String(header.Value.Trim());
                string wrm = Encoding.Unicode.GetString(pro, 10, BitConverter.ToUInt16(pro, 8));
                XElement url = XElement.Parse(wrm).Descendants().FirstOrDefault(e => e.Name.LocalName == "LA_URL");
                return url == null ? null : new Uri(url.Value.Trim());
            }
            catch (Exception) { return null; }
        }

        /// <summary>Protected content opens once its licence acquirer has a licence; without one it fails.</summary>
        private void AcquireLicense(int ticket, Uri licenseServerUri, Func<TimeSpan> read)
        {
            CurrentState = SmoothStreamingMediaElementState.AcquiringLicense;
            if (LicenseAcquirer == null) { Failed(new Exception("6001 AG_E_LICENSE_ACQUISITION_FAILED")); return; }
            LicenseAcquirer.Acquire(licenseServerUri, granted => Dispatcher.BeginInvoke(() =>
            {
                if (ticket != opening) return;
                if (!granted) { Failed(new Exception("6001 AG_E_LICENSE_ACQUISITION_FAILED")); return; }
                CurrentState = SmoothStreamingMediaElementState.Opening;
                Opened(ticket, read);
            }));
        }

        private int BeginOpen(bool hasSource)
        {
            position = TimeSpan.Zero;
            NaturalDuration = new Duration();
            track = null;
            CurrentState = hasSource ? SmoothStreamingMediaElementState.Opening : SmoothStreamingMediaElementState.Closed;
            return ++opening;
        }

        private void Opened(int ticket, Func<TimeSpan> read)
        {
            if (ticket != opening || CurrentState != SmoothStreamingMediaElementState.Opening) return;
            try { NaturalDuration = new Duration(read()); }
            catch (Exception e) { Failed(new Exception("3001 AG_E_INVALID_FILE_FORMAT", e)); return; }
            CurrentState = SmoothStreamingMediaElementState.Stopped;
            if (MediaOpened != null) MediaOpened(this, new RoutedEventArgs { OriginalSource = this });
            if (track != null && PlaybackTrackChanged != null) PlaybackTrackChanged(this, new TrackChangedEventArgs(track));
        }

        private void Failed(Exception e)
        {
            CurrentState = SmoothStreamingMediaElementState.Closed;
            if (MediaFailed != null) MediaFailed(this, new ExceptionRoutedEventArgs(e) { OriginalSource = this });
        }

        /// <summary>The duration that the source declares: a Smooth Streaming manifest's, or an ASF header's play duration less its preroll.</summary>
        private TimeSpan ReadDuration(Stream stream)
        {
            Dictionary<Guid, byte[]> asf = AsfObjects(stream);
            if (asf != null)
            {
                byte[] data;
                if (!asf.TryGetValue(AsfFileProperties, out data)) throw new InvalidDataException("ASF header without file properties");
                return TimeSpan.FromTicks(BitConverter.ToInt64(data, 40)) - TimeSpan.FromMilliseconds(BitConverter.ToInt64(data, 56));
            }
            XElement manifest = XElement.Load(stream);
            long scale = (long?)manifest.Attribute("TimeScale") ?? TimeSpan.TicksPerSecond;
            // Smooth Streaming's choice here: the best video track that the manifest offers.
            var video = manifest.Elements("StreamIndex").Where(s => (string)s.Attribute("Type") == "video").SelectMany(s => s.Elements("QualityLevel"))
                .OrderByDescending(q => (ulong?)q.Attribute("Bitrate") ?? 0).FirstOrDefault();
            if (video != null)
            {
                NaturalVideoWidth = (int?)video.Attribute("MaxWidth") ?? 0;
                NaturalVideoHeight = (int?)video.Attribute("MaxHeight") ?? 0;
                track = new TrackInfo { Bitrate = (ulong?)video.Attribute("Bitrate") ?? 0 };
            }
            return TimeSpan.FromTicks((long)manifest.Attribute("Duration") * TimeSpan.TicksPerSecond / scale);
        }

        private void ScheduleEnd()
        {
            if (endTimer != null) { endTimer.Dispose(); endTimer = null; }
            if (CurrentState != SmoothStreamingMediaElementState.Playing || !NaturalDuration.HasTimeSpan) return;
            TimeSpan left = NaturalDuration.TimeSpan - Position;
            endTimer = new Timer(o => Dispatcher.BeginInvoke(() =>
            {
                if (CurrentState != SmoothStreamingMediaElementState.Playing || Position < NaturalDuration.TimeSpan) return;
                CurrentState = SmoothStreamingMediaElementState.Paused;
                if (MediaEnded != null) MediaEnded(this, new RoutedEventArgs { OriginalSource = this });
            }), null, Math.Max(0, (long)left.TotalMilliseconds) + 1, Timeout.Infinite);
        }

        public void Play() { if (CurrentState != SmoothStreamingMediaElementState.Closed && CurrentState != SmoothStreamingMediaElementState.Opening) CurrentState = SmoothStreamingMediaElementState.Playing; }
        public void Pause() { if (CurrentState == SmoothStreamingMediaElementState.Playing) CurrentState = SmoothStreamingMediaElementState.Paused; }

        public void Stop()
        {
            if (CurrentState == SmoothStreamingMediaElementState.Closed) return;
            position = TimeSpan.Zero;
            CurrentState = SmoothStreamingMediaElementState.Stopped;
        }
    }
}
