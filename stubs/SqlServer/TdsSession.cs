// Stand-in for SQL Server (not the real product): one client connection speaking TDS 7.4 —
// pre-login (TLS inside TDS when the client demands it), login, SQL batches, RPC sp_executesql,
// transaction manager requests, bulk load, attention, pooled-connection reset and MARS (SMP).
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Authentication;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;

namespace SqlServerStandIn;

public sealed class TdsSession
{
    const byte PktBatch = 0x01, PktRpc = 0x03, PktBulkLoad = 0x07, PktReply = 0x04, PktAttention = 0x06, PktTm = 0x0E, PktLogin7 = 0x10, PktPrelogin = 0x12;

    readonly TcpClient _client;
    readonly DataFolder _data;
    readonly string _user, _password;
    Stream _stream;
    int _packetSize = 4096;
    Engine _engine;

    static readonly Lazy<X509Certificate2> Certificate = new(() =>
    {
        using var rsa = RSA.Create(2048);
        var req = new CertificateRequest("CN=localhost", rsa, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1);
        using var cert = req.CreateSelfSigned(DateTimeOffset.Now.AddDays(-1), DateTimeOffset.Now.AddYears(5));
        return X509CertificateLoader.LoadPkcs12(cert.Export(X509ContentType.Pfx), null);
    });

    public TdsSession(TcpClient client, DataFolder data, string user, string password)
    {
        _client = client; _data = data; _user = user; _password = password;
        _stream = client.GetStream();
    }

    public void Run()
    {
        try
        {
            while (true)
            {
                var (type, msg, status) = ReadMessage(_stream);
                if (msg == null) break;
                if (type == PktPrelogin) { Prelogin(msg); continue; }
                var (reply, close) = Handle(type, msg, status);
                WritePackets(_stream, PktReply, reply.ToArray(), _packetSize);
                if (close) break;
                if (type == PktLogin7 && _mars) { MarsLoop(); break; } // after the login, MARS clients speak SMP
            }
        }
        catch (Exception ex) when (ex is IOException or SocketException or ObjectDisposedException or EndOfStreamException) { }
        catch (Exception ex) { Console.Error.WriteLine("session ended: " + ex); }
        finally { _engine?.Dispose(); _client.Close(); }
    }

    /// <summary>One request message and its reply; close is set when the connection ends after it (failed login).</summary>
    (TdsWriter Reply, bool Close) Handle(byte type, byte[] msg, byte status)
    {
        if ((status & 0x18) != 0 && _engine != null) _engine.Reset(_loginDatabase); // a pooled connection is used again
        switch (type)
        {
            case PktLogin7: var login = Login(msg); return (login, _engine == null);
            case PktBatch: return (_engine.ExecuteBatch(Encoding.Unicode.GetString(msg, SkipAllHeaders(msg), msg.Length - SkipAllHeaders(msg)), null, false), false);
            case PktRpc: return (Rpc(msg), false);
            case PktBulkLoad: return (_engine.BulkLoad(msg), false);
            case PktTm: return (TransactionRequest(msg), false);
            case PktAttention: var w = new TdsWriter(); w.Done(0x20, 0, 0, TdsWriter.TokDone); return (w, false);
            default: throw new InvalidDataException("unknown TDS packet type " + type);
        }
    }

    // ---- MARS: TDS messages of several logical sessions multiplexed with SMP headers ------------

    bool _mars;
    string _loginDatabase;

    sealed class SmpSession
    {
        public uint SeqOut, SeqIn;
        public readonly MemoryStream Pending = new();
    }

    void MarsLoop()
    {
        const byte Syn = 0x01, Ack = 0x02, Fin = 0x04, Data = 0x08;
        var sessions = new Dictionary<ushort, SmpSession>();
        var header = new byte[16];
        void Frame(ushort sid, byte flags, SmpSession ss, byte[] payload)
        {
            var f = new byte[16 + payload.Length];
            f[0] = 0x53; f[1] = flags;
            BitConverter.TryWriteBytes(f.AsSpan(2), sid);
            BitConverter.TryWriteBytes(f.AsSpan(4), (uint)f.Length);
            BitConverter.TryWriteBytes(f.AsSpan(8), ss.SeqOut);
            BitConverter.TryWriteBytes(f.AsSpan(12), ss.SeqIn + 4); // the client may send 4 packets ahead
            payload.CopyTo(f, 16);
            _stream.Write(f);
        }
        while (ReadExact(_stream, header, 16))
        {
            if (header[0] != 0x53) throw new InvalidDataException("SMP header expected");
            ushort sid = BitConverter.ToUInt16(header, 2);
            var payload = new byte[BitConverter.ToUInt32(header, 4) - 16];
            if (!ReadExact(_stream, payload, payload.Length)) return;
            if (!sessions.TryGetValue(sid, out var ss)) sessions[sid] = ss = new SmpSession();
            byte flags = header[1];
            if ((flags & Fin) != 0) { Frame(sid, Fin, ss, Array.Empty<byte>()); _stream.Flush(); sessions.Remove(sid); continue; }
            if ((flags & Data) == 0) continue; // SYN opens, ACK only moves the client's window
            ss.SeqIn = BitConverter.ToUInt32(header, 8);
            ss.Pending.Write(payload);
            var buffered = ss.Pending.ToArray();
            var (type, msg, complete) = Assemble(buffered);
            if (!complete) { Frame(sid, Ack, ss, Array.Empty<byte>()); _stream.Flush(); continue; }
            ss.Pending.SetLength(0);
            var (reply, close) = Handle(type, msg, buffered[1]);
            var packets = new MemoryStream();
            WritePackets(packets, PktReply, reply.ToArray(), _packetSize);
            var all = packets.ToArray();
            for (int off = 0; off < all.Length;)
            {
                int len = (all[off + 2] << 8) | all[off + 3];
                ss.SeqOut++;
                Frame(sid, Data, ss, all.AsSpan(off, len).ToArray());
                off += len;
            }
            _stream.Flush();
            if (close) return;
        }
    }

    /// <summary>The TDS message in buffered packets, once its last packet (EOM) is there.</summary>
    static (byte Type, byte[] Payload, bool Complete) Assemble(byte[] buf)
    {
        var payload = new MemoryStream();
        for (int off = 0; off + 8 <= buf.Length;)
        {
            int len = (buf[off + 2] << 8) | buf[off + 3];
            if (off + len > buf.Length) break;
            payload.Write(buf, off + 8, len - 8);
            if ((buf[off + 1] & 0x01) != 0) return (buf[0], payload.ToArray(), true);
            off += len;
        }
        return (0, null, false);
    }

    // ---- packets -------------------------------------------------------------------------

    static (byte Type, byte[] Payload, byte Status) ReadMessage(Stream s)
    {
        var payload = new MemoryStream();
        var header = new byte[8];
        byte type = 0, status = 0;
        while (true)
        {
            if (!ReadExact(s, header, 8)) return (0, null, 0);
            if (payload.Length == 0) status = header[1];
            type = header[0];
            int len = (header[2] << 8) | header[3];
            var body = new byte[len - 8];
            if (!ReadExact(s, body, body.Length)) return (0, null, 0);
            payload.Write(body);
            if ((header[1] & 0x01) != 0) return (type, payload.ToArray(), status);
        }
    }

    static bool ReadExact(Stream s, byte[] buf, int count)
    {
        int off = 0;
        while (off < count)
        {
            int n = s.Read(buf, off, count - off);
            if (n <= 0) return false;
            off += n;
        }
        return true;
    }

    static void WritePackets(Stream s, byte type, byte[] data, int packetSize)
    {
        int max = packetSize - 8, off = 0; byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - off);
            var pkt = new byte[n + 8];
            pkt[0] = type; pkt[1] = (byte)(off + n >= data.Length ? 1 : 0);
            pkt[2] = (byte)((n + 8) >> 8); pkt[3] = (byte)(n + 8); pkt[6] = id++;
            Buffer.BlockCopy(data, off, pkt, 8, n);
            s.Write(pkt);
            off += n;
        } while (off < data.Length);
        s.Flush();
    }

    static int SkipAllHeaders(byte[] msg) => msg.Length >= 4 ? BitConverter.ToInt32(msg, 0) : 0;

    // ---- pre-login and TLS -----------------------------------------------------------------

    void Prelogin(byte[] msg)
    {
        // When the client sends ENCRYPT_OFF, this code answers NOT_SUP and sets up no TLS at all,
        // whereas SQL Server with encryption available answers OFF and still encrypts the login
        // packet.
        byte clientEncrypt = 2; // ENCRYPT_NOT_SUP
        for (int i = 0; i < msg.Length && msg[i] != 0xFF; i += 5)
        {
            int off = (msg[i + 1] << 8) | msg[i + 2];
            if (msg[i] == 1) clientEncrypt = msg[off];
            if (msg[i] == 4) _mars = msg[off] == 1;
        }
        // The client asks for encryption (ON / REQ): do full TLS. Otherwise say NOT_SUP, so no TLS at all.
        bool tls = clientEncrypt == 1 || clientEncrypt == 3;
        var opts = new (byte Id, byte[] Data)[]
        {
            (0, new byte[] { 15, 0, 0x07, 0xD0, 0, 0 }),  // version 15.0.2000
            (1, new byte[] { (byte)(tls ? 1 : 2) }),
            (2, new byte[] { 0 }),
            (3, Array.Empty<byte>()),
            (4, new byte[] { (byte)(_mars ? 1 : 0) }),
        };
        var resp = new MemoryStream();
        int dataOff = opts.Length * 5 + 1;
        foreach (var (id, data) in opts)
        {
            resp.WriteByte(id); resp.WriteByte((byte)(dataOff >> 8)); resp.WriteByte((byte)dataOff);
            resp.WriteByte((byte)(data.Length >> 8)); resp.WriteByte((byte)data.Length);
            dataOff += data.Length;
        }
        resp.WriteByte(0xFF);
        foreach (var (_, data) in opts) resp.Write(data);
        WritePackets(_stream, PktReply, resp.ToArray(), _packetSize);
        if (!tls) return;
        var wrap = new PreloginWrapStream(_stream);
        var ssl = new SslStream(wrap, false);
        ssl.AuthenticateAsServer(new SslServerAuthenticationOptions
        {
            ServerCertificate = Certificate.Value,
            EnabledSslProtocols = SslProtocols.Tls12,
            ClientCertificateRequired = false,
        });
        wrap.Passthrough = true;
        _stream = ssl;
    }

    /// <summary>During the TLS handshake the TLS records travel inside TDS pre-login packets.</summary>
    sealed class PreloginWrapStream(Stream inner) : Stream
    {
        public bool Passthrough;
        int _left;
        public override int Read(byte[] buffer, int offset, int count)
        {
            if (Passthrough) return inner.Read(buffer, offset, count);
            if (_left == 0)
            {
                var h = new byte[8];
                if (!ReadExact(inner, h, 8)) return 0;
                _left = ((h[2] << 8) | h[3]) - 8;
            }
            int n = inner.Read(buffer, offset, Math.Min(count, _left));
            _left -= n;
            return n;
        }
        public override void Write(byte[] buffer, int offset, int count)
        {
            if (Passthrough) { inner.Write(buffer, offset, count); return; }
            WritePackets(inner, PktPrelogin, buffer.AsSpan(offset, count).ToArray(), 4096);
        }
        public override void Flush() => inner.Flush();
        public override bool CanRead => true;
        public override bool CanWrite => true;
        public override bool CanSeek => false;
        public override long Length => throw new NotSupportedException();
        public override long Position { get => throw new NotSupportedException(); set => throw new NotSupportedException(); }
        public override long Seek(long o, SeekOrigin so) => throw new NotSupportedException();
        public override void SetLength(long v) => throw new NotSupportedException();
    }

    // ---- login -------------------------------------------------------------------------

    TdsWriter Login(byte[] m)
    {
        int requested = BitConverter.ToInt32(m, 8);
        string Str(int pos, bool password = false)
        {
            int off = BitConverter.ToUInt16(m, pos), len = BitConverter.ToUInt16(m, pos + 2) * 2;
            var b = m.AsSpan(off, len).ToArray();
            if (password) for (int i = 0; i < b.Length; i++) { int x = b[i] ^ 0xA5; b[i] = (byte)(((x << 4) & 0xF0) | (x >> 4)); }
            return Encoding.Unicode.GetString(b);
        }
        string user = Str(40), password = Str(44, true), database = Str(68);
        var w = new TdsWriter();
        // Only the one user name and password given to the constructor are accepted. There is no
        // integrated or federated authentication, so any login without that exact name and
        // password fails with error 18456, unlike SQL Server, which checks its own logins and
        // offers those methods.
        if (user != _user || password != _password)
        {
            w.Error(18456, 1, 14, $"Login failed for user '{user}'.");
            w.Done(0x02, 0, 0, TdsWriter.TokDone);
            return w;
        }
        if (database.Length == 0) database = "master";
        string file = _data.FileOf(database);
        if (file == null)
        {
            w.Error(4060, 1, 11, $"Cannot open database \"{database}\" requested by the login. The login failed.");
            w.Error(18456, 1, 14, $"Login failed for user '{user}'.");
            w.Done(0x02, 0, 0, TdsWriter.TokDone);
            return w;
        }
        _loginDatabase = _data.CanonicalName(database);
        _engine = new Engine(_data, _loginDatabase);
        if (requested >= 512 && requested <= 32767) _packetSize = requested;
        w.EnvChange(1, _engine.Database, "master");
        w.Info(5701, 2, 0, $"Changed database context to '{_engine.Database}'.");
        w.EnvChangeBytes(7, TdsWriter.Collation, Array.Empty<byte>());
        w.EnvChange(2, "us_english", "");
        w.EnvChange(4, _packetSize.ToString(), _packetSize.ToString());
        w.LoginAck();
        w.Done(0, 0, 0, TdsWriter.TokDone);
        return w;
    }

    // ---- RPC -------------------------------------------------------------------------

    TdsWriter Rpc(byte[] m)
    {
        var r = new TdsReader(m, SkipAllHeaders(m));
        int nameLen = r.UShort();
        string proc = nameLen == 0xFFFF ? ProcById(r.UShort()) : r.Chars(nameLen);
        r.UShort(); // option flags
        var pars = new List<(string Name, object Value)>();
        while (!r.End && r.Peek() != 0x80 && r.Peek() != 0xFF && r.Peek() != 0xFE)
        {
            string name = r.Chars(r.Byte());
            r.Byte(); // status flags
            pars.Add((name, r.TypedValue()));
        }
        // Every procedure other than sp_executesql gets error 2812 here, including sp_prepare,
        // sp_execute and user procedures, whereas SQL Server runs them.
        if (!proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            var w = new TdsWriter();
            w.Error(2812, 62, 16, $"Could not find stored procedure '{proc}'.");
            w.Done(0x02, 0, 0, TdsWriter.TokDoneProc);
            return w;
        }
        // The second parameter, the declaration list, is never read. Arguments keep the types they
        // arrived with and are passed on by name, while SQL Server checks them against that
        // declaration.
        string sql = pars.Count > 0 ? pars[0].Value as string ?? "" : "";
        var args = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        for (int i = 2; i < pars.Count; i++) args[pars[i].Name] = pars[i].Value;
        return _engine.ExecuteBatch(sql, args, true);
    }

    static string ProcById(int id) => id switch
    {
        10 => "sp_executesql", 11 => "sp_prepare", 12 => "sp_execute", 13 => "sp_prepexec", 15 => "sp_unprepare",
        _ => "sp_" + id,
    };

    // ---- transaction manager (SqlConnection.BeginTransaction / Commit / Rollback) --------------

    TdsWriter TransactionRequest(byte[] m)
    {
        int pos = SkipAllHeaders(m);
        int kind = BitConverter.ToUInt16(m, pos);
        var w = new TdsWriter();
        try
        {
            switch (kind)
            {
                case 5: // begin
                    _engine.Begin();
                    w.EnvChangeBytes(8, BitConverter.GetBytes(_engine.TransactionId), Array.Empty<byte>());
                    break;
                case 7: // commit
                case 8: // rollback
                    long id = _engine.TransactionId;
                    if (kind == 7) _engine.Commit(); else _engine.Rollback();
                    w.EnvChangeBytes(kind == 7 ? (byte)9 : (byte)10, Array.Empty<byte>(), BitConverter.GetBytes(id));
                    break;
                // Other requests, such as savepoints or enlisting in a distributed transaction,
                // get a plain DONE and change nothing, unlike SQL Server, which carries them out.
                default: break; // distributed transactions: nothing to do here
            }
            w.Done(0, 0, 0, TdsWriter.TokDone);
        }
        catch (Exception ex)
        {
            w.Error(3902, 1, 16, ex.Message);
            w.Done(0x02, 0, 0, TdsWriter.TokDone);
        }
        return w;
    }
}
