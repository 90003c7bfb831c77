/*
 * Defines an XML layout whose root holds template and user elements, with templates holding
 * tableset and bank elements. Test builds one sample of each kind and sends it through XML and
 * back.
 */
using System;
using System.Collections;
using System.Xml.Serialization;
using DI.Classes;

namespace ZALVINOR.DataInsight.Xml
{
	public class banks4users
	{
		/// <summary>
		/// Two XmlElement attributes let one untyped ArrayList carry both kinds, each item written
		/// under the element name matching its runtime type.
		/// </summary>
		[XmlElement(ElementName = "template", Type = typeof(template))]
		[XmlElement(ElementName = "user", Type = typeof(user))]
		public ArrayList collection = new ArrayList();

		private static void Test()
		{
			banks4users test = new banks4users();
			template tmp = new template();

			tmp.name = "tableset_test";

			tableset ts = new tableset();
			ts.name = "USPR";
			tmp.collection.Add(ts);

			bank tsbank = new bank();
			tsbank.name = "USPRICE";
			tsbank.name2 = "@USPRICE";
			tmp.collection.Add(tsbank);

			test.collection.Add(tmp);

			user u = new user();
			u.name = "user";
			u.template = "tableset_test";

			test.collection.Add(u);

			// Serializes the sample to XML and reads it back into a new object, exercising every
			// element mapping declared above.
			banks4users test2 = (banks4users)Serializable.DeserializeFromXml(Serializable.SerializeToXml(test), typeof(banks4users));
		}
	}

	public class template
	{
		[XmlAttribute()]
		public String name;

		[XmlElement(typeof(tableset))]
		[XmlElement(typeof(bank))]
		public ArrayList collection = new ArrayList();
	}

	public class tableset
	{
		[XmlAttribute()]
		public String name;

		[XmlAttribute()]
		public bool ghosted;

		[XmlAttribute()]
		public bool ppv;

		[XmlAttribute()]
		public String billing_codes;
	}
}
