/*
 * Generic XML file reader and writer for the config classes, using XmlSerializer for type T.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace GARRALIN.DataInsight.Database.Allatia.Configuration
{
    public class ConfigSerializer<T> : IConfigSerializer<T>
    {
        private readonly XmlSerializer _serializer;

        public ConfigSerializer()
        {
            _serializer = new XmlSerializer(typeof(T));
        }

        public T Read(string filePath)
        {
            // A missing file returns default(T), which is null for the config classes, and callers
            // take that as a cue to write defaults. A file that cannot be deserialized throws.
            if (File.Exists(filePath))
            {
                T result;
                using (var stream = File.OpenRead(filePath))
                {
                    // DTDs are rejected and no external resources are resolved while reading.
                    var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
                    using (var reader = XmlReader.Create(stream, settings))
                    {
                        result = (T)_serializer.Deserialize(reader);
                    }
                    stream.Close();
                }
                return result;
            }
            return default(T);
        }

        public void Write(string filePath, T config)
        {
            var dirName = Path.GetDirectoryName(filePath);
            // Creates the folder first so that a first write can succeed; a bare file name has no
            // directory part and skips this step.
            if (!string.IsNullOrEmpty(dirName) && !Directory.Exists(dirName))
            {
                Directory.CreateDirectory(dirName);
            }

            // FileMode.Create replaces any existing file completely.
            using (var stream = new FileStream(filePath, FileMode.Create, FileAccess.Write))
            {
                var namespaces = new XmlSerializerNamespaces();
                // Mapping the empty prefix to the empty namespace keeps the serializer's default
                // xsi and xsd declarations off the root element.
                namespaces.Add("","");
                _serializer.Serialize(stream, config, namespaces);
                stream.Close();
            }
        }
    }

    internal class CustomXmlTextWriter : XmlTextWriter
    {
        public CustomXmlTextWriter(Stream stream, System.Text.Encoding encoding)
            : base(stream, encoding)
        {
            this.Formatting = System.Xml.Formatting.Indented;
        }

        public override void WriteEndElement()
        {
            // Always full close element: <Element></Element> rather than <Element/>
            this.WriteFullEndElement();
        }
    }
}
