/*
 * Maps between the ServerEnvironment enum and the text codes used in config files, with PROD as
 * the default environment.
 */
using System;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class EnvironmentHelper : IEnvironmentHelper
    {
        /// <summary>
        /// DEV and QA return their enum names, while PROD returns null instead of a name; any other
        /// value throws.
        /// </summary>
        public string GetConfigCode(ServerEnvironment environment)
        {
            switch (environment)
            {
                case ServerEnvironment.DEV:
                case ServerEnvironment.QA:
                    return environment.ToString();
                case ServerEnvironment.PROD:
                    return null;
                default:
                    throw new ArgumentOutOfRangeException("environment");
            }
        }

        /// <summary>
        /// A blank code gives the default environment. Otherwise the trimmed, upper-cased code is
        /// matched, so " qa " gives QA and an unknown code gives null.
        /// </summary>
        public ServerEnvironment? GetEnvironment(string configCode)
        {
            if (configCode.IsBlank())
            {
                return DefaultEnvironment;
            }
            switch (configCode.Trim().ToUpper())
            {
                case "DEV":
                    return ServerEnvironment.DEV;
                case "QA":
                    return ServerEnvironment.QA;
                case "PROD":
                    return ServerEnvironment.PROD;
                default:
                    return null;
            }
        }

        public ServerEnvironment DefaultEnvironment
        {
            get { return ServerEnvironment.PROD; }
        }
    }
}
