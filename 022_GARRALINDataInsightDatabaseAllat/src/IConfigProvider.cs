/*
 * Holds the loaded common, environment and profile sections; Load fills them and SaveProfile
 * persists the profile.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface IConfigProvider
    {
        CommonConfigSection CommonConfig { get; }
        EnvironmentConfigSection EnvironmentConfig { get; }
        ProfileConfigSection ProfileConfig { get; }
        void Load();
        void SaveProfile();
    }
}
