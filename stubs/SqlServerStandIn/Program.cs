// Stand-in for SQL Server serving the specification database (SqlClient with AttachDbFilename):
// listens on 127.0.0.1 and speaks TDS to System.Data.SqlClient; the database file the client
// attaches is an SQLite database (Microsoft.Data.Sqlite), built from the schema script when empty.
//
//   mono SqlServerStandIn.exe [--port 14330] [--init SpecificationDB.sql] [--create file.mdf]...
//                             [--data-dir DIR] [--verbose]
//
//   --port      TCP port on 127.0.0.1 (default 14330; a bare number also sets it)
//   --init      T-SQL script that makes the schema of a database that is missing or has no table
//   --create    make this database file (and its _log.ldf) from the --init script at start-up
//   --data-dir  folder for relative file names and for Initial Catalog without AttachDbFilename
//   --verbose   log each request and each SQLite statement to standard error
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SqlServerStandIn
{
    sealed class Options
    {
        public int Port = 14330;
        public string InitScript;
        public string DataDir = Environment.CurrentDirectory;
        public bool Verbose;
        public List<string> Create = new List<string>();
    }

    static class Program
    {
        static int Main(string[] args)
        {
            var o = new Options();
            for (int i = 0; i < args.Length; i++)
            {
                string a = args[i];
                string Next() => i + 1 < args.Length ? args[++i] : throw new ArgumentException("missing value after " + a);
                switch (a)
                {
                    case "--port": o.Port = int.Parse(Next()); break;
                    case "--init": o.InitScript = System.IO.Path.GetFullPath(Next()); break;
                    case "--create": o.Create.Add(Next()); break;
                    case "--data-dir": o.DataDir = System.IO.Path.GetFullPath(Next()); break;
                    case "--verbose": o.Verbose = true; break;
                    default:
                        if (int.TryParse(a, out int port)) { o.Port = port; break; }
                        Console.Error.WriteLine("usage: SqlServerStandIn [--port N] [--init script.sql] [--create file.mdf]... [--data-dir DIR] [--verbose]");
                        return 2;
                }
            }
            Database.Verbose = o.Verbose;
            foreach (var file in o.Create)
            {
                try { Database.Attach(file, o.DataDir, o.InitScript).Dispose(); }
                catch (SqlError e) { Console.Error.WriteLine("cannot create " + file + ": " + e.Message); return 1; }
                Console.Error.WriteLine("database ready: " + file);
            }
            var listener = new TcpListener(IPAddress.Loopback, o.Port);
            listener.Start();
            Console.Error.WriteLine("SqlServerStandIn listening on 127.0.0.1," + o.Port);
            while (true)
            {
                var client = listener.AcceptTcpClient();
                client.NoDelay = true;
                var session = new TdsSession(client, o);
                new Thread(session.Run) { IsBackground = true }.Start();
            }
        }
    }
}
