// Stand-in for Silverlight's media and drawing types that the player uses (brushes and colours,
// shapes, storyboards, the visual tree helper, MediaElementState and the PlayReady licence
// classes). Plain: values are kept, nothing is drawn or decrypted.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Controls;

namespace System.Windows.Media
{
    public struct Color
    {
        public byte A { get; set; }
        public byte R { get; set; }
        public byte G { get; set; }
        public byte B { get; set; }
        public static Color FromArgb(byte a, byte r, byte g, byte b) { return new Color { A = a, R = r, G = g, B = b }; }
    }

    public static class Colors
    {
        public static Color Black { get { return Color.FromArgb(255, 0, 0, 0); } }
        public static Color White { get { return Color.FromArgb(255, 255, 255, 255); } }
    }

    public class FontFamily
    {
        public FontFamily(string familyName) { Source = familyName; }
        public string Source { get; private set; }
    }

    public class Brush : DependencyObject
    {
    }

    public enum MediaElementState { Closed, Opening, Buffering, Playing, Paused, Stopped, Individualizing, AcquiringLicense }

    /// <summary>The visual tree as the elements hold it: panels' children, what a control's template makes, content and borders' child.</summary>
    public static class VisualTreeHelper
    {
        private static List<DependencyObject> Children(DependencyObject reference)
        {
            List<DependencyObject> list = new List<DependencyObject>();
            Panel panel = reference as Panel;
            if (panel != null) list.AddRange(panel.Children.Cast<DependencyObject>());
            Control control = reference as Control;
            if (control != null && control.TemplateRoot != null) list.Add(control.TemplateRoot);
            UserControl user = reference as UserControl;
            if (user != null && user.Content != null) list.Add(user.Content);
            ContentControl content = reference as ContentControl;
            if (content != null && content.Content is DependencyObject) list.Add((DependencyObject)content.Content);
            Border border = reference as Border;
            if (border != null && border.Child != null) list.Add(border.Child);
            return list;
        }

        public static int GetChildrenCount(DependencyObject reference) { return Children(reference).Count; }

        public static DependencyObject GetChild(DependencyObject reference, int childIndex) { return Children(reference)[childIndex]; }

        public static DependencyObject GetRoot(DependencyObject reference)
        {
            DependencyObject root = reference;
            while (root is FrameworkElement && ((FrameworkElement)root).Parent != null) root = ((FrameworkElement)root).Parent;
            return root;
        }
    }

    /// <summary>
    /// Acquires a PlayReady licence: the runtime (a media element opening protected content) calls
    /// OnAcquireLicense with the challenge, which carries ChallengeCustomData; the answer is the
    /// licence response handed back, or the cancellation. A response grants a licence only when it
    /// holds one (a License element); a licence server's fault grants none.
    /// </summary>
    public class LicenseAcquirer
    {
        public Uri LicenseServerUriOverride { get; set; }
        public string ChallengeCustomData { get; set; }

        /// <summary>The licence response that the subclass handed back (null until then).</summary>
        public Stream LicenseResponse { get; private set; }
        public bool IsCancelled { get; private set; }

        private Action<bool> done;

        /// <summary>Asks for the licence, from the override or else from the server that the content names; done is told whether one was granted.</summary>
        public void Acquire(Uri licenseServerUri, Action<bool> done)
        {
            this.done = done;
            string challenge = "<Challenge><LA><CustomData>" + System.Security.SecurityElement.Escape(ChallengeCustomData ?? "") + "</CustomData></LA></Challenge>";
            try { OnAcquireLicense(new MemoryStream(System.Text.Encoding.UTF8.GetBytes(challenge)), LicenseServerUriOverride ?? licenseServerUri); }
            catch (Exception) { Done(false); }
        }

        private void Done(bool granted)
        {
            Action<bool> d = done;
            done = null;
            if (d != null) d(granted);
        }

        protected virtual void OnAcquireLicense(Stream licenseChallenge, Uri licenseServerUri) { }

        protected void SetLicenseResponse(Stream licenseResponse)
        {
            LicenseResponse = licenseResponse;
            string text = new StreamReader(licenseResponse).ReadToEnd();
            licenseResponse.Position = 0;
            Done(text.Contains("<License"));
        }

        public void CancelAsync() { IsCancelled = true; Done(false); }
    }

    public class MediaLicense
    {
        public bool Usable { get; internal set; }
    }

    /// <summary>This machine has no PlayReady licence store, so no licence is ever found.</summary>
    public static class LicenseManagement
    {
        public static IEnumerable<MediaLicense> SelectLicenses(Stream stream) { return new MediaLicense[0]; }
    }
}

namespace System.Windows.Media.Animation
{
    public class Storyboard : DependencyObject
    {
        public string Name { get; set; }
        public bool IsRunning { get; private set; }
        public void Begin() { IsRunning = true; }
        public void Stop() { IsRunning = false; }
    }
}

namespace System.Windows.Shapes
{
    public class Rectangle : FrameworkElement
    {
        public Media.Brush Fill { get; set; }
    }
}
