/*
 * Checks the message envelope passed between client and server, and the compressed classification
 * cache file. Message builds one Serializable whose arguments hold a timeseries collection and
 * whose result holds a user with a cached-object list. ToStream writes it with the chosen
 * encryption, compression and serialization, and FromStream reads it back, after which
 * AssertSameMessage compares the contents. Further tests check that binary reading refuses a type
 * from another library, and that a session-key message needs the key to be written and read. The
 * last test checks that CompressBody and DecompressBody round-trip a classification list.
 */
using System;
using System.IO;
using System.Runtime.Serialization;
using System.Security.Cryptography;
using DI.Classes;
using LANBEFEN.Application;
using LANBEFEN.BaseClasses.DIClient;
using LANBEFEN.Persistence.Navigation;
using LANBEFEN.Timeseries;
using LANBEFEN.Timeseries.Utility;
using Xunit;

namespace LANBEFEN.Tests
{
    public class WireFormatTests
    {
        // A LoadTimeseries-like request and a login-like reply in one message.
        private static Serializable Message(EnumEncryptionType enc, EnumCompressionType comp, EnumSerializationType ser)
        {
            Timeseries.Timeseries ts = new Timeseries.Timeseries();
            ts.metadata.identifier.id = 42;
            // The NaN checks that a missing value survives both serializers; Assert.Equal on
            // doubles counts NaN as equal to NaN.
            ts.data.vector.values = new[] { 1.5, double.NaN, 3.0 };
            // The end is a PeriodicDate built from the abbreviation "Q" rather than a
            // CalendarDate, so reading must restore both date kinds. Q1 to Q3 gives the three
            // periods checked later.
            ts.data.vector.interval = new Interval(new Frequency(Frequency.FrequencyCode.QUARTERLY),
                new CalendarDate(new DateTime(2020, 1, 1)), new PeriodicDate(new Frequency("Q"), new CalendarDate(new DateTime(2020, 7, 1))));
            TimeseriesCollection tsc = new TimeseriesCollection();
            tsc.add(ts);

            User user = new User();
            user.cachedObjectInfoCollection = new CachedObjectInfoCollection();
            // The type is written as eClassificationObject, and AssertSameMessage expects it to
            // read back equal to CachedObjectType.Classification.
            user.cachedObjectInfoCollection.cachedObjects = new[]
            {
                new CachedObjectInfo { classificationID = 5, filename = "5.xml", cachedObjectType = CachedObjectType.eClassificationObject }
            };

            Serializable s = new Serializable(enc, comp, ser);
            s.ac.Arguments = new object[] { tsc };
            s.ac.Result = user;
            return s;
        }

        private static void AssertSameMessage(Serializable back)
        {
            // The series is found by the id 42 that Message set.
            Timeseries.Timeseries ts = ((TimeseriesCollection)back.ac.Arguments[0]).getSeriesById(42);
            Assert.Equal(new[] { 1.5, double.NaN, 3.0 }, ts.data.vector.values);
            Assert.Equal(3, ts.data.vector.interval.size());
            Assert.Equal(Frequency.FrequencyCode.QUARTERLY, ts.data.vector.interval.frequency.frequencyCode);
            CachedObjectInfo info = ((User)back.ac.Result).cachedObjectInfoCollection.cachedObjects[0];
            Assert.Equal(CachedObjectType.Classification, info.cachedObjectType);
            Assert.Equal("5.xml", info.filename);
        }

        [Theory]
        [InlineData(EnumSerializationType.Xml, EnumCompressionType.None)]
        [InlineData(EnumSerializationType.Xml, EnumCompressionType.Zip)]
        [InlineData(EnumSerializationType.Xml, EnumCompressionType.GZip)]
        [InlineData(EnumSerializationType.Binary, EnumCompressionType.None)]
        [InlineData(EnumSerializationType.Binary, EnumCompressionType.Zip)]
        [InlineData(EnumSerializationType.Binary, EnumCompressionType.GZip)]
        public void MessageRoundTripsWithItsFlagsInFront(EnumSerializationType ser, EnumCompressionType comp)
        {
            // No key is passed because the encryption flag is None.
            Stream stream = Message(EnumEncryptionType.None, comp, ser).ToStream(null, null, new Trace(false));

            // The first three bytes carry the encryption, compression and serialization flags in
            // that order, uncompressed, as the cast enum values.
            byte[] head = new byte[3];
            stream.Read(head, 0, 3);
            Assert.Equal(new[] { (byte)EnumEncryptionType.None, (byte)comp, (byte)ser }, head);

            AssertSameMessage(Serializable.FromStream(stream, null, null, new Trace(false)));
        }

        [Fact]
        public void BinaryMessageHoldingATypeOfAnotherLibraryIsRefused()
        {
            Serializable s = new Serializable(EnumEncryptionType.None, EnumCompressionType.None, EnumSerializationType.Binary);
            // StringCollection comes from a framework library rather than the program's own, so
            // writing succeeds but reading must throw SerializationException.
            s.ac.Result = new System.Collections.Specialized.StringCollection { "GDP" };
            Stream stream = s.ToStream(null, null, new Trace(false));

            Assert.Throws<SerializationException>(() => Serializable.FromStream(stream, null, null, new Trace(false)));
        }

        [Fact]
        public void SessionKeyMessageNeedsTheKeyToBeRead()
        {
            // A freshly generated Triple DES key and IV form the session key shared by the writer
            // and the reader.
            TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider();
            SessionKeyClass key = new SessionKeyClass(des.Key, des.IV);
            Stream stream = Message(EnumEncryptionType.SessionKey, EnumCompressionType.GZip, EnumSerializationType.Xml)
                .ToStream(null, key, new Trace(false));

            AssertSameMessage(Serializable.FromStream(stream, null, key, new Trace(false)));

            // Without the key, reading the session-key message throws ApplicationException, and
            // writing one without the key throws too.
            Assert.Throws<ApplicationException>(() => Serializable.FromStream(stream, null, null, new Trace(false)));
            Assert.Throws<ApplicationException>(() => Message(EnumEncryptionType.SessionKey, EnumCompressionType.None, EnumSerializationType.Xml)
                .ToStream(null, null, new Trace(false)));
        }

        [Fact]
        public void ClassificationCacheFileReadsBack()
        {
            ClassificationList list = new ClassificationList();
            // The list is given an ID and a name; after reading back, its nameEnum is expected to
            // be ClassificationName.Frequency.
            list.ID = (ulong)Navigation.ClassificationName.Frequencies;
            list.name = "Frequency";
            ClassificationListItem item = new ClassificationListItem();
            item.ID = "6";
            item.Name = "Monthly";
            item.DS2KCode = "MONT";
            list.addItem(item);
            XmlSerializable cache = new XmlSerializable();
            cache.Body = list;

            // CompressBody returns a stream that DecompressBody reads straight back, as it would
            // read a cache file.
            Stream file = XmlSerializable.CompressBody(cache);
            ClassificationList back = (ClassificationList)XmlSerializable.DecompressBody(file).Body;

            Assert.Equal(Navigation.ClassificationName.Frequency, back.nameEnum);
            // The read list finds its item through the DS2KCode lookup, by the code "MONT".
            Assert.Equal("Monthly", ((ClassificationListItem)back.HDictionaryByDS2KCode["MONT"]).Name);
        }
    }
}
