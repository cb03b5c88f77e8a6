// Stands in for Microsoft.Win32.RegistryKey.OpenRemoteBaseKey, which throws NotImplementedException on Mono.
// "" and this machine's name open Mono's local registry; a stand-in host (see Host.cs) opens that host's keys;
// any other name fails as Windows does for a computer it cannot reach.
using System.IO;
using WindowsHost;

namespace Microsoft.Win32
{
    public static class RemoteRegistryKey
    {
        public static RegistryKey OpenRemoteBaseKey(RegistryHive hKey, string machineName)
        {
            if (Host.IsThisMachine(machineName)) return RegistryKey.OpenBaseKey(hKey, RegistryView.Default);
            Host host = Host.Find(machineName);
            if (host == null) throw new IOException("The network path was not found.", 53);
            return host.OpenRegistry(hKey);
        }
    }
}
