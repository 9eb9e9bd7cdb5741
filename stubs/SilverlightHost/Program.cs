// A short host example in place of the Silverlight runtime's part: it loads a player application's
// assembly, creates its App, raises Startup with the init parameters given on the command line, in
// the browser or out of the browser as asked, runs the dispatcher until it is idle, and reports the
// RootVisual's type and its DataContext's type.
//
//   SilverlightHost.exe <application assembly> [--oob] [Name=Value ...]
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
            Console.Error.WriteLine("usage: SilverlightHost <application assembly> [--oob] [Name=Value ...]");
            return 2;
        }

        SilverlightRuntime.OutOfBrowser = args.Contains("--oob");
        Dictionary<string, string> initParams = args.Skip(1).Where(a => a.Contains("="))
            .ToDictionary(a => a.Substring(0, a.IndexOf('=')), a => a.Substring(a.IndexOf('=') + 1));

        Assembly assembly = Assembly.LoadFrom(args[0]);
        Type appType = assembly.GetTypes().First(t => typeof(Application).IsAssignableFrom(t) && !t.IsAbstract);
        Application app = (Application)Activator.CreateInstance(appType);
        SilverlightRuntime.Start(app, initParams);
        SilverlightRuntime.DoEvents(TimeSpan.FromSeconds(2));

        object root = app.RootVisual;
        FrameworkElement element = root as FrameworkElement;
        object dataContext = element == null ? null : element.DataContext;
        Console.WriteLine("RootVisual: " + (root == null ? "none" : root.GetType().FullName));
        Console.WriteLine("DataContext: " + (dataContext == null ? "none" : dataContext.GetType().FullName));
        return root == null ? 1 : 0;
    }
}
