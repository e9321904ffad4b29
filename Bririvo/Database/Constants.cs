/*
 * Holds shared SQL constants: the date range the SQL Server datetime type accepts, the batch
 * separator for scripts, and the script file extension.
 */
namespace Bririvo.Database
{
    using System;
    
    public sealed class Constants
    {
        private Constants()
        {
        }
        private static DateTime sqlDateTimeMinValue = new DateTime(1753, 1, 1);
        /// <summary>
        /// The maximum is midnight, with no time part.
        /// </summary>
        private static DateTime sqlDateTimeMaxValue = new DateTime(9999, 12, 31);

        public static DateTime SqlDateTimeMinValue { get { return sqlDateTimeMinValue; } }
        public static DateTime SqlDateTimeMaxValue { get { return sqlDateTimeMaxValue; } }

        /// <summary>
        /// Separa os lotes de um script: GO numa linha só
        /// </summary>
        public static readonly string RegisterSeparator = "GO" + Environment.NewLine;

        public const string FileExtension = ".sql";
    }
}
