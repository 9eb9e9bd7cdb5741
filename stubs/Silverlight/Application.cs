// Stand-in for Silverlight's Application plumbing (System.Windows.Application, its events, Deployment,
// Window, SilverlightHost and MessageBox). Plain: values are kept, nothing is drawn, and events are
// raised when the host (SilverlightRuntime) or the project's code causes them.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Interop;
using System.Windows.Resources;
using System.Windows.Threading;

namespace System.Windows
{
    public delegate void StartupEventHandler(object sender, StartupEventArgs e);

    public class StartupEventArgs : EventArgs
    {
        public StartupEventArgs(IDictionary<string, string> initParams) { InitParams = initParams; }
        public IDictionary<string, string> InitParams { get; private set; }
    }

    public class ApplicationUnhandledExceptionEventArgs : EventArgs
    {
        public ApplicationUnhandledExceptionEventArgs(Exception exception) { ExceptionObject = exception; }
        public Exception ExceptionObject { get; private set; }
        public bool Handled { get; set; }
    }

    public class Application
    {
        public Application()
        {
            Current = this;
            Host = new SilverlightHost();
            MainWindow = new Window();
            Resources = new ResourceDictionary();
        }

        public static Application Current { get; private set; }

        public event StartupEventHandler Startup;
        public event EventHandler Exit;
        public event EventHandler<ApplicationUnhandledExceptionEventArgs> UnhandledException;

        private UIElement rootVisual;
        /// <summary>The root element; once set, its Loaded event is queued, as the runtime does after layout.</summary>
        public UIElement RootVisual
        {
            get { return rootVisual; }
            set
            {
                rootVisual = value;
                FrameworkElement element = value as FrameworkElement;
                if (element != null) Dispatcher.Main.BeginInvoke(element.OnLoaded);
            }
        }
        public bool IsRunningOutOfBrowser { get { return SilverlightRuntime.OutOfBrowser; } }
        public SilverlightHost Host { get; private set; }
        public Window MainWindow { get; private set; }
        public ResourceDictionary Resources { get; private set; }

        internal void OnStartup(StartupEventArgs e) { if (Startup != null) Startup(this, e); }
        internal void OnExit() { if (Exit != null) Exit(this, EventArgs.Empty); }
        internal bool OnUnhandledException(Exception exception)
        {
            ApplicationUnhandledExceptionEventArgs e = new ApplicationUnhandledExceptionEventArgs(exception);
            if (UnhandledException != null) UnhandledException(this, e);
            return e.Handled;
        }

        /// <summary>A resource of an assembly, addressed as "/Assembly;component/path".</summary>
        public static StreamResourceInfo GetResourceStream(Uri uriResource)
        {
            string text = uriResource.OriginalString.TrimStart('/');
            int split = text.IndexOf(";component/", StringComparison.Ordinal);
            if (split < 0) return null;
            string name = text.Substring(0, split);
            Assembly assembly = AppDomain.CurrentDomain.GetAssemblies().FirstOrDefault(a => a.GetName().Name == name) ?? Assembly.Load(name);
            Stream stream = assembly.GetManifestResourceStream(text.Substring(split + ";component/".Length));
            return stream == null ? null : new StreamResourceInfo(stream, null);
        }

        /// <summary>Reads the component's XAML, embedded in its assembly, and builds its elements.</summary>
        public static void LoadComponent(object component, Uri resourceLocator)
        {
            StreamResourceInfo info = GetResourceStream(resourceLocator);
            if (info == null) throw new ArgumentException("No such XAML resource: " + resourceLocator);
            using (info.Stream) { XamlLoader.Load(component, info.Stream); }
        }
    }

    public class ResourceDictionary : Dictionary<object, object>
    {
    }

    public class Deployment : DependencyObject
    {
        private static readonly Deployment current = new Deployment();
        public static Deployment Current { get { return current; } }
    }

    /// <summary>The out-of-browser window. Close() ends the application.</summary>
    public class Window : DependencyObject
    {
        public double Width { get; set; }
        public double Height { get; set; }
        public bool IsClosed { get; private set; }

        public void Close()
        {
            if (IsClosed) return;
            IsClosed = true;
            if (Application.Current != null) Application.Current.OnExit();
        }
    }

    public enum MessageBoxResult { None = 0, OK = 1 }

    /// <summary>Shows nothing: the text goes to standard error and to Shown, and the answer is OK.</summary>
    public static class MessageBox
    {
        private static readonly List<string> shown = new List<string>();

        /// <summary>The texts shown so far, oldest first.</summary>
        public static IList<string> Shown { get { lock (shown) return shown.ToList(); } }

        public static MessageBoxResult Show(string messageBoxText)
        {
            Console.Error.WriteLine("MessageBox: " + messageBoxText);
            lock (shown) shown.Add(messageBoxText);
            return MessageBoxResult.OK;
        }
    }

    /// <summary>
    /// The part of the Silverlight runtime that a host plays: where the application runs and its life
    /// (startup with the page's init parameters, exit, unhandled exceptions).
    /// </summary>
    public static class SilverlightRuntime
    {
        /// <summary>True when the application runs out of the browser.</summary>
        public static bool OutOfBrowser { get; set; }

        /// <summary>The file that the user picks in an OpenFileDialog (none: the dialog is cancelled).</summary>
        public static string ChosenFile { get; set; }

        /// <summary>The address the application was loaded from.</summary>
        public static Uri Source { get; set; }

        /// <summary>Raises Startup; an exception that escapes goes to UnhandledException.</summary>
        public static void Start(Application application, IDictionary<string, string> initParams)
        {
            try { application.OnStartup(new StartupEventArgs(initParams)); }
            catch (Exception e) { if (!application.OnUnhandledException(e)) throw; }
        }

        /// <summary>Runs the dispatcher's queue until it has stayed empty for the given time, at most for the limit.</summary>
        public static void DoEvents(TimeSpan idle, TimeSpan limit)
        {
            Dispatcher.Main.Run(idle, limit, () => false);
        }

        /// <summary>Runs the dispatcher's queue until the condition holds (true) or the time limit has passed (false).</summary>
        public static bool DoEventsUntil(Func<bool> condition, TimeSpan limit)
        {
            return Dispatcher.Main.Run(limit, limit, condition);
        }
    }
}

namespace System.Windows.Interop
{
    public class SilverlightHost
    {
        public SilverlightHost() { Content = new Content(); }
        public Content Content { get; private set; }
        public Uri Source { get { return SilverlightRuntime.Source ?? new Uri("http://localhost/ClientBin/Player.xap"); } }
    }

    public class Content
    {
        public bool IsFullScreen { get; set; }
        public double ActualWidth { get; set; }
        public double ActualHeight { get; set; }
    }
}

namespace System.Windows.Resources
{
    public class StreamResourceInfo
    {
        public StreamResourceInfo(Stream stream, string contentType) { Stream = stream; }
        public Stream Stream { get; private set; }
    }
}
