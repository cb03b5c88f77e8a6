// Stands in for a scanned Windows computer on the network. Each stand-in host is one plain text file
// <name>.host in the folder named by the environment variable ASSETDB_HOSTS. Sections:
//   [wmi Class] or [wmi namespace:Class]   one WMI instance (namespace root\cimv2 when left out)
//   [registry HKLM\path]                   one registry key, lines Name=value (types: dword:, qword:, expand:, multi:a|b)
//   [service Name]                         one service (DisplayName, State, StartMode, StartName, AcceptPause,
//                                          AcceptStop, Dependencies=A,B, ...), also listed as a Win32_Service instance
// Lines are Name=value; # or ; starts a comment. Service state changes, WMI creates and deletes are written back to the file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using Microsoft.Win32;

namespace WindowsHost
{
    public sealed class Section
    {
        public string Kind, Name;
        public int Start, End;
        public readonly List<KeyValuePair<string, string>> Values = new List<KeyValuePair<string, string>>();

        public string this[string key]
        {
            get
            {
                foreach (var v in Values)
                    if (string.Equals(v.Key, key, StringComparison.OrdinalIgnoreCase)) return v.Value;
                return null;
            }
        }
    }

    public sealed class Host
    {
        public readonly string Name, FilePath;
        public readonly List<Section> Sections = new List<Section>();
        readonly List<string> lines;

        Host(string path)
        {
            FilePath = path;
            Name = Path.GetFileNameWithoutExtension(path);
            lines = File.ReadAllLines(path).ToList();
            Section s = null;
            for (int i = 0; i < lines.Count; i++)
            {
                string t = lines[i].Trim();
                if (t.StartsWith("[") && t.EndsWith("]"))
                {
                    if (s != null) s.End = i;
                    string h = t.Substring(1, t.Length - 2).Trim();
                    int sp = h.IndexOf(' ');
                    s = new Section { Kind = sp < 0 ? h : h.Substring(0, sp), Name = sp < 0 ? "" : h.Substring(sp + 1).Trim(), Start = i };
                    Sections.Add(s);
                }
                else if (s != null && t.Length > 0 && t[0] != '#' && t[0] != ';' && t.Contains("="))
                {
                    int eq = t.IndexOf('=');
                    s.Values.Add(new KeyValuePair<string, string>(t.Substring(0, eq).Trim(), t.Substring(eq + 1).Trim()));
                }
            }
            if (s != null) s.End = lines.Count;
        }

        public static bool IsThisMachine(string name)
        {
            return string.IsNullOrEmpty(name) || string.Equals(name, Environment.MachineName, StringComparison.OrdinalIgnoreCase)
                || string.Equals(name, Environment.GetEnvironmentVariable("COMPUTERNAME"), StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>The host file for a name, a dotted name or an address (through its /etc/hosts name); Nothing if none.</summary>
        public static Host Find(string machineName)
        {
            string dir = Environment.GetEnvironmentVariable("ASSETDB_HOSTS");
            if (string.IsNullOrEmpty(dir) || !Directory.Exists(dir)) return null;
            string name = (machineName ?? "").TrimStart('\\');
            if (name == "" || name == ".") name = Environment.MachineName;
            var names = new List<string> { name };
            IPAddress ip;
            if (IPAddress.TryParse(name, out ip))
            {
                try
                {
                    IPHostEntry e = Dns.GetHostEntry(ip);
                    names.Add(e.HostName);
                    names.AddRange(e.Aliases);
                }
                catch (Exception) { }
            }
            foreach (string n in names.ToList()) if (!IPAddress.TryParse(n, out ip) && n.Contains(".")) names.Add(n.Substring(0, n.IndexOf('.')));
            foreach (string f in Directory.GetFiles(dir, "*.host"))
                if (names.Any(n => string.Equals(n, Path.GetFileNameWithoutExtension(f), StringComparison.OrdinalIgnoreCase)))
                    return new Host(f);
            return null;
        }

        public IEnumerable<Section> OfKind(string kind)
        {
            return Sections.Where(s => string.Equals(s.Kind, kind, StringComparison.OrdinalIgnoreCase)).ToList();
        }

        public Section Service(string nameOrDisplayName)
        {
            return OfKind("service").FirstOrDefault(s => string.Equals(s.Name, nameOrDisplayName, StringComparison.OrdinalIgnoreCase))
                ?? OfKind("service").FirstOrDefault(s => string.Equals(s["DisplayName"], nameOrDisplayName, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>Sets Name=value in a section and writes the file.</summary>
        public void Set(Section s, string key, string value)
        {
            int at = s.Values.FindIndex(v => string.Equals(v.Key, key, StringComparison.OrdinalIgnoreCase));
            string line = key + "=" + value;
            if (at >= 0) s.Values[at] = new KeyValuePair<string, string>(key, value);
            else s.Values.Add(new KeyValuePair<string, string>(key, value));
            for (int i = s.Start + 1; i < s.End; i++)
            {
                string t = lines[i].Trim();
                if (t.Contains("=") && string.Equals(t.Substring(0, t.IndexOf('=')).Trim(), key, StringComparison.OrdinalIgnoreCase))
                {
                    lines[i] = line;
                    File.WriteAllLines(FilePath, lines);
                    return;
                }
            }
            lines.Insert(s.Start + 1, line);
            Shift(s.Start, 1);
            s.End++;
            File.WriteAllLines(FilePath, lines);
        }

        /// <summary>Removes a section (a deleted WMI instance or service) and writes the file.</summary>
        public void Remove(Section s)
        {
            lines.RemoveRange(s.Start, s.End - s.Start);
            Sections.Remove(s);
            Shift(s.Start, s.Start - s.End);
            File.WriteAllLines(FilePath, lines);
        }

        /// <summary>Adds a section (a created WMI instance or service) at the end and writes the file.</summary>
        public void Add(string kind, string name, IEnumerable<KeyValuePair<string, string>> values)
        {
            var s = new Section { Kind = kind, Name = name, Start = lines.Count };
            lines.Add("[" + kind + " " + name + "]");
            foreach (var v in values)
            {
                s.Values.Add(v);
                lines.Add(v.Key + "=" + v.Value);
            }
            s.End = lines.Count;
            Sections.Add(s);
            File.WriteAllLines(FilePath, lines);
        }

        void Shift(int after, int by)
        {
            foreach (Section o in Sections)
                if (o.Start > after) { o.Start += by; o.End += by; }
        }

        /// <summary>
        /// The host's registry hive, kept in this machine's Mono registry under HKCU\Software\WindowsHost\name so that
        /// writes last. It is built again from the file when the file's registry sections change.
        /// </summary>
        public RegistryKey OpenRegistry(RegistryHive hive)
        {
            string root = @"Software\WindowsHost\" + Name;
            var text = new StringBuilder();
            foreach (Section s in OfKind("registry"))
                text.AppendLine(string.Join("\n", lines.GetRange(s.Start, s.End - s.Start)));
            string stamp;
            using (var sha = SHA1.Create())
                stamp = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(text.ToString())));
            RegistryKey top = Registry.CurrentUser.CreateSubKey(root);
            if (!stamp.Equals(top.GetValue("HostFile")))
            {
                top.Close();
                Registry.CurrentUser.DeleteSubKeyTree(root);
                top = Registry.CurrentUser.CreateSubKey(root);
                foreach (Section s in OfKind("registry"))
                {
                    int cut = s.Name.IndexOf('\\');
                    string path = HiveOf(cut < 0 ? s.Name : s.Name.Substring(0, cut)).ToString() + (cut < 0 ? "" : s.Name.Substring(cut));
                    using (RegistryKey k = top.CreateSubKey(path))
                        foreach (var v in s.Values) SetValue(k, v.Key == "@" ? "" : v.Key, v.Value);
                }
                top.SetValue("HostFile", stamp);
            }
            RegistryKey key = top.CreateSubKey(hive.ToString());
            top.Close();
            return key;
        }

        public static RegistryHive HiveOf(string name)
        {
            switch (name.ToUpperInvariant())
            {
                case "HKLM": case "HKEY_LOCAL_MACHINE": return RegistryHive.LocalMachine;
                case "HKCU": case "HKEY_CURRENT_USER": return RegistryHive.CurrentUser;
                case "HKU": case "HKEY_USERS": return RegistryHive.Users;
                case "HKCR": case "HKEY_CLASSES_ROOT": return RegistryHive.ClassesRoot;
                case "HKCC": case "HKEY_CURRENT_CONFIG": return RegistryHive.CurrentConfig;
            }
            throw new ArgumentException("Unknown registry hive " + name);
        }

        static void SetValue(RegistryKey k, string name, string v)
        {
            int colon = v.IndexOf(':');
            string type = colon < 0 ? "" : v.Substring(0, colon).ToLowerInvariant(), data = colon < 0 ? v : v.Substring(colon + 1);
            switch (type)
            {
                case "dword": k.SetValue(name, (int)ParseNumber(data), RegistryValueKind.DWord); break;
                case "qword": k.SetValue(name, ParseNumber(data), RegistryValueKind.QWord); break;
                case "expand": k.SetValue(name, data, RegistryValueKind.ExpandString); break;
                case "multi": k.SetValue(name, data.Split('|'), RegistryValueKind.MultiString); break;
                case "string": k.SetValue(name, data); break;
                default: k.SetValue(name, v); break;
            }
        }

        static long ParseNumber(string s)
        {
            s = s.Trim();
            return s.StartsWith("0x", StringComparison.OrdinalIgnoreCase) ? Convert.ToInt64(s.Substring(2), 16) : long.Parse(s);
        }
    }
}
