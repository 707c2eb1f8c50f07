/*
 * Holds the four values that describe one set of credentials: an authentication scheme, the target
 * it applies to, a user name and a password. The properties store and return exactly what they are
 * given, with no checks, so null strings and any enum value pass through unchanged.
 */
namespace Torvolio.PrilaZo.Bits
{
    public class BitsCredentials
    {
        #region Private Members
        private AuthenticationScheme    authenticationScheme;
        private AuthenticationTarget    authenticationTarget;
        private string                  password;
        private string                  userName;
        #endregion

        #region Public Properties
        public AuthenticationScheme AuthenticationScheme
        {
            get { return this.authenticationScheme; }
            set { this.authenticationScheme = value; }
        }

        public AuthenticationTarget AuthenticationTarget
        {
            get { return this.authenticationTarget; }
            set { this.authenticationTarget = value; }
        }

        public string UserName
        {
            get { return this.userName; }
            set { this.userName = value; }
        }

        public string Password
        {
            get { return this.password; }
            set { this.password = value; }
        }
        #endregion
    }
}
