/*
 * Collects the authentication helpers used by the filters: Basic credential decoding, checks
 * against Windows accounts or one configured integration user, and a signed-token flow for an
 * external login service. The token flow starts at BuildExternalAuthUrl, which records a nonce in
 * static state. Tokens later arrive through GetAuthParameter from a Bearer header or a cookie.
 * CreatePrincipal verifies them with VerifyToken before ExtractClaimsFromToken reads the user
 * name. TokenDeserializer gives dotted-path access to the token's JSON payload. The static Nonce
 * and the cached RSA key are shared by every caller in the process.
 */
using RnD.Common.Configuration;
using RnD.Security.Extensions;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.DirectoryServices;
using System.DirectoryServices.AccountManagement;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Security.Claims;
using System.Security.Cryptography;
using System.Security.Principal;
using System.ServiceModel.Channels;
using System.Text;
using System.Threading.Tasks;
using System.Web;
using System.Web.Hosting;
using System.Web.Script.Serialization;

namespace RnD.Security.Helpers
{
    /// <summary>
    /// Shape of the JSON reply from the external login endpoint; the obsolete UMC checks treat a
    /// Result of "0" as success.
    /// </summary>
    public class UMCLoginResponse
    {
        private string mVersion;
        private string mOperation;
        private string mResult;


        public string Version { get { return mVersion; } set { mVersion = value; } }
        public string Operation { get { return mOperation; } set { mOperation = value; } }
        public string Result { get { return mResult; } set { mResult = value; } }
    }
    /// <summary>
    /// Parses JSON with JavaScriptSerializer into nested dictionaries. The top-level value has to
    /// be a JSON object for the cast in the constructor to succeed.
    /// </summary>
    public class TokenDeserializer
    {
        IDictionary<string, object> JsonData { get; set; }

        public TokenDeserializer(string json)
        {
            var ser = new JavaScriptSerializer();
            JsonData = (IDictionary<string, object>)ser.DeserializeObject(json);
        }

        public string GetString(string path)
        {
            return (string)GetObject(path);
        }

        /// <summary>
        /// Accepts either a numeric JSON value or a numeric string. A missing path yields null, and
        /// a non-numeric string makes int.Parse throw.
        /// </summary>
        public int? GetInt(string path)
        {
            var obj = GetObject(path);
            if (obj == null)
                return null;
            var str = obj as string;
            if (str != null)
                return int.Parse(str);
            return (int)obj;
        }

        /// <summary>
        /// Walks a dotted path one dictionary level at a time; for example, "user.name" reads
        /// JsonData["user"]["name"]. A missing key or a non-object along the way is swallowed and
        /// gives null.
        /// </summary>
        public object GetObject(string path)
        {
            object result = null;
            var data = JsonData;
            var parts = path.Split('.');
            var n = parts.Length;
            try
            {
                for (int i = 0; i < n; i++)
                {
                    var part = parts[i];
                    if (i == n - 1)
                    {
                        result = data[part];
                    }
                    else
                    {
                        data = (IDictionary<string, object>)data[part];
                    }
                }
            }
            catch
            {
            }
            return result;
        }
    }

    public static class AuthUtils
    {
        /// <summary>
        /// Process-wide: each BuildExternalAuthUrl call overwrites it, so concurrent logins share
        /// whichever value was written last.
        /// </summary>
        public static Guid Nonce { get; set; }
        public const string tokenCookieName = "AuthKey";


        /// <summary>
        /// Created on the first VerifyToken call from the PEM public key and reused after that; the
        /// key file is not read again.
        /// </summary>
        private static RSACng mCipher;

        /// <summary>
        /// The service parameter is the return URL resolved against ApplicationBaseURL. ctx is
        /// local time in sortable format with a Z appended. sigalg PS256 matches the RSA-PSS
        /// SHA-256 check in VerifyToken.
        /// </summary>
        public static string BuildExternalAuthUrl(string returnUrl)
        {
            var baseUrl = ConfigurationManager.AppSettings["ApplicationBaseURL"];
            var umcUrl = ConfigurationManager.AppSettings["UmcUrl"];
            var service = CombineUri(baseUrl, returnUrl).ToString();
            var ctx = $"{DateTime.Now:s}" + "Z";
            var nonce = Guid.NewGuid();
            Nonce = nonce;
            return $"{umcUrl}?action=loginrequest&service={service}&ctx={ctx}&nonce={nonce}&silent=no&sigalg=PS256&cancancel=no";
        }

        /// <summary>
        /// A token has the form payload.signature, where payload is Base64 JSON; any dot-separated
        /// parts after the second are ignored. The payload's time window and nonce are checked
        /// before the signature.
        /// </summary>
        public static bool VerifyToken(string token, string nonce = "")
        {
            var claimAndSignature = token.Split('.');
            if (claimAndSignature.Length < 2)
                return false;
            var claim = claimAndSignature[0];
            var signature = claimAndSignature[1];
            if (!ValidateTokenData(claim, nonce))
            {
                return false;
            }
            // The signature covers the Base64 payload text as sent, encoded as UTF-8, not the
            // decoded JSON.
            var claimBytes = Encoding.UTF8.GetBytes(claim);
            var signatureBytes = Convert.FromBase64String(signature);
            if (mCipher == null)
            {
                using (var provider = new RSACryptoServiceProvider(2048))
                {
                    LoadKey(provider);
                    var parameters = provider.ExportParameters(false);
                    mCipher = new RSACng();
                    mCipher.ImportParameters(parameters);
                }
            }
            return mCipher.VerifyData(claimBytes, signatureBytes, HashAlgorithmName.SHA256, RSASignaturePadding.Pss);
        }

        /// <summary>
        /// The validity window is enforced only when both notbefore and notafter parse; if either
        /// is missing or unparseable, the token has no time limit. A null or empty nonce argument
        /// skips the nonce comparison.
        /// </summary>
        private static bool ValidateTokenData(string tokenClaim, string nonce)
        {
            var claimBytes = Convert.FromBase64String(tokenClaim);
            var tokenData = new TokenDeserializer(Encoding.UTF8.GetString(claimBytes));
        
                        DateTime nbefore;
                        DateTime nafter;
                        if (DateTime.TryParse(tokenData.GetString("notbefore"), out nbefore) && DateTime.TryParse(tokenData.GetString("notafter"), out nafter))
                        {
                            // Both bounds are converted with ToUniversalTime before the
                            // comparison, so a parsed value of unspecified kind is treated as
                            // local time.
                            if (DateTime.UtcNow < nbefore.ToUniversalTime() || DateTime.UtcNow > nafter.ToUniversalTime())
                                return false;
                        }
            return nonce == null || nonce == "" || nonce == tokenData.GetString("nonce");
          
        }

        /// <summary>
        /// The path comes from the PublicKeyPath app setting, mapped under the site root; when
        /// MapPath yields null, no key is loaded.
        /// </summary>
        private static void LoadKey(RSACryptoServiceProvider provider)
        {
            var publicKeyPath = HostingEnvironment.MapPath(ConfigurationManager.AppSettings["PublicKeyPath"]);
            if (publicKeyPath == null)
                return;
            // read file content
            StreamReader fs = File.OpenText(publicKeyPath);
            String publicKeyPEM = fs.ReadToEnd();
            provider.LoadPublicKeyPEM(publicKeyPEM);
        }

        /// <summary>
        /// An absolute relativeOrAbsoluteUri replaces the base, while a relative one such as
        /// "home/index" resolves against baseUri.
        /// </summary>
        private static Uri CombineUri(string baseUri, string relativeOrAbsoluteUri)
        {
            return new Uri(new Uri(baseUri), relativeOrAbsoluteUri);
        }

     

        /// <summary>
        /// Reads only the payload's user.name and does no signature or time check, so call it only
        /// on tokens that have passed VerifyToken, as CreatePrincipal does.
        /// </summary>
        public static List<Claim> ExtractClaimsFromToken(string token)
        {
            var claimBytes = Convert.FromBase64String(token.Split('.')[0]);
            var tokenData = new TokenDeserializer(Encoding.UTF8.GetString(claimBytes));
            string user = tokenData.GetString("user.name");
            return new List<Claim> {new Claim(ClaimTypes.Name, user) };
        }
        /// <summary>
        /// Returns null for invalid Base64, non-ASCII bytes, empty text or a missing colon. The
        /// split is at the first colon, so "svc:pa:ss" gives user "svc" and password "pa:ss", and
        /// ":x" gives an empty user name.
        /// </summary>
        public static Tuple<string, string> ExtractUserNameAndPassword(string authorizationParameter)
        {
            byte[] credentialBytes;

            try
            {
                credentialBytes = Convert.FromBase64String(authorizationParameter);
            }
            catch (FormatException)
            {
                return null;
            }

            // The currently approved HTTP 1.1 specification says characters here are ISO-8859-1.
            // However, the current draft updated specification for HTTP 1.1 indicates this encoding is infrequently
            // used in practice and defines behavior only for ASCII.
            Encoding encoding = Encoding.ASCII;
            // Make a writable copy of the encoding to enable setting a decoder fallback.
            encoding = (Encoding)encoding.Clone();
            // Fail on invalid bytes rather than silently replacing and continuing.
            encoding.DecoderFallback = DecoderFallback.ExceptionFallback;
            string decodedCredentials;

            try
            {
                decodedCredentials = encoding.GetString(credentialBytes);
            }
            catch (DecoderFallbackException)
            {
                return null;
            }

            if (String.IsNullOrEmpty(decodedCredentials))
            {
                return null;
            }

            int colonIndex = decodedCredentials.IndexOf(':');

            if (colonIndex == -1)
            {
                return null;
            }

            string userName = decodedCredentials.Substring(0, colonIndex);
            string password = decodedCredentials.Substring(colonIndex + 1);
            return new Tuple<string, string>(userName, password);
        }

        /// <summary>
        /// Takes the first Authorization value and returns its second space-separated part without
        /// checking the scheme; for example, "Basic abc" gives "abc". A value that does not split
        /// into exactly two parts gives null.
        /// </summary>
        public static string GetBasicAuthParameter(HttpRequestMessage request)
        {
            string authorization = request.Headers.Contains("Authorization") ? request.Headers.GetValues("Authorization").FirstOrDefault() : null;
            if (authorization == null)
            {
                return null;
            }

            string[] authorizationSplit = authorization.Split(' ');
            if (authorizationSplit.Length != 2)
            {
                return null;
            }

            return authorizationSplit[1];
        }

        /// <summary>
        /// Looks for a Bearer token in a Web API request or a WCF HTTP request property, matched by
        /// exact runtime type, with a case-insensitive scheme check. If none is found, it falls
        /// back to the URL-decoded AuthKey cookie of the current HttpContext, which therefore has
        /// to exist.
        /// </summary>
        public static string GetAuthParameter(object request)
        {
            string result = null;
            var type = request.GetType();
            if (type == typeof(HttpRequestMessage))
            {
                var httpRequest = (HttpRequestMessage)request;
                AuthenticationHeaderValue authorization = httpRequest.Headers.Authorization;
                if (authorization != null && String.Equals(authorization.Scheme, "Bearer", StringComparison.OrdinalIgnoreCase))
                {
                    result = authorization.Parameter;
                }
             }
            else if(type == typeof(HttpRequestMessageProperty))
            {
                HttpRequestMessageProperty wcfRequest = (HttpRequestMessageProperty)request;
                string[] headerParts = wcfRequest.Headers["Authorization"].Split(' ');
                if(headerParts.Length == 2 && String.Equals(headerParts[0], "Bearer", StringComparison.OrdinalIgnoreCase))
                {
                    result = headerParts[1];
                }
            }
            if(result == null)
            {
                HttpCookie cookie = HttpContext.Current.Request.Cookies.Get(tokenCookieName);
                if (cookie != null && cookie.Value != null && cookie.Value.Length > 0)
                {
                    result = WebUtility.UrlDecode(cookie.Value);
                }
            }
            return result;
        }

       /// <summary>
       /// A null token or a failed verification gives null. Otherwise the identity carries the
       /// authentication type "Token", so IsAuthenticated is true.
       /// </summary>
       public static IPrincipal CreatePrincipal(string token, string nonce = "")
        {
            if (token == null || !VerifyToken(token, nonce))
            {
                return null;
            }

            return new ClaimsPrincipal(new ClaimsIdentity(ExtractClaimsFromToken(token), "Token"));
        }

      /// <summary>
      /// Treats ".", the machine name and the first address of the host's DNS entry as local; the
      /// comparison is exact and case-sensitive.
      /// </summary>
      public static bool IsLocalDomain(string domain)
        {
            List<string> domainsList = new List<string>
            {
                ".",
                Environment.MachineName,
                Dns.GetHostEntry(Dns.GetHostName()).AddressList[0].ToString()
            };
            return domainsList.Contains(domain);
        }

        public static Task<bool> AuthenticateAgainstAD(ref string userName, string password)
        {
            char[] separators = { char.Parse("\\") };
            var userAndDomain = userName.Split(separators);
            if (userAndDomain.Length != 2)
            {
                return Task.FromResult(false);
            }
            var domain = userAndDomain[0];
            var user = userAndDomain[1];
            if (IsLocalDomain(domain))
            {
                userName = user;
                return Task.FromResult(AuthenticateLocalUser(ref userName, password));
            }

            return Task.FromResult(AuthenticateDomainUser(user, domain, password));
        }

        private static bool AuthenticateLocalUser(ref string userName, string password)
        {
            bool isValid = false;
            try
            {
                using (var pc = new PrincipalContext(ContextType.Machine))
                {
                    isValid = pc.ValidateCredentials(userName, password);
                }
            }
            catch (PrincipalServerDownException)
            {
                return false;
            }
            // return Windows format of user name
            if (isValid)
            {
                userName = $@"{Environment.MachineName}\{userName}";
            }
            return isValid;
        }

        private static bool AuthenticateDomainUser(string userName, string domainName, string password)
        {
            // Serverless bind: the machine's own domain checks the qualified account, so the
            // domain part of the name never chooses the directory server.
            string domainAndUsername = string.Format(@"{0}\{1}", domainName, userName);
            try
            {
                // FindOne forces the bind, and any exception, including bad credentials or an
                // unreachable directory, is reported as false.
                DirectoryEntry entry = new DirectoryEntry(string.Empty, domainAndUsername, password);
                DirectorySearcher search = new DirectorySearcher(entry);

                search.FindOne();
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Compares against the integration user stored under a fixed key in the suite
        /// configuration. Both strings must match exactly, and an entry with a null user name or
        /// password rejects every attempt.
        /// </summary>
        public static Task<bool> AuthenticateAgainstWebConfig(string user, string password)
        {
            var conf = RnDSuiteConfiguration.ReadConfiguration().Integration.IntegrationUsers["RALSATO"];
            if (conf == null)
            {
                return Task.FromResult(false);
            }
            if ((conf.Username == null) || (conf.Password == null))
            {
                return Task.FromResult(false);
            }
            return Task.FromResult((user == conf.Username) && (password == conf.Password));
        }
        [Obsolete("Not used")]
        public static Task<bool> AuthenticateAgainstUMC(string userName, string password)
        {
            // Posts the credentials form-encoded to a fixed local endpoint and treats a Result of
            // "0" as success.
            var result = CallAPI("https://localhost/UMC/slwapi/login", CreateQuery(new List<string> { "user", "password" }, new List<string> { userName, password }));
            UMCLoginResponse converted = Newtonsoft.Json.JsonConvert.DeserializeObject<UMCLoginResponse>(result);
            return Task.FromResult(converted.Result == "0");
        }
        [Obsolete("Not used")]
        public static Task<bool> AuthenticateAgainstUMC(string userName, string password, string claim, string signature, string keyid)
        {
            var result = CallAPI("https://localhost/UMC/slwapi/pswclaimlogin", CreateQuery(new List<string> { "user", "password", "claim", "signature", "keyid" }, new List<string> { userName, password, claim, signature, keyid }));
            UMCLoginResponse converted = Newtonsoft.Json.JsonConvert.DeserializeObject<UMCLoginResponse>(result);
            return Task.FromResult(converted.Result == "0");
        }
        [Obsolete("Not used")]
        private static string CallAPI(string uri, string parameters)
        {
            // Sets the process-wide TLS protocol list, which affects every later request in the
            // process.
            ServicePointManager.SecurityProtocol
                 = SecurityProtocolType.Tls
                 | SecurityProtocolType.Tls11
                 | SecurityProtocolType.Tls12;
            HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(uri);
            httpWebRequest.ContentType = "application/x-www-form-urlencoded";
            httpWebRequest.CookieContainer = new CookieContainer();
            httpWebRequest.Method = "POST";
            byte[] bytes = Encoding.UTF8.GetBytes(parameters);
            Stream requestStream = httpWebRequest.GetRequestStream();
            requestStream.Write(bytes, 0, bytes.Length);
            requestStream.Flush();
            requestStream.Close();
            // Only the response phase is guarded: any error there, including a non-success status
            // that makes GetResponse throw, returns null.
            try
            {
                HttpWebResponse httpWebResponse = (HttpWebResponse)httpWebRequest.GetResponse();
                StreamReader streamReader = new StreamReader(httpWebResponse.GetResponseStream());
                return streamReader.ReadToEnd();
            } catch(Exception)
            {
                return null;
            }

        }

        /// <summary>
        /// Builds key=value pairs joined by '&amp;' and encodes only the values; for example, keys
        /// user and password with values "a b" and "x" give "user=a+b&amp;password=x". Lists of
        /// unequal length give null.
        /// </summary>
        [Obsolete("Not used")]
        private static string CreateQuery(List<string> keys, List<string> values)
        {
            if(keys.Count != values.Count)
            {
                return null;
            }
            var result = "";
            for(int i = 0; i < keys.Count; i++)
            {
                result += $"{keys[i]}={WebUtility.UrlEncode(values[i])}&";
            }
            result = result.Substring(0, result.Length - 1);
            return result;
        }
    }
}
