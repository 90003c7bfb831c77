namespace ZALVINOR.PressReleaseTables
{
	/// <summary>
	/// The fully qualified name of this enum type is: ZALVINOR.PressReleaseTables.FootnotesDownloadOption
	/// </summary>
	public enum FootnotesDownloadOption
	{
		/// <summary>
		/// Footnotes of the default version only.
		/// </summary>
		DefaultVersion = 0,

		/// <summary>
		/// Footnotes of all versions.
		/// </summary>
		AllVersions
	}

	/// <summary>
	/// The fully qualified name of this enum type is: ZALVINOR.PressReleaseTables.MnemonicsDownloadOption
	/// </summary>
	public enum MnemonicsDownloadOption
	{
		/// <summary>
		/// Data of the default version and the default frequency.
		/// </summary>
		DefaultVersionAndFrequency = 0,

		/// <summary>
		/// Data of the default version and all frequencies.
		/// </summary>
		DefaultVersionAndAllFrequencies,

		/// <summary>
		/// Data of all versions and the default frequency.
		/// </summary>
		AllVersionsAndDefaultFrequency,

		/// <summary>
		/// Data of all versions and all frequencies.
		/// </summary>
		AllVersionsAndAllFrequencies
	}
}
