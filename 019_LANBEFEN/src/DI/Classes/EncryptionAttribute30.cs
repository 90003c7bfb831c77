using System;

namespace DI.Classes
{
	/// <summary>
	/// How a call of the 3.0 interface (WorkspaceInterface30) is protected on the wire.
	/// </summary>
	public class EncryptionAttribute30 : Attribute
	{
		public EncryptionType EncryptionType;

		public EncryptionAttribute30(EncryptionType encryptionType)
		{
			EncryptionType = encryptionType;
		}
	}
}
