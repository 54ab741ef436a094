// Stand-in for SQL Server, used because SQL Server can't be had here.
// Program entry: listens on 127.0.0.1 and serves each TDS connection on its own thread.
namespace SqlServerStandin;

public static class Program
{
    public static int Main(string[] args)
    {
        int port = 14330;
        string backend = null;
        for (int i = 0; i < args.Length; i++)
        {
            switch (args[i])
            {
                case "--port": port = int.Parse(args[++i]); break;
                case "--backend": backend = args[++i]; break;
                case "--trace": Log.Trace = true; break;
                default:
                    Console.Error.WriteLine("usage: SqlServerStandin --port N --backend \"<MySqlConnector connection string>\" [--trace]");
                    return 2;
            }
        }
        if (string.IsNullOrEmpty(backend))
        {
            Console.Error.WriteLine("--backend is required");
            return 2;
        }
        System.Text.Encoding.RegisterProvider(System.Text.CodePagesEncodingProvider.Instance);
        var listener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, port);
        listener.Start();
        Log.Info($"listening on 127.0.0.1:{port}");
        int spid = 50;
        while (true)
        {
            try
            {
                var client = listener.AcceptTcpClient();
                client.NoDelay = true;
                var session = new Session(client, backend, (ushort)(Interlocked.Increment(ref spid) % 30000 + 50));
                new Thread(session.Run) { IsBackground = true, Name = "tds-" + spid }.Start();
            }
            catch (Exception ex) { Log.Info("accept: " + ex.Message); }
        }
    }
}

public static class Log
{
    public static bool Trace;
    static readonly object s_lock = new object();
    public static void Info(string s) { lock (s_lock) Console.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff ") + s); }
    public static void Debug(string s) { if (Trace) Info(s); }
}
