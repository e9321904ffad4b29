/*
 * Holds output settings for a file name, a directory and an encoding, and normalizes the directory
 * path when it is assigned.
 */
namespace SQLDumper.Templates
{
    using System;
    using System.Text;
    using static Bririvo.Core.Types;

    public class OutputDef
    {
        #region Fields

        private string outputDirPath;

        #endregion Fields

        #region Public Properties

        public bool CustomOutputFileName { get; set; }

        public string OutputFileName { get; set; }

        public string OutputDirPath
        {
            get
            {
                return this.outputDirPath;
            }
            set
            {
                // Null or empty input leaves the path as an empty string rather than null, with no
                // backslash added.
                this.outputDirPath = string.Empty;

                if (!string.IsNullOrEmpty(value))
                {
                    // Adds a trailing backslash only when one is missing, so "C:\out" becomes
                    // "C:\out\" and "C:\out\" stays unchanged.
                    this.outputDirPath = value.Substring(value.Length - 1, 1).Equals("\\") ? value : value + "\\";
                }
            }
        }

        public string Encoding { get; set; }

        public EncodingTypes PredefinedEncoding { get; set; }

        #endregion Public Properties
    }
}
