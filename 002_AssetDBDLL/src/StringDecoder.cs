/*
 * Static string helpers: a per-character 255 inversion, a Base64-to-UTF-16 decoder, and members
 * that return constants or do nothing.
 */
using System;
internal static class StringDecoder
{
	internal static void SetFlag(bool flag)
	{
	}
	internal static string InvertString(string value)
	{
		string result = "";
		int index;
		// Casting to byte drops the high bits, so 'A' (65) becomes char 190.
		for (index = 0; index <= value.Length - 1; index++)
			result += (char)(255 - (byte)value[index]);
		return result;
	}
	internal static string DecodeBase64Unicode(string value)
	{
		var bytes = System.Convert.FromBase64String(value);
		return System.Text.Encoding.Unicode.GetString(bytes, 0, bytes.Length);
	}
	internal static int GetZeroValue()
	{
		return 0;
	}
	internal static object GetNullObject()
	{
		return null;
	}
	internal static void Reset()
	{
	}
}
