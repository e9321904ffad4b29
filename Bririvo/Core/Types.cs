/*
 * Groups the authentication-method and text-encoding enums with display text for each
 * authentication method, matched by member name.
 */
namespace Bririvo.Core
{
    public class Types
    {
        public Types() { }
        public enum AuthenticationMethod : int
        {
            SQLServer = 0,
            Windows = 1
        }

        public struct AuthenticationMethodDescription
        {
            public const string SQLServer = "SQL Server Authentication";
            public const string Windows = "Windows Authentication";
        }

        public enum EncodingTypes : int
        {
            /// <summary>
            /// No values are given, so these members are numbered 0 to 4 in order, and inserting a
            /// member shifts the numbers of those after it.
            /// </summary>
            ANSIDefault,
            Unicode,
            UTF8,
            ASCII,
            Other
        }
    }
}
