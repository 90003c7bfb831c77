/*
 * Attribute carrying a serialization format, XML unless one is given, which a Serializable
 * constructor copies into its settings.
 */
using System;

namespace DI.Classes
{
	public class SerializationAttribute : Attribute
	{
		public EnumSerializationType SerializationType;

		public SerializationAttribute()
		{
			SerializationType = EnumSerializationType.Xml;
		}

		public SerializationAttribute(EnumSerializationType serializationType)
		{
			SerializationType = serializationType;
		}
	}
}
