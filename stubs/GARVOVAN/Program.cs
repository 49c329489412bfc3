// Stand-in for GARVOVAN.exe, the practice program that 013 MedicsBrowserReports starts with a silent-login
// argument. It appends the arguments it was started with, as one line, to GARVOVAN.args.txt beside itself,
// then stays running like the real program until it is ended, for ten minutes at most.
using System;
using System.IO;
using System.Linq;
using System.Threading;

static class Program
{
    static void Main(string[] args)
    {
        string line = string.Join(" ", args.Select(a => a.Contains(" ") ? "\"" + a + "\"" : a));
        string record = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GARVOVAN.args.txt");
        using (var file = new FileStream(record, FileMode.Append, FileAccess.Write, FileShare.ReadWrite))
        using (var writer = new StreamWriter(file))
            writer.WriteLine(line);
        Thread.Sleep(TimeSpan.FromMinutes(10));
    }
}
