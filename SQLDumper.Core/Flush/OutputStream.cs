/*
 * Appends SQL text to a numbered series of .sql files and moves to the next file when the running
 * size reaches MaxFileSizeBytes. Write puts the one-shot Header in front, builds the file name
 * from FileNameInUse plus a two-digit suffix, and reopens the StreamWriter whenever that name
 * changes. Setting FileNameInUse resets the counters. Close flushes and releases the current file.
 * FileSizeType must be set before MaxFileSize, because the setter converts using its value at that
 * moment.
 */
using System;
using System.IO;
using System.Text;
using Bririvo.Utilities;
using SQLDumper.Core.Helpers;
namespace SQLDumper.Core.Flush
{
	public class OutputStream
	{
		private string fileInUse;
		private string lastFileName;
		private string header;
		private bool headerFlushed;
		private TextWriter writer;

		private string CurrentFileName { get; set; }

		private long SqlStatementLength { get; set; }

		public OutputStream()
		{
		}

		public decimal MaxFileSize {
			set {
				// A zero size becomes 10000 in the current FileSizeType unit. The value is
				// converted to bytes at once, so changing FileSizeType later does not rescale it.
				value = (value.Equals(0) ? 10000 : value);
				MaxFileSizeBytes = Convertor.ConvertToBytes(value, FileSizeType);
			}
		}

		public decimal MaxFileSizeBytes { get; private set; }

		public Types.SizeType FileSizeType { get; set; }

		public Encoding EncodingType { get; set; }

		public long TotalCurrentItems { get; private set; }

		public long CurrentOutputSize { get; private set; }

		public string FileNameInUse {
			get { return fileInUse; }
			set {
				fileInUse = value;
				TotalCurrentItems = 0;
				CurrentOutputSize = 0;
			}
		}

		public string Header {
			get {
				// Returns the stored text on the first read only and an empty string after that.
				// Close sets it to empty, so a header is written once per assignment.
				if (!headerFlushed) {
					headerFlushed = true;
					return header;
				}
				return string.Empty;
			}
			set {
				header = value;
				headerFlushed = false;
			}
		}

		private string LastFileName {
			get { return lastFileName; }
			// This runs each time a new writer opens. CurrentOutputSize restarts at the length
			// just counted, so the new file's total begins with the text about to go into it.
			set {
				CurrentFileName = string.Empty;
				CurrentOutputSize = SqlStatementLength;
				lastFileName = value;
			}
		}

		public void Close()
		{
			if (writer != null) {
				writer.Flush();
				writer.Close();
				writer = null;
			}
			Header = string.Empty;
		}

		public void Write(string strToOutput)
		{
			strToOutput = Header + strToOutput;

			CurrentFileName = FileNameInUse;

			if (TotalCurrentItems > 0) {
				// With FileNameInUse "dump", item count 0 gives "dump.sql" and count 1 gives
				// "dump.01.sql".
				CurrentFileName += "." + StringHelper.PadLeft(TotalCurrentItems.ToString(), 2, "0");
			}

			// Size is counted as string length in characters and compared against a byte limit.
			SqlStatementLength = strToOutput.Length;
			CalculateNextOutputSize();

			// Reaching the limit increments the suffix. The new name then forces a new writer
			// below.
			if (CurrentOutputSize >= MaxFileSizeBytes) {
				TotalCurrentItems += 1;
				CurrentFileName = FileNameInUse + "." + StringHelper.PadLeft(TotalCurrentItems.ToString(), 2, "0");
			}

			
			CurrentFileName += ".sql";

			if (CurrentFileName != LastFileName || writer == null) {
				Close();
				// Opens in append mode, so an existing file with the same name is extended.
				writer = new StreamWriter(CurrentFileName, true, EncodingType);
				LastFileName = CurrentFileName;
			}

			writer.Write(strToOutput);

		}

		private void CalculateNextOutputSize()
		{
			CurrentOutputSize += SqlStatementLength;
		}
	}
}
