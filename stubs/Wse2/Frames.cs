// Part of the web services enhancements stand-in (see WebServicesClientProtocol.cs): the framing
// of one message, the SOAP envelope first, then each attachment. A record is its content type
// (length-prefixed UTF-8) and its bytes (length-prefixed); the message starts with the count.
using System.Collections.Generic;
using System.IO;
using System.Text;
using Microsoft.Web.Services2.Attachments;

namespace Microsoft.Web.Services2
{
    public static class Frames
    {
        public static void Write(Stream output, params IEnumerable<Attachment>[] groups)
        {
            var records = new List<Attachment>();
            foreach (var group in groups) records.AddRange(group);
            var writer = new BinaryWriter(output, Encoding.UTF8);
            writer.Write(records.Count);
            foreach (var record in records)
            {
                var stream = record.Stream;
                var bytes = new byte[stream.Length];
                stream.Position = 0;
                stream.Read(bytes, 0, bytes.Length);
                writer.Write(record.ContentType ?? "");
                writer.Write(bytes.Length);
                writer.Write(bytes);
            }
            writer.Flush();
        }

        /// <summary>Each record's stream is a MemoryStream whose buffer is exactly its bytes and may be read with GetBuffer.</summary>
        public static List<Attachment> Read(Stream input)
        {
            var reader = new BinaryReader(input, Encoding.UTF8);
            var count = reader.ReadInt32();
            var records = new List<Attachment>(count);
            for (var i = 0; i < count; i++)
            {
                var contentType = reader.ReadString();
                var bytes = reader.ReadBytes(reader.ReadInt32());
                records.Add(new Attachment(contentType, new MemoryStream(bytes, 0, bytes.Length, false, true)));
            }
            return records;
        }
    }
}
