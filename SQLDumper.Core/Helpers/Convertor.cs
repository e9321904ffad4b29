using System;
namespace SQLDumper.Core.Helpers
{
	public class Convertor
	{
		/// <summary>
		/// Converts a size in the given unit to bytes, 1024 bytes to the kilobyte.
		/// </summary>
		public static decimal ConvertToBytes(decimal size, Types.SizeType sizeType)
		{
			switch (sizeType) {
				case Types.SizeType.KiloBytes:
					return size * 1024;
				case Types.SizeType.MegaBytes:
					return size * 1024 * 1024;
				case Types.SizeType.GigaBytes:
					return size * 1024 * 1024 * 1024;
				case Types.SizeType.TeraBytes:
					return size * 1024 * 1024 * 1024 * 1024;
				default:
					return size;
			}
		}
	}
}
