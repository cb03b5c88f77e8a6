// Stands in for System.ServiceProcess.ServiceController on another computer (Mono throws NotImplementedException
// for those). It reads and changes the [service Name] sections of a stand-in host's file (see Host.cs); a name
// with no host file fails as the service control manager of an unreachable computer does.
using System;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Win32.SafeHandles;
using WindowsHost;

namespace System.ServiceProcess
{
    public class RemoteServiceController : IDisposable
    {
        string name, machine = ".";

        public RemoteServiceController() { }

        public RemoteServiceController(string name, string machineName)
        {
            this.name = name;
            machine = machineName;
        }

        public static RemoteServiceController[] GetServices(string machineName)
        {
            return Open(machineName).OfKind("service").Select(s => new RemoteServiceController(s.Name, machineName)).ToArray();
        }

        static Host Open(string machineName)
        {
            Host host = Host.Find(machineName);
            if (host == null)
                throw new InvalidOperationException("Cannot open Service Control Manager on computer '" + machineName + "'. This operation might require other privileges.", Error(1722));
            return host;
        }

        Section Find(out Host host)
        {
            host = Open(machine);
            Section s = host.Service(name);
            if (s == null)
                throw new InvalidOperationException("Service " + name + " was not found on computer '" + machine + "'.", Error(1060));
            return s;
        }

        Section Find()
        {
            Host host;
            return Find(out host);
        }

        public string MachineName { get { return machine; } }
        public string ServiceName { get { return Find().Name; } }
        public string DisplayName { get { return Find()["DisplayName"] ?? Find().Name; } }
        public ServiceControllerStatus Status { get { return StatusOf(Find()); } }
        public bool CanStop { get { return Status != ServiceControllerStatus.Stopped && Flag(Find(), "AcceptStop", true); } }
        public bool CanPauseAndContinue { get { return Status != ServiceControllerStatus.Stopped && Flag(Find(), "AcceptPause", false); } }
        public SafeHandle ServiceHandle { get { Find(); return new SafeWaitHandle(new IntPtr(1), false); } }

        public RemoteServiceController[] DependentServices
        {
            get
            {
                Host host;
                string me = Find(out host).Name;
                return host.OfKind("service")
                    .Where(s => (s["Dependencies"] ?? "").Split(',').Any(d => string.Equals(d.Trim(), me, StringComparison.OrdinalIgnoreCase)))
                    .Select(s => new RemoteServiceController(s.Name, machine)).ToArray();
            }
        }

        static ServiceControllerStatus StatusOf(Section s)
        {
            ServiceControllerStatus st;
            return Enum.TryParse((s["State"] ?? "Stopped").Replace(" ", ""), true, out st) ? st : ServiceControllerStatus.Stopped;
        }

        // Windows' texts of the service control manager's errors (Mono's own are different). The code also reads
        // the error number as Err.LastDllError, which the failed Windows call leaves behind.
        static Win32Exception Error(int code)
        {
            typeof(Marshal).GetMethod("SetLastWin32Error", BindingFlags.NonPublic | BindingFlags.Static)?.Invoke(null, new object[] { code });
            switch (code)
            {
                case 1722: return new Win32Exception(code, "The RPC server is unavailable");
                case 1060: return new Win32Exception(code, "The specified service does not exist as an installed service");
                case 1056: return new Win32Exception(code, "An instance of the service is already running");
                case 1058: return new Win32Exception(code, "The service cannot be started, either because it is disabled or because it has no enabled devices associated with it");
                case 1062: return new Win32Exception(code, "The service has not been started");
                default: return new Win32Exception(code, "The requested control is not valid for this service");
            }
        }

        static bool Flag(Section s, string key, bool missing)
        {
            return s[key] == null ? missing : string.Equals(s[key], "True", StringComparison.OrdinalIgnoreCase);
        }

        void Change(string verb, Func<Section, int> check, string state)
        {
            Host host;
            Section s = Find(out host);
            int err = check(s);
            if (err != 0)
                throw new InvalidOperationException(string.Format(verb, s.Name, machine), Error(err));
            host.Set(s, "State", state);
        }

        public void Start()
        {
            Change("Cannot start service {0} on computer '{1}'.", s =>
                StatusOf(s) != ServiceControllerStatus.Stopped ? 1056 : string.Equals(s["StartMode"], "Disabled", StringComparison.OrdinalIgnoreCase) ? 1058 : 0, "Running");
        }

        public void Start(string[] args)
        {
            Start();
        }

        public void WaitForStatus(ServiceControllerStatus desiredStatus)
        {
            while (Status != desiredStatus) Threading.Thread.Sleep(250);
        }

        public void WaitForStatus(ServiceControllerStatus desiredStatus, TimeSpan timeout)
        {
            DateTime until = DateTime.Now + timeout;
            while (Status != desiredStatus)
            {
                if (DateTime.Now > until) throw new System.ServiceProcess.TimeoutException("Time out has expired and the operation has not been completed.");
                Threading.Thread.Sleep(250);
            }
        }

        public void Stop()
        {
            foreach (RemoteServiceController d in DependentServices)
                if (d.Status != ServiceControllerStatus.Stopped) d.Stop();
            Change("Cannot stop {0} service on computer '{1}'.", s =>
                StatusOf(s) == ServiceControllerStatus.Stopped ? 1062 : !Flag(s, "AcceptStop", true) ? 1052 : 0, "Stopped");
        }

        public void Pause()
        {
            Change("Cannot pause {0} service on computer '{1}'.", s =>
                StatusOf(s) == ServiceControllerStatus.Stopped ? 1062 : !Flag(s, "AcceptPause", false) ? 1052 : 0, "Paused");
        }

        public void Continue()
        {
            Change("Cannot resume {0} service on computer '{1}'.", s =>
                StatusOf(s) == ServiceControllerStatus.Stopped ? 1062 : !Flag(s, "AcceptPause", false) ? 1052 : 0, "Running");
        }

        public void Close() { }

        public void Dispose() { }
    }
}
