using System;
using System.Text;
using System.Text.RegularExpressions;
namespace SQLDumper.Core.Commons
{
	public class Commons
	{
		/// <summary>
		/// True when the name is not a regular T-SQL identifier (a letter, _, @ or # first, then
		/// letters, digits, _, @, # or $), so it has to be written between brackets.
		/// </summary>
		public static bool HasSpecialChars(string name)
		{
			return !Regex.IsMatch(name ?? string.Empty, @"^[\p{L}_@#][\p{L}\p{Nd}_@#$]*$");
		}

		/// <summary>
		/// Writes the bytes as a T-SQL binary literal, for example 0x0AFF. No bytes give 0x.
		/// </summary>
		public static string BinaryToHex(byte[] data)
		{
			var sb = new StringBuilder("0x", 2 + data.Length * 2);
			foreach (byte b in data) {
				sb.Append(b.ToString("X2"));
			}
			return sb.ToString();
		}
	}
}
