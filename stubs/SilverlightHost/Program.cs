// A short host example in place of the Silverlight runtime's part: it loads a player application's
// assembly, creates its App, raises Startup with the init parameters given on the command line, in
// the browser or out of the browser as asked, from the page's address given with --source (what
// Application.Host.Source answers, with its query), runs the dispatcher until it is idle (at most ten
// seconds: a playing video keeps it busy), and reports the RootVisual's type, its DataContext's type
// (or that of the view it holds) and the DataContext's Title (what the player shows as playing).
//
//   SilverlightHost.exe <application assembly> [--oob] [--source=<address>] [Name=Value ...]
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows;

public static class Program
{
    public static int Main(string[] args)
    {
        if (args.Length == 0)
        {
            Console.Error.WriteLine("usage: SilverlightHost <application assembly> [--oob] [--source=<address>] [Name=Value ...]");
            return 2;
        }

        SilverlightRuntime.OutOfBrowser = args.Contains("--oob");
        string source = args.FirstOrDefault(a => a.StartsWith("--source=", StringComparison.Ordinal));
        if (source != null) SilverlightRuntime.Source = new Uri(source.Substring("--source=".Length));
        Dictionary<string, string> initParams = args.Skip(1).Where(a => a.Contains("=") && !a.StartsWith("--", StringComparison.Ordinal))
            .ToDictionary(a => a.Substring(0, a.IndexOf('=')), a => a.Substring(a.IndexOf('=') + 1));

        Assembly assembly = Assembly.LoadFrom(args[0]);
        // The application's other assemblies (its package) are found beside it.
        AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
        {
            string path = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(assembly.Location), new AssemblyName(e.Name).Name + ".dll");
            return System.IO.File.Exists(path) ? Assembly.LoadFrom(path) : null;
        };
        Type appType = assembly.GetTypes().First(t => typeof(Application).IsAssignableFrom(t) && !t.IsAbstract);
        Application app = (Application)Activator.CreateInstance(appType);
        SilverlightRuntime.Start(app, initParams);
        SilverlightRuntime.DoEvents(TimeSpan.FromSeconds(2), TimeSpan.FromSeconds(10));

        object root = app.RootVisual;
        FrameworkElement element = root as FrameworkElement;
        object dataContext = element == null ? null : element.DataContext;
        System.Windows.Controls.Panel layout = element == null ? null : element.FindName("LayoutRoot") as System.Windows.Controls.Panel;
        if (dataContext == null && layout != null)
        {
            // A screen that holds a view (RenmeVo's Main holds its LOD viewer): that view's DataContext.
            dataContext = layout.Children.OfType<FrameworkElement>().Select(c => c.DataContext).FirstOrDefault(c => c != null);
        }
        Console.WriteLine("RootVisual: " + (root == null ? "none" : root.GetType().FullName));
        Console.WriteLine("DataContext: " + (dataContext == null ? "none" : dataContext.GetType().FullName));
        PropertyInfo title = dataContext == null ? null : dataContext.GetType().GetProperty("Title");
        if (title != null) Console.WriteLine("Title: " + title.GetValue(dataContext, null));
        return root == null ? 1 : 0;
    }
}
