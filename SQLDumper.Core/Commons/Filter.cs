/*
 * Adds or strips square brackets around SQL object names and treats an "owner.name" pair as two
 * parts split at the first dot. UnsetBrackets calls itself on each part and removes one outer pair
 * of brackets from a part. SetBrackets adds brackets to a part only when forceBrackets is true or
 * Commons.HasSpecialChars returns true. A trimmed name that already starts with "[" and ends with
 * "]" is returned unchanged. InStr is the dot search that both methods use.
 */
using System;
using Bririvo.Core;
using Bririvo.Utilities;
namespace SQLDumper.Core.Commons
{
	public class Filter
	{
        public static string UnsetBrackets(object name)
        {
            var str = (name == null ? string.Empty : name.ToString());
            var ret = str;
            if (!string.IsNullOrEmpty(str)) {
                int pos;
                var ownerName = string.Empty;
                var tableName = string.Empty;

                // Only the first dot splits the name. For example, "[dbo].[Users]" gives pos 5,
                // the parts "[dbo]" and "[Users]", and the result "dbo.Users". A leading dot (pos
                // 0) is not split and goes to the bracket check.
                pos = InStr(str, ".");
                if (pos > 0) {
                    ownerName = str.Substring(0, pos);
                    tableName = str.Substring(pos + 1);

                    ownerName = UnsetBrackets(ownerName);
                    tableName = UnsetBrackets(tableName);

                    ret = ownerName + "." + tableName;

                } else if (str.StartsWith("[") && str.EndsWith("]")) {
                    ret = str.Substring(1, str.Length - 2);
                }
            }
            return ret;

        }

		public static string SetBrackets(object name, bool forceBrackets)
		{
            var str = (name == null ? string.Empty : name.ToString().Trim());
            var ret = str;
			if (!string.IsNullOrEmpty(str)) {
				// A whole string that is already bracketed is kept as it is, even if it contains a
				// dot, such as "[dbo].[T]".
				if (!str.StartsWith("[") || !str.EndsWith("]")) {

					int pos;
					var ownerName = string.Empty;
					var tableName = string.Empty;

                    pos = InStr(str, ".");
					// With forceBrackets true, "dbo.Users" becomes "[dbo].[Users]". Each part is
					// checked for special characters on its own.
					if (pos > 0) {
						ownerName = str.Substring(0, pos);
						tableName = str.Substring(pos + 1);
						ownerName = forceBrackets || Commons.HasSpecialChars(ownerName) ? "[" + ownerName + "]" : ownerName;
						tableName = forceBrackets || Commons.HasSpecialChars(tableName) ? "[" + tableName + "]" : tableName;
						ret = ownerName + "." + tableName;
					} else {
						ret = forceBrackets || Commons.HasSpecialChars(str) ? "[" + str + "]" : str;
					}

				}
			}
			return ret;
		}

        /// <summary>
        /// Returns -1 for a null or empty valueString and otherwise the zero-based index.
        /// checkString must not be null.
        /// </summary>
        public static int InStr(string checkString, string valueString)
        {
            if (!string.IsNullOrEmpty(valueString)) {
                return checkString.IndexOf(valueString);
            }
            return -1;
        }

	}
}
