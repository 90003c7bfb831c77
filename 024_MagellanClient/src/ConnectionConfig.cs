/*
 * Holds the host, login credentials, billing code, application name and client version that
 * WorkspaceClient reads when it connects.
 */
namespace Magellan.Client
{   public class ConnectionConfig
    {   public string Host { get; set; }

        public string UserName { get; set; }

        public string Password { get; set; }

        public string BillingCode { get; set; }

        public string ApplicationName { get; set; }

        public int ClientVersion { get; set; }
    }
}
