using System;
using System.Diagnostics;
using System.Reflection;
using Bririvo.Utilities;
namespace SQLDumper.Engine
{
	public class Version
	{
		public static string ToString()
		{
			FileVersionInfo file = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);

			return StringHelper.PadRight(SQLDumper.Resources.Language.Message_ScriptEngine, 16, " ")
				+ file.ProductName
				+ "  "
				+ file.FileMajorPart + "."
				+ file.FileMinorPart + "."+ file.FileBuildPart
                + Environment.NewLine
                + Environment.NewLine
				+ "\t"
				+ file.LegalCopyright;
		}


	}
}
