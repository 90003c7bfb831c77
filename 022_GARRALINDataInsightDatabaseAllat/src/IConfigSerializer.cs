/*
 * Reads and writes a config object of type T at a file path.
 */
namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public interface IConfigSerializer<T>
    {
        T Read(string filePath);
        void Write(string filePath, T config);
    }
}
