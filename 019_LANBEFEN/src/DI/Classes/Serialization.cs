namespace DI.Classes
{
	/// <summary>
	/// Encryption types. This attribute is used to synchronize the desktop app and the server.
	/// 
	/// Set the client maxComVersion setting to whatever the server 
	/// needs to communicate with the client (server is backward compatible, but your client
	/// application may want to go ahead).
	/// 
	/// Server is always backwards compatible (ex: comVersion 5 should be able to process comVersion 3, 2 and 1 requests ).
	/// 
	/// </summary>
	public enum EncryptionType
	{
		/// <summary>
		/// No encription at all.
		/// </summary>
		None=0,
		/// <summary>
		/// Only zipping and unzipping the messages.
		/// </summary>
		ZipOnly,
		/// <summary>
		/// Public key encryption, only for login & logout
		/// </summary>
		PublicKey,
		/// <summary>
		/// Session based encryption (will reneg the key from time to time)
		/// </summary>
		SessionKey,
		/// <summary>
		/// Special case: file attachment as binary stream.
		/// </summary>
		BinaryFile,
	}

	/// <summary>
	/// These three enums are separate from EncryptionType and SerializationType; their values do
	/// not line up, so never cast between them.
	/// </summary>
	public enum EnumCompressionType {Zip,GZip,None};
	public enum EnumEncryptionType {PublicKey,SessionKey,None};
	/// <summary>
	/// File here matches the BinaryFile transfer, where the payload is a raw stream rather than a
	/// serialized object.
	/// </summary>
	public enum EnumSerializationType {Xml,Binary,File};
	/// <summary>
	/// Serialization types. This attribute is used to synchronize the desktop app and the server.
	/// 
	/// Set the client maxComVersion setting to whatever the server 
	/// needs to communicate with the client (server is backward compatible, but your client
	/// application may want to go ahead).
	/// 
	/// Server is always backwards compatible (ex: comVersion 5 should be able to process comVersion 3, 2 and 1 requests ).
	/// 
	/// </summary>
	public enum SerializationType
	{
		/// <summary>
		/// Serialized binary in a gzip format (default)
		/// </summary>
		BinaryGZip,
		/// <summary>
		/// Serialized xml in a gzip format.
		/// </summary>
		XmlGZip,
		/// <summary>
		/// Serialized binary without compression.
		/// </summary>
		Binary,
		/// <summary>
		/// Serialized xml without compression.
		/// </summary>
		Xml,
		/// <summary>
		/// Serialzied binary in a zip format.
		/// </summary>
		BinaryZip,
	}
}
