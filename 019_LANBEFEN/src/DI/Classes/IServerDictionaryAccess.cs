
namespace DI.Classes
{
	/// <summary>
	/// Lets the client compare dictionary timestamps and fetch only the dictionaries that changed.
	/// </summary>
	public interface IServerDictionaryAccess
	{
		/// <summary>
		/// Retrieves a data structure which holds the latest updates of all data dictionaries
		/// </summary>
		GetDictionariesTimestampsData GetDictionariesTimestamps();

		/// <summary>
		/// Returns the data structure holding a dictionary
		/// </summary>
		/// <param name="IdDictionary">Id of the dictionary to return</param>
		DictionaryUpdateData GetDictionaryValues(long IdDictionary);
	}
}
