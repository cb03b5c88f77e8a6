using System.Reflection;
using Microsoft.Win32;
using Xunit;

public class AssetDBDLLTests
{
	const string SubKey = "Software\\Compulsion\\AssetDB";

	static string ConnectionString()
	{
		var dll = new AssetDBDLL.AssetDBDLL();
		return (string)typeof(AssetDBDLL.AssetDBDLL).GetMethod("GetConnectionString", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(dll, null);
	}

	// The connection string follows the settings every part reads: SQL login, or Windows login when the type is not SQL.
	[Fact]
	public void ConnectionStringFollowsTheLoginTypeSetting()
	{
		using (var key = Registry.CurrentUser.CreateSubKey(SubKey))
		{
			object type = key.GetValue("ConnectStringType");
			key.SetValue("DBServer", "127.0.0.1");
			key.SetValue("SQLUserName", "sa");
			key.SetValue("SQLPassword", "AssetDB1!");
			try
			{
				key.SetValue("ConnectStringType", "SQL Authenication");
				Assert.Equal("Data Source=127.0.0.1;Initial Catalog=CompulsionAsset;User Id=sa;Password=AssetDB1!;", ConnectionString());
				key.SetValue("ConnectStringType", "Windows Authentication");
				Assert.Equal("Data Source=127.0.0.1;Initial Catalog=CompulsionAsset;Trusted_Connection=yes;Application Name=AssetDB", ConnectionString());
			}
			finally
			{
				key.SetValue("ConnectStringType", type ?? "SQL Authenication");
			}
		}
	}

	// No key is accepted, so nothing is licensed and no computer may be scanned.
	[Fact]
	public void LicenceCheckRefusesAMadeUpKey()
	{
		var dll = new AssetDBDLL.AssetDBDLL();
		Assert.Equal(0, dll.GetLicenceCount("Some Customer", "AVAS-1234-5678-9ABC"));
		Assert.False(dll.BelowComputerCount("PC1"));
	}
}
