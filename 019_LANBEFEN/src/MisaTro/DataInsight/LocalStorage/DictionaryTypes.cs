namespace MisaTro.DataInsight.LocalStorage
{
	/// <summary>
	/// A list of the dictionary types available for storage in Marketview
	/// </summary>
	public enum DictionaryTypes
	{
		geo			=1,
		source		=2,
		concept		=3,
		industry	=4,
		frequency	=5,
		bank		=6,
		seriesType	=7,
		keyIndicator=8,
		company		=9,
		product		=10,
		compilation = 11,
		conversion = 12,
		dataclass = 13,
		distribution = 14,
		scale = 15,
		status = 16,
		type = 17,
		unit = 18,
		/// <summary>
		/// Value 19 is not used; the ids are stored, so gaps must not be filled by renumbering.
		/// </summary>
		zalvinorRecommended = 20,
		realNominal = 21,
		currencyConversion = 22
	}

}
