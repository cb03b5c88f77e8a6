using System;
using System.Data;
using System.Diagnostics;
using Microsoft.VisualBasic.CompilerServices;
using Microsoft.VisualBasic;
using System.Data.SqlClient;
using Microsoft.Win32;
using System.IO;
namespace AssetDBDLL
{
	public partial class AssetDBDLL
	{
		[DebuggerNonUserCode]
		public AssetDBDLL()
		{
		}
		private string QueryFirstValue(string query)
		{
			string connectionString;
			string result = "";
			connectionString = GetConnectionString();
			try
			{
				SqlConnection connection;
				SqlDataReader reader;
				while (true)
				{
					result = null;
					reader = null;
					connection = new SqlConnection();
					connection.ConnectionString = connectionString;
					try
					{
						connection.Open();
						while (!(connection.State == ConnectionState.Open));
					}
					catch (Exception ex)
					{
					}
					var command = new SqlCommand(query, connection);
					try
					{
						reader = command.ExecuteReader(CommandBehavior.CloseConnection);
						if (HasRows(reader))
						{
							reader.Read();
							if (reader[0] != (object)DBNull.Value)
								result = Conversions.ToString(reader[0]);
							else
								result = "";
						}
						break;
					}
					catch (Exception ex)
					{
						if (Operators.CompareString(ex.Message, StringDecoder.DecodeBase64Unicode("SQBuAHYAYQBsAGkAZAAgAGEAdAB0AGUAbQBwAHQAIAB0AG8AIAByAGUAYQBkACAAdwBoAGUAbgAgAG4AbwAgAGQAYQB0AGEAIABpAHMAIABwAHIAZQBzAGUAbgB0AC4A"), false) == 0)
						{
							continue;
						}
						else if (Operators.CompareString(ex.Message, StringDecoder.DecodeBase64Unicode("SQBuAHQAZQByAG4AYQBsACAAYwBvAG4AbgBlAGMAdABpAG8AbgAgAGYAYQB0AGEAbAAgAGUAcgByAG8AcgAuAA=="), false) == 0)
						{
							continue;
						}
						break;
					}
				}
				try
				{
					if (reader != null && reader.IsClosed == false)
						reader.Close();
					reader = null;
					if (connection != null && connection.State != ConnectionState.Closed)
						connection.Close();
					connection = null;
				}
				catch (Exception ex)
				{
				}
			}
			catch (Exception ex)
			{
			}
			return result;
		}
		private string ReadRegistryValue(string computerName, RegistryHive hive, string subKeyPath, string valueName)
		{
			string result;
			RegistryKey key;
			string value = "";
			try
			{
				key = RemoteRegistryKey.OpenRemoteBaseKey(hive, "").OpenSubKey(subKeyPath, false);
				if (key != null)
				{
					value = Conversions.ToString(key.GetValue(valueName, ""));
					key.Close();
					result = value;
				}
				else
				{
					result = "";
				}
			}
			catch (Exception ex)
			{
				result = "";
			}
			return result;
		}
		public void DebugOut(string Computer, string OutText)
		{
			Directory.CreateDirectory(Path.GetTempPath() + StringDecoder.DecodeBase64Unicode("XABDAFMAQQBzAHMAZQB0AEQAQgA="));
			string FilePath = Path.GetTempPath() + StringDecoder.DecodeBase64Unicode("XABDAFMAQQBzAHMAZQB0AEQAQgBcAA==");
			StreamWriter SW;
			if (File.Exists(FilePath + Computer + StringDecoder.DecodeBase64Unicode("")) == false)
			{
				SW = new StreamWriter(FilePath + Computer + StringDecoder.DecodeBase64Unicode(""), true);
				SW.Write(StringDecoder.DecodeBase64Unicode("PABIAFQATQBMAD4A"));
				SW.WriteLine();
				SW.Write(StringDecoder.DecodeBase64Unicode("PABIAEUAQQBEAD4A"));
				SW.WriteLine();
				SW.Write(StringDecoder.DecodeBase64Unicode("PABzAHQAeQBsAGUAIAB0AHkAcABlAD0AIgB0AGUAeAB0AC8AYwBzAHMAIgA+AEIATwBEAFkAIAB7ACAAYgBhAGMAawBnAHIAbwB1AG4AZAAtAGMAbwBsAG8AcgA6ACAAIwBmADIAZgAyAGYAZgA7AH0APAAvAHMAdAB5AGwAZQA+AA=="));
				SW.WriteLine();
				SW.Write(StringDecoder.DecodeBase64Unicode("PABzAHQAeQBsAGUAIAB0AHkAcABlAD0AIgB0AGUAeAB0AC8AYwBzAHMAIgA+AFQAQQBCAEwARQB7AGYAbwBuAHQALQBzAGkAegBlADoAIAAxADIAcAB4ADsAZgBvAG4AdAAtAGYAYQBtAGkAbAB5ADoAIAB2AGUAcgBkAGEAbgBhADsAYgBhAGMAawBnAHIAbwB1AG4AZAAtAGMAbwBsAG8AcgA6ACAAIwBmAGYAZgBmAGYAMAA7AGIAbwByAGQAZQByAC0AdwBpAGQAdABoADoAIAAyAHAAeAAgADEAcAB4ACAAMQBwAHgAIAAxAHAAeAA7AGIAbwByAGQAZQByAC0AYwBvAGwAbwByADoAIAAjADIAMgAyADIAZgBmADsAfQA8AC8AcwB0AHkAbABlAD4A"));
				SW.WriteLine();
				SW.Write(StringDecoder.DecodeBase64Unicode("PABzAHQAeQBsAGUAIAB0AHkAcABlAD0AIgB0AGUAeAB0AC8AYwBzAHMAIgA+AFQARAB7AGYAbwBuAHQALQBzAGkAegBlADoAIAAxADIAcAB4ADsAZgBvAG4AdAAtAGYAYQBtAGkAbAB5ADoAIAB2AGUAcgBkAGEAbgBhADsAYgBhAGMAawBnAHIAbwB1AG4AZAAtAGMAbwBsAG8AcgA6ACAAIwBmAGYAZgBmAGYAMAA7AGIAbwByAGQAZQByAC0AdwBpAGQAdABoADoAIAAwAHAAeAAgADAAcAB4ACAAMQBwAHgAIAAxAHAAeAA7AGIAbwByAGQAZQByAC0AYwBvAGwAbwByADoAIAAjADkAOQA5ADkAZgBmADsAfQA8AC8AcwB0AHkAbABlAD4A"));
				SW.WriteLine();
				SW.Write(StringDecoder.DecodeBase64Unicode("PABzAHQAeQBsAGUAIAB0AHkAcABlAD0AIgB0AGUAeAB0AC8AYwBzAHMAIgA+ADwAIQAtAC0ALgB0AGgAIAAgAHsAYwBvAGwAbwByADoAIAAjADAAMAA2ADYAOQA5ADsAIABmAG8AbgB0AC0AcwBpAHoAZQA6ACAAMQAyAHAAeAA7ACAAZgBvAG4AdAAtAHcAZQBpAGcAaAB0ACAAOgAgAGIAbwBsAGQAOwBiAGEAYwBrAGcAcgBvAHUAbgBkAC0AYwBvAGwAbwByADoAIAAjAEUAMwBCADEAOAAxADsAfQAtAC0APgA8AC8AcwB0AHkAbABlAD4A"));
				SW.WriteLine();
				SW.Write(StringDecoder.DecodeBase64Unicode("PABUAEkAVABMAEUAPgBBAHMAcwBlAHQARABCACAALQAgAEQAZQBiAHUAZwAgAE0ASQA8AC8AVABJAFQATABFAD4APAAvAEgARQBBAEQAPgA="));
				SW.WriteLine();
				SW.Write(StringDecoder.DecodeBase64Unicode("PAAvAEgARQBBAEQAPgA="));
				SW.WriteLine();
				SW.Write(StringDecoder.DecodeBase64Unicode("PABCAE8ARABZAD4A"));
				SW.WriteLine();
				SW.Write(StringDecoder.DecodeBase64Unicode("PABUAGEAYgBsAGUAIABiAG8AcgBkAGUAcgA9ADEAIAB3AGkAZAB0AGgAPQA5ADkAJQA+AA=="));
				SW.WriteLine();
				SW.Close();
				SW.Dispose();
				SW = null;
			}
			SW = new StreamWriter(FilePath + Computer + StringDecoder.DecodeBase64Unicode(""), true);
			SW.Write(StringDecoder.DecodeBase64Unicode("PABUAFIAPgA8AFQARAA+AA==") + OutText + StringDecoder.DecodeBase64Unicode(""));
			SW.WriteLine();
			SW.Close();
			SW.Dispose();
			SW = null;
		}
	}
}
