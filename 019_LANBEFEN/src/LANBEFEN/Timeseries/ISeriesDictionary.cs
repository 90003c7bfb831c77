namespace LANBEFEN.Timeseries
{
	/// <summary>
	/// The members of the class implementing ISeriesDictionary must be
	/// able to examine a TimeseriesIdentifier and return:
	///
	/// 1) whether the identifier is valid
	/// 2) what the key is for (1) the marketview answer, (2) the SIIR query answer, and (3) the series chart answer
	/// </summary>
	internal interface ISeriesDictionary
	{
		/// <summary>
		/// Key is meant only for identifiers that pass IsValid.
		/// </summary>
		bool IsValid(TimeseriesIdentifier identifier);
		string Key(TimeseriesIdentifier identifier);
	}
}
