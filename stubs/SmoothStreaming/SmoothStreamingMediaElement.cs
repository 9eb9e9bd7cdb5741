// Stand-in for the IIS Smooth Streaming client's media element. A media element is a renderer: this
// one decodes and shows nothing. Plain: a source opens it (Opening, then MediaOpened and Stopped on
// the dispatcher), Play, Pause and Stop change its state, and each state change raises
// CurrentStateChanged.
using System;
using System.IO;
using System.Windows;
using System.Windows.Media;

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
        public SmoothStreamingMediaElement() { Volume = 0.5; }

        public LicenseAcquirer LicenseAcquirer { get; set; }
        public double Volume { get; set; }
        public TimeSpan Position { get; set; }
        public TimeSpan EndPosition { get; set; }
        public Duration NaturalDuration { get; set; }
        public int NaturalVideoWidth { get; set; }
        public int NaturalVideoHeight { get; set; }
        public Size RenderSize { get { return new Size(ActualWidth, ActualHeight); } }
        public bool CanPause { get { return CurrentState != SmoothStreamingMediaElementState.Closed; } }

        private int currentState;
        public int CurrentState
        {
            get { return currentState; }
            private set
            {
                if (currentState == value) return;
                currentState = value;
                if (CurrentStateChanged != null) CurrentStateChanged(this, new RoutedEventArgs { OriginalSource = this });
            }
        }

        public event RoutedEventHandler CurrentStateChanged;
        public event RoutedEventHandler MediaOpened;
        public event EventHandler<ExceptionRoutedEventArgs> MediaFailed;
        public event SizeChangedEventHandler SizeChanged;
        public event EventHandler<SmoothStreamingErrorEventArgs> SmoothStreamingErrorOccurred;
        public event EventHandler<TrackChangedEventArgs> PlaybackTrackChanged;

        private Uri source;
        public Uri Source
        {
            get { return source; }
            set { source = value; Open(value != null); }
        }

        private Uri smoothStreamingSource;
        public Uri SmoothStreamingSource
        {
            get { return smoothStreamingSource; }
            set { smoothStreamingSource = value; Open(value != null); }
        }

        public void SetSource(Stream stream) { Open(stream != null); }

        private void Open(bool hasSource)
        {
            Position = TimeSpan.Zero;
            if (!hasSource) { CurrentState = SmoothStreamingMediaElementState.Closed; return; }
            CurrentState = SmoothStreamingMediaElementState.Opening;
            Dispatcher.BeginInvoke(() =>
            {
                if (CurrentState != SmoothStreamingMediaElementState.Opening) return;
                CurrentState = SmoothStreamingMediaElementState.Stopped;
                if (MediaOpened != null) MediaOpened(this, new RoutedEventArgs { OriginalSource = this });
            });
        }

        public void Play() { if (CurrentState != SmoothStreamingMediaElementState.Closed) CurrentState = SmoothStreamingMediaElementState.Playing; }
        public void Pause() { if (CurrentState == SmoothStreamingMediaElementState.Playing) CurrentState = SmoothStreamingMediaElementState.Paused; }

        public void Stop()
        {
            if (CurrentState == SmoothStreamingMediaElementState.Closed) return;
            Position = TimeSpan.Zero;
            CurrentState = SmoothStreamingMediaElementState.Stopped;
        }
    }
}
