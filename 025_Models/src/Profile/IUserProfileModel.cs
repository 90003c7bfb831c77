/*
 * Exposes the user's MnemonicPreference and a flag for showing frequency.
 */
using GARRALIN.DataInsight.Database.Allatia.Contracts;

namespace Models.Profile
{
    public interface IUserProfileModel
    {
        MnemonicPreference MnemonicPreference { get; set; }        
        bool ShowFrequency { get; set; }
    }
}
