/*
 * Reads and writes the user's mnemonic preference on the web service, using the login cached in
 * the shared ICredentials and the configured application name. Values are mapped by hand between
 * the contract enum and the service enum. Error information from the service is returned to the
 * caller rather than handled here. The login used is whatever is currently cached, such as the
 * pair DatabaseManagerFacade stores after a successful GetContext.
 */
using GARRALIN.DataInsight.Database.Allatia.Configuration;
using GARRALIN.DataInsight.Database.Allatia.Magellan;
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace GARRALIN.DataInsight.Database.Allatia
{
    public class MagellanContextAccessor : IMagellanContextAccessor
    {
        private readonly Service _ws;
        private readonly ICredentials _credentials;
        private readonly IConfigProvider _configProvider;

        public MagellanContextAccessor(Service ws, ICredentials credentials, IConfigProvider configProvider)
        {
            _ws = ws;
            _credentials = credentials;
            _configProvider = configProvider;
        }

        public ExceptionInformation SetMnemonicPreference(Contracts.MnemonicPreference mnemonicPreference)
        {
            // A preference other than GALTAVEX or BELROBEX leaves the value null, and null is passed on to
            // SetContext.
            Magellan.MnemonicPreference? value = null;
            switch (mnemonicPreference)
            {
                case Contracts.MnemonicPreference.GALTAVEX:
                    value = Magellan.MnemonicPreference.GALTAVEXMnemonic;
                    break;
                case Contracts.MnemonicPreference.BELROBEX:
                    value = Magellan.MnemonicPreference.BELROBEXMnemonic;
                    break;
            }

            // The fourth SetContext argument is always passed as null.
            return _ws.SetContext(_credentials.Login, _credentials.Password, _configProvider.EnvironmentConfig.ApplicationName, null, value);
        }

        public ExceptionInformation GetMnemonicPreference(out Contracts.MnemonicPreference? mnemonicPreference)
        {
            ExceptionInformation exceptionInformation;
            Magellan.MnemonicPreference? preference;
            // No error check happens here; the caller receives exceptionInformation and can pass
            // it to HandleMagellanErrorInformation.
            _ws.GetContext(_credentials.Login, _credentials.Password, _configProvider.EnvironmentConfig.ApplicationName, out preference, out exceptionInformation);

            // Reset before the check so every path assigns the out value. A missing preference, or
            // a service value other than the two mapped ones, leaves it null.
            mnemonicPreference = null;
            if (!preference.HasValue)
            {
                return exceptionInformation;
            }

            switch (preference.Value)
            {
                case Magellan.MnemonicPreference.BELROBEXMnemonic:
                    mnemonicPreference = Contracts.MnemonicPreference.BELROBEX;
                    break;
                case Magellan.MnemonicPreference.GALTAVEXMnemonic:
                    mnemonicPreference = Contracts.MnemonicPreference.GALTAVEX;
                    break;
            }

            return exceptionInformation;
        }
    }
}
