using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace Models.Profile
{
    /// <summary>
    /// Exposes user settings.
    /// </summary>
    public class UserProfileModel : IUserProfileModel
    {
        public UserProfileModel()
        {
            // A new profile starts with the Frequency mnemonic preference.
            MnemonicPreference = MnemonicPreference.Frequency;
        }

        /// <summary>
        /// Returns mnemonic type of User preference.
        /// </summary>
        public MnemonicPreference MnemonicPreference { get; set; }

        /// <summary>
        /// Returns a boolean of User preference.
        /// </summary>
        public bool ShowFrequency
        {
            // This always reports true. Any value assigned is discarded.
            get { return true; }
            set { }
        }
    }
}
