/*
 * Converts objects to and from bytes, XML text, files and streams, and frames the message wrapper
 * XmlSerializable, whose Body carries a payload and whose trace field holds a Trace. On the
 * sending side, CompressBody gzips the wrapper's XML, CompressBodyBinary binary-formats only Body
 * with optional zipping, and SerializeBody puts a one-byte SerializationType tag in front of the
 * XML. On the receiving side, DecompressBody reverses the gzip form and DeserializeBody reads the
 * tag to choose BinaryFormatter or XML. The stream helpers leave the caller's stream open, and the
 * MemoryStreams they return are rewound to position 0 so they can be read at once.
 */
using System;
using System.IO;

using System.Collections;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

using System.Xml;
using System.Xml.Serialization;

using System.Security.Cryptography;
using ICSharpCode.SharpZipLib;
using ICSharpCode.SharpZipLib.Zip;
using ICSharpCode.SharpZipLib.GZip;

using LANBEFEN.Timeseries;
using LANBEFEN.Timeseries.Utility;
using LANBEFEN.Timeseries.Auxiliary;
using LANBEFEN.Persistence;
using LANBEFEN.Persistence.Search;
using LANBEFEN.Application;

namespace DI.Classes
{
    /// <summary>
    /// The XmlInclude attributes let XmlSerializer write and read ExceptionInfo, User and
    /// ArgumentsContainer instances held in the Object-typed Body; [Serializable] makes the wrapper
    /// usable with BinaryFormatter in Stream2Object and DeserializeBody.
    /// </summary>
    [System.Serializable]
    [XmlInclude(typeof(ExceptionInfo))]
    [XmlInclude(typeof(User))]
    [XmlInclude(typeof(ArgumentsContainer))]
    public class XmlSerializable
    {
        public Object Body;

        public Trace trace = new Trace();

        /// <summary>
        /// Copies entries into a Hashtable; a repeated key overwrites the earlier value, so entries
        /// a→1 then a→2 yield a→2, and a null list yields null rather than an empty table.
        /// </summary>
        public static Hashtable ListToHashtable(System.Collections.Generic.List<Entry> list)
        {
            if (list == null)
                return null;

            var hashtable = new Hashtable();
            foreach (var entry in list)
                hashtable[entry.Key] = entry.Value;

            return hashtable;
        }

        /// <summary>
        /// Array counterpart of ListToHashtable, with the same null and duplicate-key behaviour.
        /// </summary>
        public static Hashtable ArrayToHashtable(Entry[] list)
        {
            if (list == null)
                return null;

            var hashtable = new Hashtable();
            foreach (var entry in list)
                hashtable[entry.Key] = entry.Value;
            return hashtable;
        }

        /// <summary>
        /// Entry order follows Hashtable enumeration, which is not insertion order; null in gives
        /// null out.
        /// </summary>
        public static System.Collections.Generic.List<Entry> HashtableToList(Hashtable dictionary)
        {
            if (dictionary == null)
                return null;

            var list = new System.Collections.Generic.List<Entry>(dictionary.Count);
            foreach (var key in dictionary.Keys)
                list.Add(new Entry(key, dictionary[key]));

            return list;
        }

        public static Entry[] HashtableToArray(Hashtable dictionary)
        {
            if (dictionary == null)
                return null;

            var list = new Entry[dictionary.Count];
            int i = 0;
            foreach (var key in dictionary.Keys)
                list[i++] = new Entry(key, dictionary[key]);
            return list;
        }

        /// <summary>
        /// BinaryFormatter throws SerializationException when any object in the graph is not marked
        /// serializable; DeserializeFromFile reads the result back.
        /// </summary>
        public static void SerializeToFile(object obj, String fileName)
        {
            FileStream fs = File.OpenWrite(fileName);

            BinaryFormatter binaryformatter = new BinaryFormatter();
            binaryformatter.Serialize(fs, obj);
            fs.Close();
        }

        public static Object DeserializeFromFile(string fileName)
        {
            FileStream fs = File.OpenRead(fileName);

            BinaryFormatter binaryformatter = new BinaryFormatter();
            object obj2 = binaryformatter.Deserialize(fs);
            fs.Close();
            return obj2;
        }

        public static string SerializeToXml(Object obj)
        {
            // The serializer is built from the runtime type, so obj must be non-null and of an
            // XML-serializable type; writing to a StringWriter makes the XML declaration name
            // utf-16.
            XmlSerializer serializer = 
                    new XmlSerializer(obj.GetType());

            TextWriter writer = new StringWriter();
            serializer.Serialize(writer, obj);
            writer.Close();

            return writer.ToString();
        }

        /// <summary>
        /// The StreamWriter is left undisposed, so the stream stays open after writing;
        /// CompressBody then calls Finish on it and SerializeBody rewinds it.
        /// </summary>
        public static void SerializeToXmlStream(System.IO.Stream stream, Object obj)
        {
            XmlSerializer serializer =
                    new XmlSerializer(obj.GetType());

            TextWriter writer = new StreamWriter(stream);
            serializer.Serialize(writer, obj);
        }

        
        /// <summary>
        /// File.Create truncates an existing file, so no leftover bytes from a longer earlier file
        /// remain.
        /// </summary>
        public static void SerializeToXmlFile(object obj, String fileName)
        {
            FileStream fs = File.Create(fileName);

            XmlSerializer serializer =
                    new XmlSerializer(obj.GetType());
            TextWriter writer = new StreamWriter(fs);
            serializer.Serialize(writer, obj);
            writer.Close();
            fs.Close();
        }

        /// <summary>
        /// objectD only supplies the type to read; its own contents are neither read nor filled,
        /// and a new object is returned.
        /// </summary>
        public static Object DeserializeFromXmlFile(Object objectD, string fileName)
        {

            FileStream fs = File.OpenRead(fileName);

            XmlSerializer serializer =
                    new XmlSerializer(objectD.GetType());
            TextReader reader = new StreamReader(fs);
            Object obj = serializer.Deserialize(reader);
            reader.Close();
            fs.Close();

            return obj;
        }

        public static Object DeserializeFromXmlFile(System.Type type, string fileName)
        {

            FileStream fs = File.OpenRead(fileName);

            XmlSerializer serializer =
                    new XmlSerializer(type);
            TextReader reader = new StreamReader(fs);
            Object obj = serializer.Deserialize(reader);
            reader.Close();
            fs.Close();

            return obj;
        }

        /// <summary>
        /// As with the file overload, obj only supplies the type and is not filled.
        /// </summary>
        public static Object DeserializeFromXml(string xml, Object obj)
        {
            XmlSerializer serializer =
                    new XmlSerializer(obj.GetType());
            TextReader reader = new StringReader(xml);
            Object obj2 = serializer.Deserialize(reader);
            reader.Close();

            return obj2;
        }


        public static Object DeserializeFromXml(string xml, System.Type type)
        {
            XmlSerializer serializer =
                    new XmlSerializer(type);
            TextReader reader = new StringReader(xml);
            Object obj = serializer.Deserialize(reader);
            reader.Close();

            return obj;
        }

        // deserialize from an xml a given object
        public static Object DeserializeFromXmlStream(System.IO.Stream stream)
        {
            // The type is fixed to XmlSerializable whatever the stream holds, and the reader is
            // not closed, so the underlying stream stays open.
            XmlSerializer serializer =
                    new XmlSerializer(typeof(DI.Classes.XmlSerializable));
            TextReader reader = new StreamReader(stream);
            Object obj = serializer.Deserialize(reader);

            return obj;
        }

        // serialize and deserialize using the given formatter -----------------------

        public static Byte[] Serialize(Object obj, IFormatter formatter)
        {
            Byte[] buffer = null;

            // ToArray copies the stream contents, so the returned array remains valid after the
            // stream is closed.
            MemoryStream mstream = new MemoryStream();

            formatter.Serialize(mstream, obj);
            buffer = mstream.ToArray();
            mstream.Close();

            return buffer;
        }

        public static Object Deserialize(Byte[] body, IFormatter formatter)
        {
            // A null body yields null without calling the formatter.
            if (body == null)
                return null;

            Object obj = null;

            MemoryStream mstream = new MemoryStream(body);

            obj = formatter.Deserialize(mstream);

            mstream.Close();

            return obj;
        }


        public static System.IO.Stream Object2Stream(Object obj)
        {
            MemoryStream mstream = new MemoryStream();

            BinaryFormatter binaryformatter = new BinaryFormatter();
            binaryformatter.Serialize(mstream, obj);
            // Rewinding lets the caller read the serialized bytes from the start without seeking.
            mstream.Seek(0, SeekOrigin.Begin);

            return mstream;
        }
        

        public static DI.Classes.XmlSerializable Stream2Object(System.IO.Stream stream)
        {
            BinaryFormatter binaryformatter = new BinaryFormatter();
            // Throws InvalidCastException when the stream holds any other type.
            return (DI.Classes.XmlSerializable)binaryformatter.Deserialize(stream);
        }

        /// <summary>
        /// Uses the Zip Compression Library
        /// </summary>
        public static System.IO.Stream CompressBody(DI.Classes.XmlSerializable obj)
        {
            return CompressBody(obj, true);
        }

        public static System.IO.Stream CompressBody(DI.Classes.XmlSerializable obj, bool compress)
        {
            System.IO.Stream stream1;

            // A BinaryFileResponse body is replaced by a fresh wrapper holding only its FileName,
            // so the file data is not serialized; the caller's obj is left untouched, and the new
            // wrapper carries a new Trace instead of the original one.
            if (obj.Body is BinaryFileResponse)
            {
                var c = new XmlSerializable();

                c.Body = ((BinaryFileResponse)obj.Body).FileName;

                obj = c;
            }

            MemoryStream mstream = new MemoryStream();


            // Without compression the result is plain XML with no leading type byte.
            if (compress)
                stream1 = new GZipOutputStream(mstream);
            else
                stream1 = mstream;

            XmlSerializable.SerializeToXmlStream(stream1, obj);
            
            // Finish writes the remaining compressed data and the gzip trailer without closing
            // mstream, which is then rewound for the caller.
            if (compress)
                ((GZipOutputStream)stream1).Finish();

            mstream.Seek(0, SeekOrigin.Begin);

            return mstream;
        }


        public static System.IO.Stream CompressBodyBinary(DI.Classes.XmlSerializable obj, bool compress)
        {
            System.IO.Stream stream1;

            BinaryFormatter binaryformatter = new BinaryFormatter();

            stream1 = new MemoryStream();
            // Only Body is serialized; the wrapper and its trace are left out.
            binaryformatter.Serialize(stream1, obj.Body);

            stream1.Position = 0;

            if (compress)
            {
                // The whole uncompressed payload is copied into one buffer, so memory use is
                // roughly twice the payload while compressing.
                byte[] buffer = new byte[stream1.Length];
                stream1.Read(buffer, 0, buffer.Length);

                stream1 = new System.IO.MemoryStream();
                ZipOutputStream zipStream1 = new ZipOutputStream(stream1);
                // The archive holds a single entry named "-"; a reader must open that entry to
                // reach the BinaryFormatter bytes.
                zipStream1.PutNextEntry(new ZipEntry("-"));

                zipStream1.Write(buffer, 0, buffer.Length);

                // Finish writes the zip central directory without closing the stream, and Position
                // is reset so the caller reads from the start.
                zipStream1.Finish();

                stream1.Position = 0;
            }

            return stream1;
        }

        public static System.IO.Stream SerializeBody(DI.Classes.XmlSerializable obj)
        {


            MemoryStream mstream = new MemoryStream();
            // This first byte is the SerializationType tag that DeserializeBody reads back before
            // the XML.
            mstream.WriteByte((Byte)SerializationType.Xml);

            XmlSerializable.SerializeToXmlStream(mstream, obj);

            mstream.Seek(0, SeekOrigin.Begin);

            return mstream;
        }


        /// <summary>
        /// Uses the Zip Compression Library
        /// </summary>
        public static DI.Classes.XmlSerializable DecompressBody(System.IO.Stream stream)
        {
            // Expects the gzip XML that CompressBody produces with compression on.
            GZipInputStream stream1 = new GZipInputStream(stream);

            XmlSerializable obj = (XmlSerializable) XmlSerializable.DeserializeFromXmlStream(stream1);

            return obj;
        }

        public static DI.Classes.XmlSerializable DeserializeBody(System.IO.Stream stream)
        {
            // Consumes the one-byte tag written by SerializeBody, so the stream must be positioned
            // at that byte.
            SerializationType serializationType = (SerializationType) stream.ReadByte();


            if (serializationType == SerializationType.Binary)
            {
                BinaryFormatter binaryformatter = new BinaryFormatter();
                XmlSerializable obj1 = (XmlSerializable) binaryformatter.Deserialize(stream);
                return obj1;
            }
 
            // Any tag other than Binary falls through to XML, which DeserializeFromXmlStream reads
            // as XmlSerializable.
            XmlSerializable obj = (XmlSerializable) XmlSerializable.DeserializeFromXmlStream(stream);
            return obj;
        }

    }
}
