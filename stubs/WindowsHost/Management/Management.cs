// Stands in for the framework's System.Management (WMI): only the types and members the parts call, with the
// framework's signatures. Instances come from the stand-in host files (WindowsHost.Host): [wmi Class] sections and
// [service Name] sections (Win32_Service). Method results are written in an instance as Method.Param=value lines
// (GetOwner.User, GetOwner.Domain, GetConversionStatus.ConversionStatus, ...); StdRegProv GetStringValue reads the
// host's registry; Win32_Process.Create runs nothing and answers a new process id (the
// program has ended at once), Win32_Service.Create adds a stopped service to the file, Delete and Terminate remove one. A computer with no host file fails as an unreachable one does.
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Microsoft.Win32;
using WindowsHost;

[assembly: AssemblyVersion("4.0.0.0")]

namespace System.Management
{
    public enum AuthenticationLevel { Default = 0, PacketPrivacy = 6 }

    public enum ImpersonationLevel { Default = 0, Impersonate = 3 }

    public class ConnectionOptions
    {
        public AuthenticationLevel Authentication { get; set; }
        public ImpersonationLevel Impersonation { get; set; }
    }

    public class InvokeMethodOptions { }

    public class ManagementException : SystemException
    {
        public ManagementException(string message) : base(message) { }
    }

    public class ObjectQuery
    {
        internal readonly string Text;
        public ObjectQuery(string query) { Text = query; }
    }

    public class ManagementScope
    {
        internal readonly string Path;
        public ManagementScope(string path) { Path = path; }
        public ManagementScope(string path, ConnectionOptions options) : this(path) { }

        public void Connect() { Wmi.Open(Path); }
    }

    public class ManagementBaseObject : Component
    {
        internal readonly Dictionary<string, object> Props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public object this[string propertyName]
        {
            get { object v; return Props.TryGetValue(propertyName, out v) ? v : null; }
            set { Props[propertyName] = value; }
        }

        public new void Dispose() { }
    }

    public class ManagementObject : ManagementBaseObject
    {
        internal Host Host;
        internal Section Section;
        internal string Path;

        public object InvokeMethod(string methodName, object[] args)
        {
            ManagementBaseObject outs = InvokeMethod(methodName, null, null);
            string[] names = Section.Values.Select(v => v.Key).Where(k => k.StartsWith(methodName + ".", StringComparison.OrdinalIgnoreCase)
                && !k.EndsWith(".ReturnValue", StringComparison.OrdinalIgnoreCase)).ToArray();
            for (int i = 0; args != null && i < args.Length && i < names.Length; i++) args[i] = Wmi.Value(Section[names[i]]);
            return outs["ReturnValue"];
        }

        public ManagementBaseObject InvokeMethod(string methodName, ManagementBaseObject inParameters, InvokeMethodOptions options)
        {
            var outs = new ManagementBaseObject();
            outs["ReturnValue"] = 0u;
            if (Section == null)
            {
                Host host = Wmi.Open(Path);
                string cls = Path.Substring(Path.LastIndexOf(':') + 1);
                if (cls.Equals("Win32_Process", StringComparison.OrdinalIgnoreCase))
                {
                    // Create runs nothing: the program ends at once, under a process id no running process has
                    outs["ProcessId"] = 4 + Wmi.Instances(Path, cls, null, null).Cast<ManagementObject>().Select(p => Convert.ToUInt32(p["ProcessId"])).DefaultIfEmpty(1000u).Max();
                    return outs;
                }
                if (cls.Equals("Win32_Service", StringComparison.OrdinalIgnoreCase))
                {
                    // Create adds a stopped service (23: the service exists); the password is not kept
                    string name = Convert.ToString(inParameters["Name"]);
                    if (host.Service(name) != null) outs["ReturnValue"] = 23u;
                    else host.Add("service", name, inParameters.Props.Where(p => p.Value != null && !p.Key.Equals("Name", StringComparison.OrdinalIgnoreCase)
                        && !p.Key.Equals("StartPassword", StringComparison.OrdinalIgnoreCase)).Select(p => Pair(p.Key, Convert.ToString(p.Value))).Concat(new[] { Pair("State", "Stopped") }));
                    return outs;
                }
                // StdRegProv GetStringValue reads the host's registry
                RegistryHive hive = (RegistryHive)unchecked((int)Convert.ToInt64(inParameters["hDefKey"]));
                using (RegistryKey key = host.OpenRegistry(hive).OpenSubKey((string)inParameters["sSubKeyName"]))
                    outs["sValue"] = key == null ? null : key.GetValue((string)inParameters["sValueName"]) as string;
                if (outs["sValue"] == null) outs["ReturnValue"] = 2u;
                return outs;
            }
            if (methodName.Equals("Delete", StringComparison.OrdinalIgnoreCase) || methodName.Equals("Terminate", StringComparison.OrdinalIgnoreCase))
                Delete();
            foreach (var v in Section.Values)
                if (v.Key.StartsWith(methodName + ".", StringComparison.OrdinalIgnoreCase))
                    outs[v.Key.Substring(methodName.Length + 1)] = Wmi.Value(v.Value);
            return outs;
        }

        public ManagementBaseObject GetMethodParameters(string methodName)
        {
            Wmi.Open(Path);
            return new ManagementBaseObject();
        }

        public void Delete()
        {
            Host.Remove(Section);
        }

        static KeyValuePair<string, string> Pair(string key, string value)
        {
            return new KeyValuePair<string, string>(key, value);
        }

        public new void Dispose() { }
    }

    public class ManagementClass : ManagementObject
    {
        public ManagementClass(string path) { Path = path; }

        public ManagementObjectCollection GetInstances()
        {
            int colon = Path.LastIndexOf(':');
            return Wmi.Instances(Path.Substring(0, colon), Path.Substring(colon + 1), null, null);
        }
    }

    public class ManagementObjectSearcher : Component
    {
        readonly string scope, query;

        public ManagementObjectSearcher(string scope, string queryString)
        {
            this.scope = scope;
            query = queryString;
        }

        public ManagementObjectSearcher(ManagementScope scope, ObjectQuery query) : this(scope.Path, query.Text) { }

        public ManagementObjectCollection Get()
        {
            Match m = Regex.Match(query, @"^\s*select\s+\*\s+from\s+(\w+)(?:\s+where\s+(\w+)\s*=\s*'?(.*?)'?\s*)?$", RegexOptions.IgnoreCase);
            if (!m.Success) throw new ManagementException("Invalid query ");
            return Wmi.Instances(scope, m.Groups[1].Value, m.Groups[2].Success ? m.Groups[2].Value : null, m.Groups[3].Value);
        }
    }

    public class ManagementObjectCollection : IEnumerable, IDisposable
    {
        readonly List<ManagementObject> items;

        internal ManagementObjectCollection(List<ManagementObject> items) { this.items = items; }

        public int Count { get { return items.Count; } }

        public ManagementObjectEnumerator GetEnumerator() { return new ManagementObjectEnumerator(items); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }

        public void Dispose() { }

        public class ManagementObjectEnumerator : IEnumerator, IDisposable
        {
            readonly List<ManagementObject> items;
            int at = -1;

            internal ManagementObjectEnumerator(List<ManagementObject> items) { this.items = items; }

            public ManagementBaseObject Current { get { return items[at]; } }
            object IEnumerator.Current { get { return Current; } }
            public bool MoveNext() { return ++at < items.Count; }
            public void Reset() { at = -1; }
            public void Dispose() { }
        }
    }

    static class Wmi
    {
        static readonly string[] Standard = { @"root\cimv2", @"root\default", @"root\wmi" };

        /// <summary>The host of a path \\host\namespace[:Class], after checking that the namespace exists there.</summary>
        internal static Host Open(string path)
        {
            string host = path.StartsWith(@"\\") ? path.Substring(2).Split('\\')[0] : ".";
            Host h = Host.Find(host);
            if (h == null) throw new COMException("The RPC server is unavailable. (Exception from HRESULT: 0x800706BA)", unchecked((int)0x800706BA));
            string ns = Namespace(path);
            if (!Standard.Contains(ns) && !h.OfKind("wmi").Any(s => Namespace(s.Name) == ns))
                throw new ManagementException("Invalid namespace ");
            return h;
        }

        static string Namespace(string path)
        {
            if (path.StartsWith(@"\\")) path = path.Substring(path.IndexOf('\\', 2) + 1);
            int colon = path.IndexOf(':');
            return colon < 0 ? (path.Contains("\\") ? path.ToLowerInvariant() : @"root\cimv2") : path.Substring(0, colon).ToLowerInvariant();
        }

        static string Class(string name)
        {
            return name.Substring(name.IndexOf(':') + 1);
        }

        internal static ManagementObjectCollection Instances(string scope, string cls, string whereName, string whereValue)
        {
            Host h = Open(scope);
            string ns = Namespace(scope);
            var list = new List<ManagementObject>();
            foreach (Section s in h.Sections)
            {
                var o = new ManagementObject { Host = h, Section = s, Path = scope };
                if (s.Kind.Equals("wmi", StringComparison.OrdinalIgnoreCase) && Namespace(s.Name) == ns && Class(s.Name).Equals(cls, StringComparison.OrdinalIgnoreCase))
                    foreach (var v in s.Values) o[v.Key] = Value(v.Value);
                else if (s.Kind.Equals("service", StringComparison.OrdinalIgnoreCase) && ns == @"root\cimv2" && cls.Equals("Win32_Service", StringComparison.OrdinalIgnoreCase))
                {
                    o["Name"] = s.Name;
                    o["Caption"] = s["DisplayName"] ?? s.Name;
                    foreach (var v in s.Values) o[v.Key] = Value(v.Value);
                }
                else continue;
                if (whereName == null || string.Equals(Convert.ToString(o[whereName]), whereValue, StringComparison.OrdinalIgnoreCase)) list.Add(o);
            }
            return new ManagementObjectCollection(list);
        }

        /// <summary>A value from the file: {a, b} is a String() array, anything else text.</summary>
        internal static object Value(string text)
        {
            if (text.StartsWith("{") && text.EndsWith("}"))
            {
                string inner = text.Substring(1, text.Length - 2).Trim();
                return inner == "" ? new string[0] : inner.Split(',').Select(x => x.Trim()).ToArray();
            }
            return text;
        }
    }
}
