// Stand-in for Microsoft SQL Server: the server process - command line, catalogs (one SQLite file each,
// names without regard to case), --init scripts of GO-separated batches (as sqlcmd runs them), TCP listener.
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

public class Server
{
    public string DataDir, User, Password;
    public bool Log = Environment.GetEnvironmentVariable("SQLSTANDIN_LOG") == "1";
    public int SpidCounter = 50;
    public long TranCounter;
    /// <summary>Per catalog, the session whose open transaction has written to it and so holds SQLite's one write lock.</summary>
    public readonly System.Collections.Concurrent.ConcurrentDictionary<string, Session> Writers = new(StringComparer.OrdinalIgnoreCase);
    readonly Dictionary<string, string> catalogs = new(StringComparer.OrdinalIgnoreCase);

    public string CatalogPath(string catalog)
    {
        lock (catalogs)
        {
            if (catalogs.TryGetValue(catalog, out var p)) return p;
            foreach (var f in Directory.GetFiles(DataDir, "*.db"))
                if (Path.GetFileNameWithoutExtension(f).Equals(catalog, StringComparison.OrdinalIgnoreCase)) return catalogs[catalog] = f;
            var safe = new StringBuilder();
            foreach (char c in catalog) safe.Append(Path.GetInvalidFileNameChars().Contains(c) ? '_' : c);
            return catalogs[catalog] = Path.Combine(DataDir, safe + ".db");
        }
    }

    /// <summary>Runs a .sql file into a catalog, batch by batch at GO lines, reporting failed batches.</summary>
    public int RunScript(string catalog, string file)
    {
        var text = File.ReadAllText(file);
        // The repeat count after GO is matched but each batch still runs once, whereas sqlcmd runs
        // a batch as many times as that count.
        var batches = Regex.Split(text, @"^[ \t]*GO[ \t]*(?:\d+)?[ \t]*;?[ \t]*\r?$", RegexOptions.Multiline | RegexOptions.IgnoreCase);
        int errors = 0, n = 0;
        using var s = new Session(this, catalog);
        foreach (var b in batches)
        {
            n++;
            if (b.Trim().Length == 0) continue;
            try { s.RunBatch(b, null, new NullOutput()); }
            catch (SqlError e) { errors++; Console.Error.WriteLine($"init {file} batch {n}: Msg {e.Number}: {e.Message}"); }
            catch (Exception e) { errors++; Console.Error.WriteLine($"init {file} batch {n}: {e.Message}"); }
        }
        while (s.TranCount > 0) s.CommitTran(false);
        // Transactions a script leaves open have been committed before this point, whereas SQL
        // Server rolls back a transaction still open when its session ends.
        return errors;
    }

    class NullOutput : IOutput
    {
        public void Result(List<Col> cols, List<object[]> rows, bool browse) { }
        public void Done(long? count, ushort curCmd) { }
        public void Database(string n, string o) { }
    }

    public static int Main(string[] args)
    {
        var srv = new Server(); int port = 1433; var inits = new List<(string, string)>();
        for (int i = 0; i < args.Length; i++)
        {
            string a = args[i], v = i + 1 < args.Length ? args[i + 1] : null;
            switch (a)
            {
                case "--port": port = int.Parse(v); i++; break;
                case "--data": srv.DataDir = v; i++; break;
                case "--user": srv.User = v; i++; break;
                case "--password": srv.Password = v; i++; break;
                case "--log": srv.Log = true; break;
                case "--init":
                {
                    int eq = v?.IndexOf('=') ?? -1;
                    if (eq <= 0) { Console.Error.WriteLine("--init expects <Catalog>=<file.sql>"); return 2; }
                    inits.Add((v.Substring(0, eq), v.Substring(eq + 1))); i++; break;
                }
                default: Console.Error.WriteLine("unknown argument " + a); return 2;
            }
        }
        if (srv.DataDir == null || srv.User == null || srv.Password == null)
        {
            Console.Error.WriteLine("usage: SqlServer --port <port> --data <dir> --user <u> --password <p> [--init <Catalog>=<file.sql>]...");
            return 2;
        }
        Directory.CreateDirectory(srv.DataDir);
        SQLitePCL.Batteries_V2.Init();
        foreach (var (cat, file) in inits)
        {
            int e = srv.RunScript(cat, file);
            Console.Error.WriteLine($"init {cat} from {file}: {(e == 0 ? "ok" : e + " failed batch(es)")}");
        }
        // This stub listens only on the loopback address, whereas SQL Server listens on the
        // addresses its configuration names.
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"listening on 127.0.0.1:{port}");
        Console.Out.Flush();
        while (true)
        {
            var sock = listener.AcceptSocket();
            sock.NoDelay = true;
            new Thread(() => new TdsConnection(sock, srv).Run()) { IsBackground = true }.Start();
        }
    }
}
