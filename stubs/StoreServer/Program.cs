// Starts the store's stand-in on a port of this machine, on the catalogue of a data folder.
//
//   StoreServer.exe <data folder> [port]
using System;
using System.Threading;

public static class Program
{
    public static int Main(string[] args)
    {
        if (args.Length == 0)
        {
            Console.Error.WriteLine("usage: StoreServer <data folder> [port]");
            return 2;
        }
        StoreServer.Store store = new StoreServer.Store(args[0]);
        int port = store.Start(args.Length > 1 ? int.Parse(args[1]) : 0);
        Console.WriteLine("StoreServer: listening on 127.0.0.1:" + port);
        Thread.Sleep(Timeout.Infinite);
        return 0;
    }
}
