// Stand-in for the practice's MUMPS server that 016 MedicsCommunicationLibrary talks to over TCP: listens on
// 127.0.0.1:<port>, reads length-prefixed requests "user<TAB>handle<TAB>entity|GET|..." and answers rows
// "|OK||..." closed by "|END|" (each row after the 8-character window handle for immediate/address requests).
// Runs until stopped, or for the given seconds.
// Run: mono MumpsStandIn.exe <port> [seconds] [images=<folder>] [users=<n>]
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace MumpsStandIn
{
    public static class Program
    {
        const int LengthNormal = 5, LengthLarge = 7, NormalMax = 99999, LargeMax = 9999999;

        public static int Main(string[] args)
        {
            if (args.Length < 1 || !int.TryParse(args[0], out int port))
            {
                Console.Error.WriteLine("usage: MumpsStandIn <port> [seconds] [images=<folder>] [users=<n>]");
                return 2;
            }
            int seconds = 0;
            foreach (string arg in args.Skip(1))
            {
                if (arg.StartsWith("images=", StringComparison.OrdinalIgnoreCase)) Requests.ImagesFolder = arg.Substring(7);
                else if (arg.StartsWith("users=", StringComparison.OrdinalIgnoreCase)) Requests.Seats = int.Parse(arg.Substring(6));
                else seconds = int.Parse(arg);
            }
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            new Thread(() => Accept(listener)) { IsBackground = true }.Start();
            Console.WriteLine("MumpsStandIn listening on 127.0.0.1:" + port + (seconds > 0 ? " for " + seconds + " s" : ""));
            Thread.Sleep(seconds > 0 ? seconds * 1000 : Timeout.Infinite);
            return 0;
        }

        static void Accept(TcpListener listener)
        {
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => Serve(client)) { IsBackground = true }.Start();
            }
        }

        // One connection: requests in turn until the client closes it.
        static void Serve(TcpClient client)
        {
            var session = new Session();
            try
            {
                using (client)
                using (NetworkStream stream = client.GetStream())
                {
                    byte[] body;
                    while ((body = ReadRow(stream)) != null)
                        Answer(stream, session, body);
                }
            }
            catch (IOException) { }
        }

        static void Answer(Stream stream, Session session, byte[] body)
        {
            Request request = null;
            List<byte[]> rows;
            try
            {
                request = new Request(body);
                rows = Requests.Dispatch(session, request);
            }
            catch (RequestException ex)
            {
                rows = new List<byte[]> { Requests.Ok("ERROR:" + ex.Message) };
            }
            catch (Exception ex)
            {
                // The request cannot be handled at all: ERROR in place of a row length.
                Console.Error.WriteLine(ex.Message);
                Write(stream, request?.WindowHandle, Encoding.ASCII.GetBytes("ERROR"));
                return;
            }
            rows.Add(Encoding.ASCII.GetBytes("|END|"));
            foreach (byte[] row in rows)
                Write(stream, request.WindowHandle, LengthPrefix(row.Length), row);
        }

        static void Write(Stream stream, string windowHandle, params byte[][] parts)
        {
            if (windowHandle != null) parts = Concat(Encoding.ASCII.GetBytes(windowHandle), parts);
            foreach (byte[] part in parts) stream.Write(part, 0, part.Length);
        }

        static byte[][] Concat(byte[] first, byte[][] rest)
        {
            var all = new byte[rest.Length + 1][];
            all[0] = first;
            rest.CopyTo(all, 1);
            return all;
        }

        static byte[] LengthPrefix(int length)
        {
            if (length > LargeMax) throw new InvalidDataException("Row too long");
            return Encoding.ASCII.GetBytes(length < NormalMax ? length.ToString("00000") : NormalMax + length.ToString("0000000"));
        }

        // A row: 5-digit length (99999 then a 7-digit length for large rows), then that many bytes; null when closed.
        static byte[] ReadRow(Stream stream)
        {
            byte[] length = ReadBytes(stream, LengthNormal);
            if (length == null) return null;
            int count = int.Parse(Encoding.ASCII.GetString(length));
            if (count == NormalMax) count = int.Parse(Encoding.ASCII.GetString(ReadBytes(stream, LengthLarge)));
            return ReadBytes(stream, count);
        }

        static byte[] ReadBytes(Stream stream, int count)
        {
            var buffer = new byte[count];
            for (int read = 0, n; read < count; read += n)
                if ((n = stream.Read(buffer, read, count - read)) == 0) return null;
            return buffer;
        }

        // Splits data into pieces that fit a large row after the 5-byte "|OK||".
        public static IEnumerable<byte[]> Chunks(byte[] data)
        {
            int size = LargeMax - 5;
            for (int start = 0; start == 0 || start < data.Length; start += size)
            {
                var chunk = new byte[Math.Min(size, data.Length - start)];
                Array.Copy(data, start, chunk, 0, chunk.Length);
                yield return chunk;
            }
        }
    }

    // A request: "user<TAB>handle[/window handle]<TAB>entity|COMMAND|" then the command's text (and data).
    public class Request
    {
        public readonly string User, Handle, WindowHandle, Entity, Command;
        public readonly byte[] Rest;

        public Request(byte[] body)
        {
            int bar = Array.IndexOf(body, (byte)'|');
            int end = Array.IndexOf(body, (byte)'|', bar + 1);
            if (bar < 0 || end < 0) throw new InvalidDataException("No command");
            string[] header = Encoding.Default.GetString(body, 0, bar).Split('\t');
            if (header.Length != 3) throw new InvalidDataException("Bad header");
            User = header[0];
            string[] handles = header[1].Split('/');
            Handle = handles[0];
            WindowHandle = handles.Length > 1 ? handles[1] : null;
            Entity = header[2];
            // GETP / SETP / POSP keep the connection's state; this stand-in always does.
            Command = Encoding.ASCII.GetString(body, bar + 1, end - bar - 1).ToUpperInvariant().TrimEnd('P');
            Rest = new byte[body.Length - end - 1];
            Array.Copy(body, end + 1, Rest, 0, Rest.Length);
        }

        public string Text => Encoding.Default.GetString(Rest);
    }

    // Answered as a row "|OK||ERROR:<message>".
    public class RequestException : Exception
    {
        public RequestException(string message) : base(message) { }
    }
}
