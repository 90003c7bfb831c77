/*
 * Turns a Body of arguments and a result into a framed byte stream and back, for transport or
 * files. ToStream serializes the object as XML or binary and may compress it with GZip or Zip. It
 * may then encrypt it with a TripleDES session key or RSA public key, and finally prepends three
 * header bytes naming the encryption, compression and serialization choices. FromStream reads
 * those bytes and undoes the steps in reverse order, so the two methods must change together.
 * Binary reading goes through binders that refuse types outside an allowed set. Helpers convert
 * Hashtables to Entry lists and back, and generic methods serialize any object to XML strings,
 * files or streams.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Management;
using System.IO;
using System.Security.Cryptography;
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

using ICSharpCode.SharpZipLib.GZip;
using ICSharpCode.SharpZipLib.Zip;
using LANBEFEN.Application;
using LANBEFEN.Persistence.Navigation;
using LANBEFEN.Timeseries;
using LANBEFEN.Persistence.Search;
using LANBEFEN.BaseClasses.Searching;

namespace DI.Classes
{
	//********************
	//   Entry
	//********************
	public class Entry
	{
		/// <summary>
		/// Key/Value pair standing in for one Hashtable item, since XmlSerializer cannot write
		/// types implementing IDictionary; the conversion helpers in Serializable build and read
		/// these pairs.
		/// </summary>
		public Object Key;
		public Object Value;

		public Entry() //must have default empty constructor for xmlserialization
		{}

		public Entry(Object key, Object value)
		{
			Key = key;
			Value = value;
		}

	} // class Entry

	//********************
	//   Body
	//********************
	// Wrapper class for objects being serialized

	[Serializable]
	[XmlInclude(typeof(VisibleNodes))]
	[XmlInclude(typeof(FavoritesRequest))]
	[XmlInclude(typeof(FavoritesResponse))]
	[XmlInclude(typeof(CountryExplorer))]
	[XmlInclude(typeof(SessionKeyClass))]
	[XmlInclude(typeof(TimeseriesCollection))]
	[XmlInclude(typeof(TimeseriesOptions))]
	[XmlInclude(typeof(CountryExplorer))]
	[XmlInclude(typeof(GetCountriesResponse))]
	[XmlInclude(typeof(SIAccess.MisaTro.SecuritiesInsight.Dictionaries))]
	[XmlInclude(typeof(SIAccess.MisaTro.SecuritiesInsight.SIFindCompaniesResult))]
	[XmlInclude(typeof(TablesExplorerResponse))]
	[XmlInclude(typeof(SIAccess.MisaTro.SecuritiesInsight.SISearchResult2))]
	[XmlInclude(typeof(LANBEFEN.BaseClasses.DIDesktopGlobalsData))]
	[XmlInclude(typeof(TimeseriesRequest))]
	[XmlInclude(typeof(TimeseriesResponse))]
	[XmlInclude(typeof(LANBEFEN.BaseClasses.DIClient.CategorySavedSearch))]
	[XmlInclude(typeof(LANBEFEN.BaseClasses.DIClient.CategorySavedSearchID[]))]
	[XmlInclude(typeof(LANBEFEN.BaseClasses.DIClient.CategorySavedSearchID))]
	[XmlInclude(typeof(LoginParameters))]
	[XmlInclude(typeof(VisibleNode))]
	[XmlInclude(typeof(ClassificationTree))]
	[XmlInclude(typeof(BinaryFileResponse))]
	[XmlInclude(typeof(GetDictionariesTimestampsData))]
	[XmlInclude(typeof(DictionaryUpdateData))]
	[XmlInclude(typeof(UserProfile))]
	[XmlInclude(typeof(SIAccess.MisaTro.SecuritiesInsight.SISearchResult))]
	[XmlInclude(typeof(Dictionaries))]
	[XmlInclude(typeof(Null))]
	[XmlInclude(typeof(DataGroups))]
	[XmlInclude(typeof(Navigation))]
	[XmlInclude(typeof(AttributeDictionary))]
	[XmlInclude(typeof(AttributeDictionaryItem))]
	[XmlInclude(typeof(DatagroupAttributeName))]
	[XmlInclude(typeof(Search))]
	[XmlInclude(typeof(SearchIndex))]
	[XmlInclude(typeof(SearchCount))]
	[XmlInclude(typeof(SearchWithinResults))]
	[XmlInclude(typeof(TablesExplorerRequest))]
	public class Body
	{
		// Both fields are typed Object, so XmlSerializer needs every runtime type stored here
		// listed in the XmlInclude attributes above; storing an unlisted type makes XML
		// serialization throw InvalidOperationException.
		public Object[] Arguments = null;
		public Object Result = null;

	} // class Body	

	//********************
	//   BinaryFileResponse
	//********************
	[Serializable]
	public class BinaryFileResponse
	{
		public string FileName= null;
		/// <summary>
		/// XmlIgnore keeps the bytes out of XML output, so the content only survives the Binary
		/// serialization path; after an XML round trip this field is null.
		/// </summary>
		[XmlIgnore]	public byte[] BinaryContent = null;
		public BinaryFileResponse()
		{
		}
		public BinaryFileResponse( string fileName, byte[] binaryContent )
		{
			FileName = fileName;
			BinaryContent = binaryContent;
		}

	}
	
	#region serializable
	//********************
	//   Serializable
	//********************
	[Serializable]
    [XmlInclude(typeof(ExceptionInfo))]
    [XmlInclude(typeof(Body))]
	[XmlInclude(typeof(User))]
	public class Serializable
	{
		/// <summary>
		/// The three format flags are private and NonSerialized, so neither formatter writes them
		/// into the body; ToStream carries them in the header bytes and FromStream restores them
		/// from there.
		/// </summary>
		[NonSerialized]
		private EnumSerializationType SerializationType;
		[NonSerialized]
		private EnumCompressionType CompressionType;
		[NonSerialized]
		private EnumEncryptionType EncryptionType;

		/// <summary>
		/// Payload written by both formatters; FromStream copies only this field from the
		/// deserialized object into an instance whose flags come from the header.
		/// </summary>
		public Body ac = new Body();

		/// <summary>
		/// These defaults (no encryption, GZip, XML) also apply to every instance XmlSerializer
		/// creates while reading.
		/// </summary>
		public Serializable() // must have default empty constructor for xmlserialization
		{
			EncryptionType = EnumEncryptionType.None;
			CompressionType = EnumCompressionType.GZip;
			SerializationType = EnumSerializationType.Xml;
		}

		public Serializable(EnumEncryptionType encryptionType, EnumCompressionType compressionType, EnumSerializationType serializationType)
		{
			EncryptionType = encryptionType;
			CompressionType = compressionType;
			SerializationType = serializationType;
		}

		/// <summary>
		/// Copies the choice from each attribute; passing a null attribute makes this constructor
		/// throw NullReferenceException.
		/// </summary>
		public Serializable(EncryptionAttribute encryptionAttribute, CompressionAttribute compressionAttribute, SerializationAttribute serializationAttribute)
		{
			EncryptionType = encryptionAttribute.EncryptionType;
			CompressionType = compressionAttribute.CompressionType;
			SerializationType = serializationAttribute.SerializationType;
		}

		/// <summary>
		/// Duplicate keys collapse with the last value winning, a null Key makes the Hashtable
		/// throw, and a null list returns null rather than an empty table.
		/// </summary>
		public static Hashtable ListToHashtable(List<Entry> list)
		{
			if (list != null)
			{
				Hashtable hashtable = new Hashtable();
				foreach (Entry entry in list)
				{
					hashtable[entry.Key] = entry.Value;
				}
				return hashtable;
			}
			else
			{
				return null;
			}
		}

		/// <summary>
		/// Array counterpart of ListToHashtable, with the same rules for duplicate keys, null keys
		/// and null input.
		/// </summary>
		public static Hashtable ArrayToHashtable(Entry[] list)
		{
			if (list != null)
			{
				Hashtable hashtable = new Hashtable();
				foreach (Entry entry in list)
				{
					hashtable[entry.Key] = entry.Value;
				}
				return hashtable;
			}
			else
			{
				return null;
			}
		}

		/// <summary>
		/// Entry order follows Hashtable enumeration, which is not insertion order; a null table
		/// gives null.
		/// </summary>
		public static List<Entry> HashtableToList(Hashtable dictionary)
		{
			if (dictionary != null)
			{
				List<Entry> list = new List<Entry>(dictionary.Count);
				foreach (Object oKey in dictionary.Keys)
				{
					list.Add(new Entry(oKey, dictionary[oKey]));
				}
				return list;
			}
			else
			{
				return null;
			}
		}

		/// <summary>
		/// Fills a pre-sized array slot by slot; a table with 3 keys yields exactly 3 Entries at
		/// indexes 0 to 2, and a null table gives null.
		/// </summary>
		public static Entry[] HashtableToArray(Hashtable dictionary)
		{
			if (dictionary != null)
			{
				Entry[] list = new Entry[dictionary.Count];
				int iCounter = 0;
				foreach (Object oKey in dictionary.Keys)
				{
					list[iCounter++] = new Entry(oKey, dictionary[oKey]);
				}
				return list;
			}
			else
			{
				return null;
			}
		}

		// only primitive arrays (the encrypted chunks) may be read from the stream
		private sealed class NoTypesBinder : System.Runtime.Serialization.SerializationBinder
		{
			/// <summary>
			/// Refuses every type the formatter asks it to resolve, so any stream content that
			/// needs type binding fails with SerializationException.
			/// </summary>
			public override Type BindToType(string assemblyName, string typeName)
			{
				throw new System.Runtime.Serialization.SerializationException("Unexpected type in stream: " + typeName);
			}
		}

		// only the message types of this library, and the framework types they hold, may be read
		private sealed class WireTypesBinder : System.Runtime.Serialization.SerializationBinder
		{
			public override Type BindToType(string assemblyName, string typeName)
			{
				// Resolves the name as written in the stream; a type that cannot be loaded yields
				// null and is refused like a disallowed one.
				Type type = Type.GetType(typeName + ", " + assemblyName);
				if (type == null || !IsWireType(type))
					throw new System.Runtime.Serialization.SerializationException("Unexpected type in stream: " + typeName);
				return type;
			}

			private static bool IsWireType(Type type)
			{
				// Arrays are judged by their element type and generics only as List<T> of an
				// allowed T, recursively: List<Entry>[] passes because Entry is in this assembly,
				// while Dictionary<string,int> fails because only List<> is accepted as a generic
				// definition.
				if (type.IsArray)
					return IsWireType(type.GetElementType());
				if (type.IsGenericType)
					return type.GetGenericTypeDefinition() == typeof(List<>) && IsWireType(type.GetGenericArguments()[0]);
				// Leaf types pass when they come from the same assembly as Serializable, are
				// primitive or string, or are ArrayList, Hashtable or RSAParameters.
				return type.Assembly == typeof(Serializable).Assembly || type.IsPrimitive || type == typeof(string)
					|| type == typeof(ArrayList) || type == typeof(Hashtable) || type == typeof(RSAParameters);
			}
		}

		#region serializers

		public Stream ToXmlStream()
		{
			return ToXmlStream(null);
		}

		/// <summary>
		/// Creates a MemoryStream when none is given and rewinds the stream to 0 after writing, so
		/// callers can read the result or take its Length at once.
		/// </summary>
		private Stream ToXmlStream(Stream outputStream)
		{
			if (outputStream == null)
			{
				outputStream = new MemoryStream();
			}

			XmlSerializer serializer = new XmlSerializer(typeof(Serializable));
			TextWriter streamWriter = new StreamWriter(outputStream);
			serializer.Serialize(streamWriter, this);
			outputStream.Position = 0;

			return outputStream;
		}

		/// <summary>
		/// Reads from the stream's current position, so the caller must have it positioned at the
		/// start of the XML.
		/// </summary>
		public static Serializable FromXmlStream(Stream stream)
		{
			XmlSerializer serializer = new XmlSerializer(typeof(Serializable));
			TextReader streamReader = new StreamReader(stream);
			Serializable serializable = (Serializable)serializer.Deserialize(streamReader);

			return serializable;
		}

		public Stream ToBinaryStream()
		{
			return ToBinaryStream(null);
		}

		/// <summary>
		/// Writes this whole object, including ac, with BinaryFormatter; the NonSerialized flags
		/// are left out and the stream is rewound to 0.
		/// </summary>
		private Stream ToBinaryStream(Stream output_stream)
		{
			if (output_stream == null)
			{
				output_stream = new MemoryStream();
			}

			BinaryFormatter binaryFormatter = new BinaryFormatter();
			binaryFormatter.Serialize(output_stream, this);
			output_stream.Position = 0;

			return output_stream;
		}

		/// <summary>
		/// WireTypesBinder makes any type outside the allowed set throw SerializationException
		/// instead of being created.
		/// </summary>
		public static Serializable FromBinaryStream(Stream streamInput)
		{
			BinaryFormatter binaryFormatter = new BinaryFormatter();
			binaryFormatter.Binder = new WireTypesBinder();
			object obj = binaryFormatter.Deserialize(streamInput);

			return ((Serializable)obj);
		}

		#endregion // // serializers

		#region compressors
		public static Stream compressZip(Stream streamOutput)
		{

			// Copies the bytes from the current position into a buffer sized by Length; ToStream
			// hands over a stream rewound to 0, so the whole serialized body is taken.
			byte[] buffer = new Byte[streamOutput.Length];
			streamOutput.Read(buffer, 0, buffer.Length);

			streamOutput = new MemoryStream();
			ZipOutputStream stream2 = new ZipOutputStream(streamOutput);

			// Packs the data as a single entry named "-"; decompressZip reads only the first
			// entry, so data in any further entry would be lost on read.
			stream2.PutNextEntry(new ZipEntry("-"));
			stream2.Write(buffer, 0, buffer.Length);
			// Finish completes the archive, and the same MemoryStream is then rewound to 0 and
			// returned.
			stream2.Finish();
			streamOutput.Position = 0;

			return streamOutput;
		}

		public static Stream decompressZip(Stream streamInput)
		{
			ZipInputStream stream1 = new ZipInputStream(streamInput);

			// The buffer size comes from the entry's recorded Size, so the result holds exactly
			// the first entry's bytes.
			ZipEntry zipEntries = stream1.GetNextEntry();
			byte[] buffer = new byte[zipEntries.Size];

			// the zip stream sometimes reads fewer bytes than requested,
			// so keep reading until the buffer is full
			Int32 read = 0;
			while (read < buffer.Length)
			{
				Int32 count = stream1.Read(buffer, read, buffer.Length - read);
				if (count <= 0)
					throw new EndOfStreamException("Zip entry is shorter than its declared size");
				read += count;
			}

			// Copies into a fresh MemoryStream so later steps get a seekable stream with a Length.
			streamInput = new MemoryStream();
			streamInput.Write(buffer, 0, buffer.Length);
			streamInput.Position = 0;

			return streamInput;
		}

		public static Stream compressGZip(Stream stream)
		{
			Stream streamOutput = new MemoryStream();
			GZipOutputStream gzipStreamOut = new GZipOutputStream(streamOutput);

			// Copies the input from its current position into a buffer sized by Length and
			// deflates it; Finish completes the GZip data so the MemoryStream can be rewound and
			// returned.
			byte[] buffer = new Byte[stream.Length];
			stream.Read(buffer, 0, (int)stream.Length);

			gzipStreamOut.Write(buffer, 0, buffer.Length);
			gzipStreamOut.Finish();
			streamOutput.Position = 0;

			return streamOutput;
		}

		public static Stream decompressGZip(Stream stream)
		{
			Stream gzipStreamIn = new GZipInputStream(stream);
			// Copied out, since the inflating stream has no Length for the steps after it.
			MemoryStream streamOutput = new MemoryStream();
			gzipStreamIn.CopyTo(streamOutput);
			streamOutput.Position = 0;
			return streamOutput;
		}

		#endregion // compressors

		#region conversion

		/// <summary>
		/// Shortcut that lets the full overload create a new MemoryStream for the result.
		/// </summary>
		public Stream ToStream(RSACryptoServiceProvider rsaProvider, SessionKeyClass sessionKey, Trace trace)
		{
			return ToStream(null, rsaProvider, sessionKey, trace);
		}

		/// <summary>
		/// Output layout is byte 0 encryption, byte 1 compression, byte 2 serialization, then the
		/// payload; the defaults give the header None, GZip, Xml followed by gzipped XML. trace
		/// must not be null when any traced step runs, and each traced step logs its seconds and
		/// the resulting size.
		/// </summary>
		public Stream ToStream(Stream output_stream, RSACryptoServiceProvider rsaProvider, SessionKeyClass sessionKey, Trace trace)
		{
			Stream instreamTmp;
			DateTime start;
			TimeSpan timeSpan;

			// STEP 1: serialize

			if (SerializationType == EnumSerializationType.Xml)
			{
				start = DateTime.Now;
				instreamTmp = ToXmlStream();
				timeSpan = DateTime.Now - start;
				trace.add("Serialization/Xml: " + timeSpan.TotalSeconds);
				trace.add("StreamSize: " + instreamTmp.Length);
			}
			else if (SerializationType == EnumSerializationType.Binary)
			{
				start = DateTime.Now;
				instreamTmp = ToBinaryStream();
				timeSpan = DateTime.Now - start;
				trace.add("Serialization/Binary: " + timeSpan.TotalSeconds);
				trace.add("StreamSize: " + instreamTmp.Length);
			}
			else if (SerializationType == EnumSerializationType.File)
			{
				// File is written as XML, like Xml but without timing; FromStream reads both the
				// same way.
				instreamTmp = ToXmlStream();
			}
			else
				throw new NotImplementedException();

			// STEP 2: compress string into a some Stream
			if (CompressionType == EnumCompressionType.GZip)
			{
				start = DateTime.Now;
				// Compression runs before encryption, and FromStream decrypts first and
				// decompresses second, so the two orders must stay mirrored.
				instreamTmp = compressGZip(instreamTmp);
				timeSpan = DateTime.Now - start;
				trace.add("Compression/GZip: " + timeSpan.TotalSeconds);
				trace.add("StreamSize: " + instreamTmp.Length);
			}
			else if (CompressionType == EnumCompressionType.Zip)
			{
				start = DateTime.Now;
				instreamTmp = compressZip(instreamTmp);
				timeSpan = DateTime.Now - start;
				trace.add("Compression/Zip: " + timeSpan.TotalSeconds);
				trace.add("StreamSize: " + instreamTmp.Length);
			}
			else if (CompressionType == EnumCompressionType.None)
			{
				// do nothing
			}
			else
				throw new NotImplementedException();

			// STEP 3: encrypt
			if (EncryptionType == EnumEncryptionType.SessionKey)
			{
				if (sessionKey != null)
				{
					start = DateTime.Now;
					TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
					// The CryptoStream in Read mode encrypts as CopyTo pulls from the compressed
					// stream and adds the final padded block; the key and IV must suit TripleDES
					// (16 or 24 byte key, 8 byte IV) or CreateEncryptor throws.
					Stream cryptoStream = new CryptoStream(instreamTmp, des.CreateEncryptor(sessionKey.key, sessionKey.iv), CryptoStreamMode.Read);
					instreamTmp = new MemoryStream();
					cryptoStream.CopyTo(instreamTmp);
					instreamTmp.Position = 0;
					timeSpan = DateTime.Now - start;
					trace.add("Encryption/SessionKey: " + timeSpan.TotalSeconds);
					trace.add("StreamSize: " + instreamTmp.Length);
				}
				else
				{
					throw new ApplicationException("SessionKey encryption requested while SessionKey is null");
				}
			}
			else if (EncryptionType == EnumEncryptionType.PublicKey)
			{
				if (rsaProvider != null)
				{
					BinaryFormatter formatter = new BinaryFormatter();
					// Reads from the current position, which every earlier step leaves at 0, so
					// the whole compressed payload is taken.
					byte[] data = new byte[instreamTmp.Length];
					instreamTmp.Read(data, 0, data.Length);
					ArrayList chunks = new ArrayList();
					// Splits the data into blocks of at most 117 bytes, each encrypted separately
					// with PKCS#1 v1.5 padding (false); 250 bytes become chunks of 117, 117 and
					// 16, each giving one ciphertext block.
					for (int offset = 0; offset < data.Length; offset += 117) // for 1024 bits key
					{
						Int32 chunkSize = 117;
						if (offset + chunkSize > data.Length) chunkSize = data.Length - offset;
						byte[] temp = new byte[chunkSize];
						System.Array.Copy(data, offset, temp, 0, chunkSize);
						chunks.Add(rsaProvider.Encrypt(temp, false));
					}
					instreamTmp = new MemoryStream();
					// The chunks are stored as a byte[][] through BinaryFormatter, which
					// FromStream reads back under NoTypesBinder; this step is not traced.
					formatter.Serialize(instreamTmp, chunks.ToArray(typeof(byte[])));
					instreamTmp.Position = 0;
				}
				else
				{
					throw new ApplicationException("PublicKey encryption requested while RSA provider is null");
				}
			}
			else if (EncryptionType == EnumEncryptionType.None)
			{
				// do nothing
			}
			else
				throw new NotImplementedException();

			// STEP 4: assemble resulting stream
			Stream outstream = null;
			// With a caller stream, the header and payload are written at its current position,
			// yet the stream is still rewound to 0 at the end.
			if (output_stream == null)
				outstream = new MemoryStream();
			else
				outstream = output_stream;

			// Each enum is cast to one byte, so its values must fit 0 to 255; FromStream casts
			// these bytes straight back.
			outstream.WriteByte((byte)EncryptionType);
			outstream.WriteByte((byte)CompressionType);
			// Every branch above leaves instreamTmp as a MemoryStream, which the cast in the next
			// statement requires.
			outstream.WriteByte((byte)SerializationType);
			((MemoryStream)instreamTmp).WriteTo(outstream);
			outstream.Position = 0;

			// STEP 5: return resulting stream
			return outstream;
		}

		/// <summary>
		/// No keys are passed, so only None encryption works here; SessionKey or PublicKey flags
		/// make ToStream throw ApplicationException.
		/// </summary>
		public Stream ToStream()
		{
			Trace trace = new Trace(false);

			return ToStream(null, null, null, trace);
		}

		/// <summary>
		/// Writes into the caller's stream and leaves it rewound to 0, with the same key limits as
		/// ToStream().
		/// </summary>
		public void ToStream(Stream stream)
		{
			Trace trace = new Trace(false);

			ToStream(stream, null, null, trace);
		}

		/// <summary>
		/// Needs a seekable stream, since it rewinds to 0 before reading the three header bytes; a
		/// header byte matching no known value of its enum reaches the final else of its step and
		/// throws ApplicationException.
		/// </summary>
		public static Serializable FromStream(Stream inputStream, RSACryptoServiceProvider rsaProvider, SessionKeyClass sessionKey, Trace trace)
		{
			// STEP 0: trace
			inputStream.Position = 0;
			trace.add("StreamSize: " + inputStream.Length);

			// STEP 1: read flags
			Serializable serializable = new Serializable();
			// Flags are read into a fresh instance so they come from the data, not from the
			// constructor defaults.
			serializable.EncryptionType = (EnumEncryptionType)inputStream.ReadByte();
			serializable.CompressionType = (EnumCompressionType)inputStream.ReadByte();
			serializable.SerializationType = (EnumSerializationType)inputStream.ReadByte();

			// STEP 2: decrypt
			if (serializable.EncryptionType == EnumEncryptionType.PublicKey)
			{
				if (rsaProvider != null)
				{
					DateTime start;
					TimeSpan timeSpan;

					start = DateTime.Now;
					BinaryFormatter formatter = new BinaryFormatter();
					formatter.Binder = new NoTypesBinder();
					// Each chunk is decrypted separately and the plain blocks are concatenated in
					// order, rebuilding the compressed payload.
					byte[][] chunks = (byte[][])formatter.Deserialize(inputStream);
					inputStream = new MemoryStream();
					foreach (byte[] chunk in chunks)
					{
						byte[] temp = rsaProvider.Decrypt(chunk, false);
						inputStream.Write(temp, 0, temp.Length);
					}
					inputStream.Position = 0;
					timeSpan = DateTime.Now - start;
					trace.add("Decryption/PublicKey: " + timeSpan.TotalSeconds);
					trace.add("StreamSize: " + inputStream.Length);
				}
			}
			else if (serializable.EncryptionType == EnumEncryptionType.SessionKey)
			{
				if (sessionKey != null)
				{
					DateTime start;
					TimeSpan timeSpan;

					start = DateTime.Now;
					TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
					// Needs the same key and IV that ToStream used; CopyTo pulls the data through
					// the decryptor, which strips the padding.
					Stream cryptoStream = new CryptoStream(inputStream, des.CreateDecryptor(sessionKey.key, sessionKey.iv), CryptoStreamMode.Read);
					inputStream = new MemoryStream();
					cryptoStream.CopyTo(inputStream);
					inputStream.Position = 0;
					timeSpan = DateTime.Now - start;
					trace.add("Decryption/SessionKey: " + timeSpan.TotalSeconds);
					trace.add("StreamSize: " + inputStream.Length);
				}
				else
				{
					throw new ApplicationException("SessionKey encryption requested while SessionKey is null");
				}
			}
			else if (serializable.EncryptionType == EnumEncryptionType.None)
			{
				// do nothing
			}
			else
			{
				throw new ApplicationException("Unknown encryption type or bad file contents");
			}

			// STEP 3: decompress
			if (serializable.CompressionType == EnumCompressionType.Zip)
			{
				DateTime start;
				TimeSpan timeSpan;

				start = DateTime.Now;
				inputStream = decompressZip(inputStream);
				timeSpan = DateTime.Now - start;
				trace.add("Decompression/Zip: " + timeSpan.TotalSeconds);
				trace.add("StreamSize: " + inputStream.Length);
			}
			else if (serializable.CompressionType == EnumCompressionType.GZip)
			{
				DateTime start;
				TimeSpan timeSpan;

				start = DateTime.Now;
				inputStream = decompressGZip(inputStream);
				timeSpan = DateTime.Now - start;
				trace.add("Decompression/GZip: " + timeSpan.TotalSeconds);
				trace.add("StreamSize: " + inputStream.Length);
			}
			else if (serializable.CompressionType == EnumCompressionType.None)
			{
				// do nothing
			}
			else
			{
				throw new ApplicationException("Unknown compression type or bad file contents");
			}

			// STEP 4: deserialize
			if (serializable.SerializationType == EnumSerializationType.Xml || serializable.SerializationType == EnumSerializationType.File)
			{
				DateTime start;
				TimeSpan timeSpan;

				start = DateTime.Now;
				// Only ac is taken from the XML result, whose own flags are constructor defaults;
				// the header flags stay on serializable.
				serializable.ac = ((Serializable)FromXmlStream(inputStream)).ac;
				timeSpan = DateTime.Now - start;
				trace.add("Deserialization/Xml: " + timeSpan.TotalSeconds);
				trace.add("StreamSize: " + inputStream.Length);
			}
			else if (serializable.SerializationType == EnumSerializationType.Binary)
			{
				DateTime start;
				TimeSpan timeSpan;

				start = DateTime.Now;
				BinaryFormatter formatter = new BinaryFormatter();
				// Uses the same binder as FromBinaryStream, refusing types outside the allowed
				// set.
				formatter.Binder = new WireTypesBinder();
				serializable.ac = ((Serializable)formatter.Deserialize(inputStream)).ac;
				timeSpan = DateTime.Now - start;
				trace.add("Deserialization/Binary: " + timeSpan.TotalSeconds);
				trace.add("StreamSize: " + inputStream.Length);
			}
			else
			{
				throw new ApplicationException("Unknown serialization type or bad file contents");
			}

			// STEP 5: return
			return serializable;
		}

		public static Serializable FromStream(Stream stream)
		{
			// No keys are passed, so SessionKey data throws ApplicationException here.
			Trace trace = new Trace(false);
			return FromStream(stream, null, null, trace);
		}
		#endregion // conversion

		#region general serializers

		/// <summary>
		/// General helper for any type XmlSerializer can handle, with no header or compression; the
		/// caller casts the returned object.
		/// </summary>
		public static Object DeserializeFromXml(string xml, Type type)
		{
			XmlSerializer oXmlSerializer = new XmlSerializer(type);
			TextReader stringReader = new StringReader(xml);
			Object obj = oXmlSerializer.Deserialize(stringReader);
			stringReader.Close();
			return obj;
		}

		public static string SerializeToXml(Object obj)
		{
			XmlSerializer oXmlSerializer = new XmlSerializer(obj.GetType());
			TextWriter stringWriter = new StringWriter();
			// Forces LF line endings, so the produced text is the same on every platform.
			stringWriter.NewLine = "\n";
			oXmlSerializer.Serialize(stringWriter, obj);
			stringWriter.Close();
			return stringWriter.ToString();
		}

		public static void SerializeToXmlFile(Object obj, string fileName)
		{
			// File.Create overwrites an existing file; the file stream is closed inside
			// SerializeToXmlStream.
			FileStream f_stream = File.Create(fileName);
			SerializeToXmlStream(f_stream, obj);

		}

		/// <summary>
		/// Closes both the writer and the caller's stream, so the stream cannot be used afterward.
		/// </summary>
		public static void SerializeToXmlStream(Stream output_stream, Object obj)
		{
			XmlSerializer oXmlSerializer = new XmlSerializer(obj.GetType());

			TextWriter stringWriter = new StreamWriter(output_stream);
			oXmlSerializer.Serialize(stringWriter, obj);
			stringWriter.Close();
			output_stream.Close();
		}

		/// <summary>
		/// The file stream is closed by DeserializeFromXmlStream once reading ends.
		/// </summary>
		public static Object DeserializeFromXmlFile(Type type, string fileName)
		{
			FileStream f_stream = File.OpenRead(fileName);
			return DeserializeFromXmlStream(type, f_stream);
		}

		/// <summary>
		/// Closes the caller's stream after reading, as SerializeToXmlStream does after writing.
		/// </summary>
		public static Object DeserializeFromXmlStream(Type type, Stream input_stream)
		{
			XmlSerializer oXmlSerializer = new XmlSerializer(type);

			TextReader stringReader = new StreamReader(input_stream);
			Object obj = oXmlSerializer.Deserialize(stringReader);
			stringReader.Close();
			input_stream.Close();
			return obj;
		}
		#endregion general serializers
	} // class Serializable

	#endregion

} // namespace
