/*
 * Holds a template's server, database, credentials and authentication choice, plus the
 * SqlServerInfo whose connection later queries use. Setting the authentication description text
 * also sets the matching AuthMethod value.
 */
using System;
using System.Data.SqlClient;
using SQLDumper.Resources;

namespace SQLDumper.Templates
{
    public class ConnectionDef
    {
        private string authMethodDescription;

        public ConnectionDef()
        {
            SqlInfo = new Core.Dynamic.SqlServerInfo();
        }

        public Bririvo.Core.Types.AuthenticationMethod AuthMethod { get; set; }

        public String AuthMethodDescription
        {
            get { return authMethodDescription; }
            // Stores the text first, then maps it to AuthMethod; any other text, null included,
            // throws ApplicationException and leaves AuthMethod unchanged while the field keeps
            // the new text.
            set
            {
                authMethodDescription = value;
                switch (authMethodDescription)
                {
                    case Bririvo.Core.Types.AuthenticationMethodDescription.SQLServer: AuthMethod = Bririvo.Core.Types.AuthenticationMethod.SQLServer; break;
                    case Bririvo.Core.Types.AuthenticationMethodDescription.Windows: AuthMethod = Bririvo.Core.Types.AuthenticationMethod.Windows; break;
                    default: throw new ApplicationException(Language.Errors_InvalidAuthMethod);
                }
            }
        }

        public String Server { get; set; }

        public String Database { get; set; }

        public String Username { get; set; }

        public String Password { get; set; }

        public Core.Dynamic.SqlServerInfo SqlInfo { get; set; }
    }
}
