/*
 * Attribute carrying a compression choice, GZip unless one is given, which a Serializable
 * constructor copies into its settings.
 */
using System;

namespace DI.Classes
{
	public class CompressionAttribute : Attribute
	{
		public EnumCompressionType CompressionType;

		public CompressionAttribute()
		{
			CompressionType = EnumCompressionType.GZip;
		}

		public CompressionAttribute(EnumCompressionType compressionType)
		{
			CompressionType = compressionType;
		}
	}
}
