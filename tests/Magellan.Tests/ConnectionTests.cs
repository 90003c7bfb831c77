/*
 * Checks the Magellan client's login, its refusal of a wrong password, and how it starts a new
 * session after one ends. Each test resolves the proxy from a container whose command line carries
 * the credentials. SessionCookie reads the session cookie that the static WorkspaceClient proxy
 * holds for its address, so the tests tell sessions apart by that cookie's value.
 */
using System;
using System.Linq;
using System.Net;
using System.Threading;
using DI.Classes;
using Magellan.Client;
using Magellan.Proxy;
using Microsoft.Practices.Unity;
using Xunit;

namespace Magellan.Tests
{
    public class ConnectionTests
    {
        private static string SessionCookie()
        {
            return WorkspaceClient.ClientProxy.CookieContainer.GetCookies(new Uri(WorkspaceClient.ClientProxy.Url))["magellan-session"].Value;
        }

        [Fact]
        public void LogsInWithTheCommandLineCredentials()
        {
            var proxy = Browser.Container().Resolve<IMagellanProxy>();

            // The login reply lists seven cached objects; the fifth one names classification 5.
            Assert.Equal(7, proxy.cachedObjectInfoCollection.cachedObjects.Length);
            Assert.Equal("Cache of classification 5", "Cache of classification " + proxy.cachedObjectInfoCollection.cachedObjects[4].classificationID);
            Assert.Equal(Browser.Address, WorkspaceClient.ClientProxy.Url);
            Assert.Equal(3, proxy.GetDictionaries().getDictionary("realNominal").items.Length);
        }

        [Fact]
        public void AWrongPasswordIsRefusedWithTheServersReason()
        {
            // The refusal may arrive wrapped in the container's resolution exception, so the loop
            // unwraps to the first ApplicationException or the innermost exception.
            var ex = Assert.ThrowsAny<Exception>(() => Browser.Container("anna", "south3").Resolve<IMagellanProxy>());
            while (ex.InnerException != null && !(ex is ApplicationException)) ex = ex.InnerException;

            Assert.IsType<ApplicationException>(ex);
            Assert.Equal("Login failed: the user name or the password is not valid.", ex.Message);
        }

        [Fact]
        public void AnExpiredSessionLogsInAgain()
        {
            // A session the server keeps for one idle second (which is the client's time limit
            // during that login too, so a first login makes the stand-in ready beforehand).
            Browser.Container("ben", "south3").Resolve<IMagellanProxy>();
            // Set before resolving, so the login below runs under the one-second limit.
            WorkspaceClient.Timeout = 1;
            var proxy = Browser.Container("ben", "south3").Resolve<IMagellanProxy>();
            // The proxy's timeout is in milliseconds; raising it back to 120 seconds leaves only
            // the server's one-second idle limit in effect for later calls.
            WorkspaceClient.ClientProxy.Timeout = 120000;
            var first = SessionCookie();
            Assert.NotNull(proxy.GetSystemSettings());

            // Sleeping past the idle second ends the session; the call below must log in again,
            // which shows as real settings and a new cookie.
            Thread.Sleep(1200);
            var settings = proxy.GetSystemSettings();

            Assert.Equal("701", settings.dbTypeH);
            Assert.NotEqual(first, SessionCookie());

            // Logging out ends the session too: the next call starts another.
            var second = SessionCookie();
            proxy.Logout();
            Assert.NotNull(proxy.GetDictionaries());
            Assert.NotEqual(second, SessionCookie());
        }
    }
}
