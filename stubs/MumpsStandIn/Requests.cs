// Stand-in for the practice's MUMPS server: what each request does. Dispatch is the one place that picks
// the handler from the command and the request's first element.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;

namespace MumpsStandIn
{
    // A connection's logon that waits for |SET|ADDHNDL| because the user count was reached.
    public class Session
    {
        public string PendingHandle, PendingUser;
    }

    public static class Requests
    {
        public static string ImagesFolder;
        public static int Seats = int.MaxValue;

        static readonly Dictionary<string, string> LoggedOn = new Dictionary<string, string>();   // handle -> user
        static readonly Dictionary<string, byte[]> Store = new Dictionary<string, byte[]>();
        static int LastHandle;

        public static List<byte[]> Dispatch(Session session, Request request)
        {
            string[] fields = request.Text.Split('|');
            switch (request.Command + " " + fields[0].ToUpperInvariant())
            {
                case "GET USERCODE": return Logon(session, fields);
                case "SET ADDHNDL": return AddHandle(session);
                case "GET LOGOFF": return Logoff(request.Handle);
                case "GET TRAN" when fields.Length > 2 && fields[1].ToUpperInvariant() == "IMAGES":
                    return fields[2] == "*" ? ImageList() : ImageFile(fields[2]);
            }
            switch (request.Command)
            {
                case "GET": return Get(request.Text.TrimEnd('|'));
                case "SET": return Set(request.Rest);
                default: throw new InvalidDataException("Unknown command " + request.Command);
            }
        }

        public static byte[] Ok(string text) => Ok(Encoding.Default.GetBytes(text));

        static byte[] Ok(byte[] data)
        {
            var row = new byte[data.Length + 5];
            Encoding.ASCII.GetBytes("|OK||").CopyTo(row, 0);
            data.CopyTo(row, 5);
            return row;
        }

        static List<byte[]> Rows(byte[] data) => Program.Chunks(data).Select(Ok).ToList();

        // USERCODE|user<TAB>password<TAB>entity<TAB>product version|listener port|client version
        // answers handle:telnet user:telnet password:license:SERVER=version:invoke:OS:...:USERCNT-x|message|update file
        static List<byte[]> Logon(Session session, string[] fields)
        {
            string user = fields.Length > 1 ? fields[1].Split('\t')[0] : "";
            if (user == "") throw new RequestException("No username");
            string handle = Interlocked.Increment(ref LastHandle).ToString();
            string count;
            lock (LoggedOn)
            {
                if (LoggedOn.Count >= Seats)
                {
                    count = "USERCNT-0";
                    session.PendingHandle = handle;
                    session.PendingUser = user;
                }
                else
                {
                    count = LoggedOn.ContainsValue(user) ? "USERCNT-1" : "USERCNT-";
                    LoggedOn[handle] = user;
                }
            }
            var answer = new string[14];
            answer[0] = handle;
            answer[4] = "SERVER=" + typeof(Requests).Assembly.GetName().Version;
            answer[6] = "MumpsStandIn";
            answer[13] = count;
            return new List<byte[]> { Ok(string.Join(":", answer) + "||") };
        }

        // Logs on the waiting handle beyond the user count.
        static List<byte[]> AddHandle(Session session)
        {
            if (session.PendingHandle == null) throw new RequestException("No logon waiting");
            lock (LoggedOn) LoggedOn[session.PendingHandle] = session.PendingUser;
            string handle = session.PendingHandle;
            session.PendingHandle = null;
            return new List<byte[]> { Ok(handle) };
        }

        static List<byte[]> Logoff(string handle)
        {
            lock (LoggedOn) LoggedOn.Remove(handle);
            return new List<byte[]> { Ok("") };
        }

        static List<byte[]> Get(string path)
        {
            byte[] value;
            lock (Store)
                if (!Store.TryGetValue(path, out value)) throw new RequestException("Undefined " + path);
            return Rows(value);
        }

        // path|block number|data, or path|END|: block 1 replaces the value, later blocks add to it; the
        // path is the fields before the first number. Answers the bytes stored.
        static List<byte[]> Set(byte[] rest)
        {
            int start = 0;
            var path = new List<string>();
            while (true)
            {
                int bar = Array.IndexOf(rest, (byte)'|', start);
                if (bar < 0) throw new InvalidDataException("No block number");
                string field = Encoding.Default.GetString(rest, start, bar - start);
                start = bar + 1;
                if (field == "END" || (field.Length > 0 && field.All(char.IsDigit)))
                {
                    string key = string.Join("|", path);
                    var data = new byte[rest.Length - start];
                    Array.Copy(rest, start, data, 0, data.Length);
                    lock (Store)
                    {
                        if (field != "END")
                            Store[key] = field == "1" || !Store.ContainsKey(key) ? data : Store[key].Concat(data).ToArray();
                        return new List<byte[]> { Ok(Store.TryGetValue(key, out byte[] value) ? value.Length.ToString() : "0") };
                    }
                }
                path.Add(field);
            }
        }

        // TRAN|IMAGES|*|server<TAB>folder: name:size of each file in the images folder, TAB-separated.
        static List<byte[]> ImageList()
        {
            if (ImagesFolder == null) throw new RequestException("No images folder");
            var files = new DirectoryInfo(ImagesFolder).GetFiles().Select(f => f.Name + ":" + f.Length);
            return new List<byte[]> { Ok(string.Join("\t", files)) };
        }

        static List<byte[]> ImageFile(string name)
        {
            if (ImagesFolder == null || name != Path.GetFileName(name) || !File.Exists(Path.Combine(ImagesFolder, name)))
                throw new RequestException("No image " + name);
            return Rows(File.ReadAllBytes(Path.Combine(ImagesFolder, name)));
        }
    }
}
