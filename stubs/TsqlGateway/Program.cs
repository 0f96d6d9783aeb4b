// Stands in for SQL Server's T-SQL front end (the server that 002 reaches through its DSNs
// "DMC For SQLServer" / "DMC For Access"): a small relay in front of PostgreSQL.
// psqlODBC connects here; every message passes through to PostgreSQL byte for byte, except the
// SQL text of Query ('Q') and Parse ('P') messages, which TsqlRewriter rewrites where PostgreSQL
// cannot parse the T-SQL form the program sends. BACKUP DATABASE is done here with pg_dump.
//   mono TsqlGateway.exe --listen 127.0.0.1:55433 --upstream 127.0.0.1:55432 [--verbose]
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace TsqlGateway
{
    internal static class Program
    {
        internal static IPEndPoint Upstream;
        internal static bool Verbose;

        private static int Main(string[] args)
        {
            IPEndPoint listen = Parse("127.0.0.1:55433");
            Upstream = Parse("127.0.0.1:55432");
            for (int i = 0; i < args.Length; i++)
            {
                switch (args[i])
                {
                    case "--listen": listen = Parse(args[++i]); break;
                    case "--upstream": Upstream = Parse(args[++i]); break;
                    case "--verbose": Verbose = true; break;
                    default: Console.Error.WriteLine("usage: TsqlGateway.exe --listen host:port --upstream host:port [--verbose]"); return 2;
                }
            }
            var listener = new TcpListener(listen);
            listener.Start();
            Console.WriteLine("TsqlGateway listening on {0}, upstream {1}", listen, Upstream);
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new Session(client).Run()) { IsBackground = true }.Start();
            }
        }

        private static IPEndPoint Parse(string s)
        {
            int i = s.LastIndexOf(':');
            return new IPEndPoint(IPAddress.Parse(s.Substring(0, i)), int.Parse(s.Substring(i + 1)));
        }

        internal static void Log(string fmt, params object[] a)
        {
            if (Verbose) lock (Console.Out) Console.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff ") + fmt, a);
        }
    }

    /// <summary>One client connection and its upstream connection.</summary>
    internal sealed class Session
    {
        private const int SslRequest = 80877103, GssEncRequest = 80877104;
        private readonly TcpClient _client;
        private NetworkStream _clientStream, _serverStream;
        private readonly object _clientWrite = new object();
        private byte _txStatus = (byte)'I';
        private string _user = "", _database = "";

        public Session(TcpClient client) { _client = client; }

        public void Run()
        {
            TcpClient server = null;
            try
            {
                _client.NoDelay = true; // each message goes out in pieces (type, length, body): no waiting for ACKs
                _clientStream = _client.GetStream();
                byte[] startup;
                while (true)
                {
                    startup = ReadStartup(_clientStream);
                    if (startup == null) return;
                    int code = BE32(startup, 4);
                    if (code != SslRequest && code != GssEncRequest) break;
                    // Declining makes the client go on unencrypted, so the client link is never
                    // encrypted here even where PostgreSQL itself would offer SSL.
                    _clientStream.WriteByte((byte)'N'); // no SSL / GSS encryption here
                }
                ReadStartupParams(startup);
                server = new TcpClient { NoDelay = true };
                server.Connect(Program.Upstream);
                _serverStream = server.GetStream();
                _serverStream.Write(startup, 0, startup.Length);
                var back = new Thread(ServerToClient) { IsBackground = true };
                back.Start();
                ClientToServer();
            }
            catch (Exception ex) when (ex is IOException || ex is SocketException || ex is ObjectDisposedException) { }
            finally
            {
                try { _client.Close(); } catch { }
                try { server?.Close(); } catch { }
            }
        }

        private void ReadStartupParams(byte[] startup)
        {
            // Int32 length, Int32 protocol, then name\0value\0 pairs.
            int p = 8;
            while (p < startup.Length - 1)
            {
                string name = CStr(startup, ref p);
                if (name.Length == 0) break;
                string value = CStr(startup, ref p);
                if (name == "user") _user = value;
                else if (name == "database") _database = value;
            }
            if (_database.Length == 0) _database = _user;
        }

        private void ClientToServer()
        {
            while (true)
            {
                int type = _clientStream.ReadByte();
                if (type < 0) return;
                byte[] len = ReadExact(_clientStream, 4);
                byte[] body = ReadExact(_clientStream, BE32(len, 0) - 4);
                if (type == 'Q')
                {
                    int p = 0;
                    // SQL text is decoded as UTF-8 whatever client_encoding the startup named, and
                    // a rewritten statement is sent on as UTF-8, where PostgreSQL would read it in
                    // the client's encoding.
                    string sql = CStr(body, ref p);
                    RewriteResult r = TsqlRewriter.Rewrite(sql, BackupHere);
                    Program.Log("Q {0}", sql);
                    if (r.Answered != null)
                    {
                        // A batch that was only BACKUP DATABASE: answered here, as the server would.
                        Program.Log("  -> answered by the gateway: {0}", r.Answered);
                        AnswerClient(r.Answered, r.Error);
                        continue;
                    }
                    if (r.Sql != sql)
                    {
                        Program.Log("  -> {0}", r.Sql);
                        body = Concat(CString(r.Sql));
                    }
                }
                else if (type == 'P')
                {
                    int p = 0;
                    string name = CStr(body, ref p);
                    string sql = CStr(body, ref p);
                    Program.Log("P {0}", sql);
                    RewriteResult r = TsqlRewriter.Rewrite(sql, BackupHere);
                    string newSql = r.Answered != null ? TsqlRewriter.NoOp(r.Error) : r.Sql;
                    if (newSql != sql)
                    {
                        Program.Log("  -> {0}", newSql);
                        byte[] rest = new byte[body.Length - p];
                        Array.Copy(body, p, rest, 0, rest.Length);
                        body = Concat(CString(name), CString(newSql), rest);
                    }
                }
                byte[] msg = new byte[5 + body.Length];
                msg[0] = (byte)type;
                PutBE32(msg, 1, body.Length + 4);
                Array.Copy(body, 0, msg, 5, body.Length);
                _serverStream.Write(msg, 0, msg.Length);
            }
        }

        private void ServerToClient()
        {
            try
            {
                while (true)
                {
                    int type = _serverStream.ReadByte();
                    if (type < 0) break;
                    byte[] len = ReadExact(_serverStream, 4);
                    byte[] body = ReadExact(_serverStream, BE32(len, 0) - 4);
                    if (type == 'Z' && body.Length == 1) _txStatus = body[0];
                    lock (_clientWrite)
                    {
                        _clientStream.WriteByte((byte)type);
                        _clientStream.Write(len, 0, 4);
                        _clientStream.Write(body, 0, body.Length);
                    }
                }
            }
            catch (Exception ex) when (ex is IOException || ex is SocketException || ex is ObjectDisposedException) { }
            try { _client.Close(); } catch { }
        }

        /// <summary>CommandComplete (or ErrorResponse) then ReadyForQuery, in the protocol's own form.</summary>
        private void AnswerClient(string tag, string error)
        {
            var ms = new MemoryStream();
            if (error == null) Msg(ms, 'C', CString(tag));
            else Msg(ms, 'E', Concat(new[] { (byte)'S' }, CString("ERROR"), new[] { (byte)'V' }, CString("ERROR"),
                                    new[] { (byte)'C' }, CString("58030"), new[] { (byte)'M' }, CString(error), new byte[] { 0 }));
            // Inside a transaction block a failure is reported as 'E', but PostgreSQL never saw
            // the statement. Its transaction stays open and later statements still run, unlike
            // after a real server-side error.
            Msg(ms, 'Z', new[] { _txStatus == (byte)'T' && error != null ? (byte)'E' : _txStatus });
            byte[] all = ms.ToArray();
            lock (_clientWrite) _clientStream.Write(all, 0, all.Length);
        }

        /// <summary>
        /// BACKUP DATABASE [db] TO DISK = N'path' (Mod_Common.vb, before the bulk changes): the
        /// database is dumped for real with pg_dump (custom format) to that file, connecting as
        /// this session's user through the local socket named by PGHOST. Returns null or an error.
        /// </summary>
        private string BackupHere(string database, string path)
        {
            // The program joins Windows-style paths; use '/' where that names an existing folder,
            // otherwise the path exactly as given (as the program's own file calls see it).
            string unix = path.Replace('\\', '/');
            string dir = Path.GetDirectoryName(unix);
            if (!string.IsNullOrEmpty(dir) && Directory.Exists(dir)) path = unix;
            var psi = new ProcessStartInfo("pg_dump")
            {
                UseShellExecute = false,
                RedirectStandardError = true,
                RedirectStandardOutput = true,
            };
            // No password or host is given. pg_dump signs in as the session's user through PGHOST,
            // with whatever password file or PGPASSWORD the gateway's environment holds, not the
            // password the client sent.
            psi.Arguments = string.Format("-p {0} -U \"{1}\" -d \"{2}\" -F c -f \"{3}\"",
                Program.Upstream.Port, _user, database.Length > 0 ? database : _database, path.Replace("\"", "\\\""));
            Program.Log("pg_dump {0}", psi.Arguments);
            try
            {
                using (Process pr = Process.Start(psi))
                {
                    string err = pr.StandardError.ReadToEnd();
                    pr.StandardOutput.ReadToEnd();
                    pr.WaitForExit();
                    // The file written is a pg_dump custom-format archive, which pg_restore reads,
                    // not a SQL Server backup that RESTORE DATABASE could load.
                    return pr.ExitCode == 0 ? null : "BACKUP DATABASE failed: " + err.Trim();
                }
            }
            catch (Exception ex)
            {
                return "BACKUP DATABASE failed: " + ex.Message;
            }
        }

        // ---- wire helpers ----
        private static byte[] ReadStartup(Stream s)
        {
            int b = s.ReadByte();
            if (b < 0) return null;
            byte[] rest = ReadExact(s, 3);
            int len = (b << 24) | (rest[0] << 16) | (rest[1] << 8) | rest[2];
            byte[] msg = new byte[len];
            msg[0] = (byte)b; Array.Copy(rest, 0, msg, 1, 3);
            byte[] body = ReadExact(s, len - 4);
            Array.Copy(body, 0, msg, 4, body.Length);
            return msg;
        }

        private static byte[] ReadExact(Stream s, int n)
        {
            byte[] buf = new byte[n];
            int got = 0;
            while (got < n)
            {
                int r = s.Read(buf, got, n - got);
                if (r <= 0) throw new IOException("connection closed");
                got += r;
            }
            return buf;
        }

        private static void Msg(Stream s, char type, byte[] body)
        {
            byte[] len = new byte[4];
            PutBE32(len, 0, body.Length + 4);
            s.WriteByte((byte)type); s.Write(len, 0, 4); s.Write(body, 0, body.Length);
        }

        private static int BE32(byte[] b, int o) => (b[o] << 24) | (b[o + 1] << 16) | (b[o + 2] << 8) | b[o + 3];
        private static void PutBE32(byte[] b, int o, int v) { b[o] = (byte)(v >> 24); b[o + 1] = (byte)(v >> 16); b[o + 2] = (byte)(v >> 8); b[o + 3] = (byte)v; }

        private static string CStr(byte[] b, ref int p)
        {
            int start = p;
            while (p < b.Length && b[p] != 0) p++;
            string s = Encoding.UTF8.GetString(b, start, p - start);
            p++;
            return s;
        }

        private static byte[] CString(string s)
        {
            byte[] t = Encoding.UTF8.GetBytes(s);
            byte[] r = new byte[t.Length + 1];
            Array.Copy(t, r, t.Length);
            return r;
        }

        private static byte[] Concat(params byte[][] parts)
        {
            var ms = new MemoryStream();
            foreach (byte[] p in parts) ms.Write(p, 0, p.Length);
            return ms.ToArray();
        }
    }
}
