// Stand-in for a MongoDB server: the TCP listener and the wire protocol (OP_MSG, and OP_QUERY/OP_REPLY for the
// legacy isMaster handshake). Each command is handed to Commands.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using MongoDB.Bson;
using MongoDB.Bson.Serialization;

namespace MongoServer
{
    public class WireServer
    {
        private const int OpReply = 1, OpQuery = 2004, OpMsg = 2013;
        private readonly Commands m_commands;
        private TcpListener m_listener;
        private int m_requestId;

        public WireServer(Store store)
        {
            m_commands = new Commands(store);
        }

        public int Port { get; private set; }

        /// <summary>Listens on 127.0.0.1:port (0 picks a free port, see <see cref="Port"/>).</summary>
        public void Start(int port)
        {
            m_listener = new TcpListener(IPAddress.Loopback, port);
            m_listener.Start();
            Port = ((IPEndPoint)m_listener.LocalEndpoint).Port;
            new Thread(Accept) { IsBackground = true, Name = "MongoServer" }.Start();
        }

        public void Stop()
        {
            m_listener.Stop();
        }

        private void Accept()
        {
            try
            {
                while (true)
                {
                    var client = m_listener.AcceptTcpClient();
                    new Thread(() => Serve(client)) { IsBackground = true }.Start();
                }
            }
            catch (SocketException)
            {
                // stopped
            }
            catch (ObjectDisposedException)
            {
            }
        }

        private void Serve(TcpClient client)
        {
            using (client)
            using (var stream = client.GetStream())
            {
                try
                {
                    while (true)
                    {
                        var head = ReadExactly(stream, 4);
                        if (head == null) return;
                        var length = BitConverter.ToInt32(head, 0);
                        var message = new byte[length];
                        Buffer.BlockCopy(head, 0, message, 0, 4);
                        if (ReadExactly(stream, length - 4, message, 4) == null) return;
                        var reply = Handle(message);
                        if (reply != null) stream.Write(reply, 0, reply.Length);
                    }
                }
                catch (IOException)
                {
                    // client went away
                }
            }
        }

        private byte[] Handle(byte[] message)
        {
            var requestId = BitConverter.ToInt32(message, 4);
            var opCode = BitConverter.ToInt32(message, 12);
            if (opCode == OpMsg)
            {
                var flags = BitConverter.ToInt32(message, 16);
                // When the checksumPresent flag (bit 0) is set, the trailing four bytes are
                // skipped without being checked, whereas a real server verifies this CRC-32C
                // checksum.
                var end = message.Length - ((flags & 1) != 0 ? 4 : 0);
                BsonDocument body = null;
                var sequences = new List<KeyValuePair<string, BsonArray>>();
                var pos = 20;
                while (pos < end)
                {
                    var kind = message[pos++];
                    var size = BitConverter.ToInt32(message, pos);
                    if (kind == 0)
                    {
                        body = ReadDocument(message, pos, size);
                    }
                    else
                    {
                        var p = pos + 4;
                        var name = ReadCString(message, ref p);
                        var docs = new BsonArray();
                        while (p < pos + size)
                        {
                            var docSize = BitConverter.ToInt32(message, p);
                            docs.Add(ReadDocument(message, p, docSize));
                            p += docSize;
                        }
                        sequences.Add(new KeyValuePair<string, BsonArray>(name, docs));
                    }
                    pos += size;
                }
                foreach (var s in sequences) body[s.Key] = s.Value;
                // A body without $db runs against admin here, where a real server rejects an
                // OP_MSG that lacks $db.
                var response = m_commands.Run(body.GetValue("$db", "admin").AsString, body);
                // moreToCome: the client expects no reply (unacknowledged write)
                if ((flags & 2) != 0) return null;
                var bytes = response.ToBson();
                var reply = new MemoryStream();
                var w = new BinaryWriter(reply);
                WriteHeader(w, 16 + 4 + 1 + bytes.Length, requestId, OpMsg);
                w.Write(0);
                w.Write((byte)0);
                w.Write(bytes);
                return reply.ToArray();
            }
            if (opCode == OpQuery)
            {
                var pos = 20;
                var fullName = ReadCString(message, ref pos);
                pos += 8;
                var query = ReadDocument(message, pos, BitConverter.ToInt32(message, pos));
                if (query.Contains("$query")) query = query["$query"].AsBsonDocument;
                var response = m_commands.Run(fullName.Substring(0, fullName.IndexOf('.')), query);
                var bytes = response.ToBson();
                var reply = new MemoryStream();
                var w = new BinaryWriter(reply);
                WriteHeader(w, 16 + 20 + bytes.Length, requestId, OpReply);
                w.Write(0);
                w.Write(0L);
                w.Write(0);
                w.Write(1);
                w.Write(bytes);
                return reply.ToArray();
            }
            // Any other opcode, OP_COMPRESSED included, ends the connection through the
            // IOException that Serve catches; a real server also accepts compressed messages.
            throw new IOException("unsupported opCode " + opCode);
        }

        private void WriteHeader(BinaryWriter w, int length, int responseTo, int opCode)
        {
            w.Write(length);
            w.Write(Interlocked.Increment(ref m_requestId));
            w.Write(responseTo);
            w.Write(opCode);
        }

        private static BsonDocument ReadDocument(byte[] buffer, int offset, int size)
        {
            return BsonSerializer.Deserialize<BsonDocument>(new MemoryStream(buffer, offset, size, false));
        }

        private static string ReadCString(byte[] buffer, ref int pos)
        {
            var start = pos;
            while (buffer[pos] != 0) pos++;
            return Encoding.UTF8.GetString(buffer, start, pos++ - start);
        }

        private static byte[] ReadExactly(Stream stream, int count, byte[] buffer = null, int offset = 0)
        {
            buffer = buffer ?? new byte[count];
            var read = 0;
            while (read < count)
            {
                var n = stream.Read(buffer, offset + read, count - read);
                if (n == 0) return null;
                read += n;
            }
            return buffer;
        }
    }
}
