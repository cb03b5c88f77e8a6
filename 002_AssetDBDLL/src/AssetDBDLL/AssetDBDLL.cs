using System;
using System.Data;
using System.Data.SqlClient;
using Microsoft.Win32;
namespace AssetDBDLL
{
	public partial class AssetDBDLL
	{
		// The settings every part reads: DBServer and ConnectStringType (HKCU, then HKLM), the SQL login from HKCU.
		private string GetConnectionString()
		{
			const string subKey = "Software\\Compulsion\\AssetDB";
			string server = ReadRegistryValue("", RegistryHive.CurrentUser, subKey, "DBServer");
			if (server.Length == 0)
				server = ReadRegistryValue("", RegistryHive.LocalMachine, subKey, "DBServer");
			string type = ReadRegistryValue("", RegistryHive.CurrentUser, subKey, "ConnectStringType");
			if (type.Length == 0)
				type = ReadRegistryValue("", RegistryHive.LocalMachine, subKey, "ConnectStringType");
			if (type != "SQL Authenication")
				return "Data Source=" + server + ";Initial Catalog=CompulsionAsset;Trusted_Connection=yes;Application Name=AssetDB";
			return "Data Source=" + server + ";Initial Catalog=CompulsionAsset;User Id="
				+ ReadRegistryValue("", RegistryHive.CurrentUser, subKey, "SQLUserName") + ";Password="
				+ ReadRegistryValue("", RegistryHive.CurrentUser, subKey, "SQLPassword") + ";";
		}
		private bool HasRows(SqlDataReader reader)
		{
			return reader != null && !reader.IsClosed && reader.HasRows;
		}
		// The key algorithm is not part of this code, so no key is accepted.
		public int GetLicenceCount(string customerName, string registrationKey)
		{
			return 0;
		}
		// A key that is not accepted has no expiry date.
		public DateTime GetExpiryDate(string registrationKey)
		{
			return DateTime.MinValue;
		}
		// True while the computers in Asset stay below the count licensed by the stored registration.
		public bool BelowComputerCount(string computer)
		{
			int licensed = GetLicenceCount(QueryFirstValue("Select RegisteredOwner from RegistrationDetails"),
				QueryFirstValue("Select RegistrationKey from RegistrationDetails"));
			if (licensed <= 0)
				return false;
			int computers;
			int.TryParse(QueryFirstValue("Select count(*) from Asset"), out computers);
			return computers < licensed;
		}
	}
}
