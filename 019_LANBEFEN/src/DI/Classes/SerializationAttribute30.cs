using System;

namespace DI.Classes
{
	/// <summary>
	/// How a call of the 3.0 interface (WorkspaceInterface30) is serialized.
	/// </summary>
	public class SerializationAttribute30 : Attribute
	{
		public SerializationType SerializationType;

		public SerializationAttribute30(SerializationType serializationType)
		{
			SerializationType = serializationType;
		}
	}
}
