/*
 * Attribute carrying an encryption choice, None unless one is given, which a Serializable
 * constructor copies into its settings.
 */
using System;

namespace DI.Classes
{
	public class EncryptionAttribute : Attribute
	{
		public EnumEncryptionType EncryptionType;

		public EncryptionAttribute()
		{
			EncryptionType = EnumEncryptionType.None;
		}

		public EncryptionAttribute(EnumEncryptionType encryptionType)
		{
			EncryptionType = encryptionType;
		}
	}
}
