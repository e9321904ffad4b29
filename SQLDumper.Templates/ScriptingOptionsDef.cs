/*
 * Holds the script generation choices a template stores in its options element; only
 * HeaderIncludesExecutionDate starts true, the rest start false or zero.
 */
using System;

namespace SQLDumper.Templates
{
    public class ScriptingOptionsDef
    {
        /// <summary>
        /// Saved as three flags, one per member after the first; a file with none of them set loads
        /// as AddAllRecords, which is also the default value.
        /// </summary>
        public enum ScriptingBehaviour
        {
            AddAllRecords,
            AddOnlyNewRecords,
            AddNewAndUpdateExistingRecords,
            OnlyUpdateRecords
        }

        public ScriptingOptionsDef()
        {
            HeaderIncludesExecutionDate = true;
        }

        public bool OneFileByTable { get; set; }

        public bool AlwaysInsertColumnName { get; set; }

        public bool CreateSchema { get; set; }

        public Int32 MaxFileSize { get; set; }

        public SQLDumper.Core.Types.SizeType FileSizeType { get; set; }

        public bool CheckUpdateIfExists { get; set; }

        public bool HeaderIncludesExecutionDate { get; set; }

        public ScriptingBehaviour ExecutingBehaviour { get; set; }

        public bool SortTable { get; set; }

        public bool IgnoreTimeInDateTime { get; set; }

        public bool SetNoCountOnOption { get; set; }

        public int SetGOEachNStatements { get; set; }

        public bool SetIdentityOnOff { get; set; }

        public bool AlwaysInsertBrackets { get; set; }
    }
}
