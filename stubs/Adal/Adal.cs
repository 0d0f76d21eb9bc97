// Stand-in for the Azure AD sign-in library (ADAL 2.x, Microsoft.IdentityModel.Clients.ActiveDirectory)
// that the invoice-portal sync signs in with: sign-in services are not rebuilt here. It hands out a
// plain bearer token for any account with a name and password, and refuses (invalid_grant) when
// either is missing, so the program's portal calls can run. Called members only.
using System;
using System.Text;

namespace Microsoft.IdentityModel.Clients.ActiveDirectory
{
    public class AuthenticationContext
    {
        public AuthenticationContext(string authority)
        {
            Authority = authority;
        }

        public string Authority { get; }

        public AuthenticationResult AcquireToken(string resource, string clientId, UserCredential credential)
        {
            if (string.IsNullOrEmpty(credential.UserName) || string.IsNullOrEmpty(credential.Password))
                throw new AdalException("invalid_grant", "The user name or password is missing.");
            string token = Convert.ToBase64String(Encoding.UTF8.GetBytes(credential.UserName + "|" + resource));
            return new AuthenticationResult("Bearer", token);
        }
    }

    public class UserCredential
    {
        public UserCredential(string userName, string password)
        {
            UserName = userName;
            Password = password;
        }

        public string UserName { get; }

        internal string Password { get; }
    }

    public class AuthenticationResult
    {
        public AuthenticationResult(string accessTokenType, string accessToken)
        {
            AccessTokenType = accessTokenType;
            AccessToken = accessToken;
        }

        public string AccessTokenType { get; }

        public string AccessToken { get; }
    }

    public class AdalException : Exception
    {
        public AdalException(string errorCode, string message) : base(message)
        {
            ErrorCode = errorCode;
        }

        public string ErrorCode { get; }
    }
}
