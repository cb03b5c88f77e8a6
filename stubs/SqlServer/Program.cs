// Stands in for Microsoft SQL Server: a TDS server on 127.0.0.1 that keeps each database in a SQLite file.
// Start: SqlServer --user U --password P [--port 1433] [--data folder] [--init Database=script.sql]
// --init creates the database when it is missing and runs the script's batches (separated by lines "GO").
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text.RegularExpressions;
using System.Threading;

namespace SqlServerStandIn
{
    static class Program
    {
        static int Main(string[] args)
        {
            var set = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase) { ["port"] = "1433", ["data"] = "sqldata", ["user"] = "sa", ["password"] = "" };
            var inits = new List<string>();
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                string key = args[i].TrimStart('-');
                if (key == "init") inits.Add(args[i + 1]); else set[key] = args[i + 1];
            }
            var engine = new SqlEngine(Path.GetFullPath(set["data"]));
            foreach (var init in inits)
            {
                var parts = init.Split('=', 2);
                if (engine.FindDatabase(parts[0]) != null) { Console.WriteLine($"database {parts[0]} exists; {parts[1]} not run"); continue; }
                Report(engine.Execute("master", "CREATE DATABASE " + parts[0]));
                foreach (var batch in Regex.Split(File.ReadAllText(parts[1]), @"^\s*GO\s*$", RegexOptions.Multiline | RegexOptions.IgnoreCase))
                    if (batch.Trim() != "") Report(engine.Execute(parts[0], batch));
                Console.WriteLine($"database {parts[0]} created from {parts[1]}");
            }
            var listener = new TcpListener(IPAddress.Loopback, int.Parse(set["port"]));
            listener.Start();
            Console.WriteLine($"SQL Server stand-in on 127.0.0.1:{set["port"]}, data in {Path.GetFullPath(set["data"])}");
            while (true)
            {
                var client = listener.AcceptTcpClient();
                new Thread(() =>
                {
                    try { new TdsSession(client, engine, set["user"], set["password"]).Run(); }
                    catch (Exception ex) { Console.Error.WriteLine("connection ended: " + ex.Message); }
                    finally { client.Close(); }
                }) { IsBackground = true }.Start();
            }
        }

        static void Report(List<Result> results)
        {
            foreach (var r in results)
                if (r.ErrorNumber != 0) Console.Error.WriteLine($"Msg {r.ErrorNumber}: {r.ErrorText}");
        }
    }
}
