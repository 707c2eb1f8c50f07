/*
 * Turns objects into XML strings and back with XmlSerializer, creating a serializer for the
 * runtime type or the requested type on each call. A shared namespace table maps one empty prefix
 * to an empty namespace, which keeps the default xsi and xsd declarations off the root element.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace MelviZa.Core
{
	internal class XmlSerializationHelper
	{
		private static XmlSerializerNamespaces XmlSerializerNamespaces;

		static XmlSerializationHelper()
		{
			XmlSerializationHelper.XmlSerializerNamespaces = XmlSerializationHelper.CreateNamespaces();
		}

		
		private static XmlSerializerNamespaces CreateNamespaces()
		{
			XmlSerializerNamespaces xmlSerializerNamespaces = new XmlSerializerNamespaces();
			xmlSerializerNamespaces.Add("", "");
			return xmlSerializerNamespaces;
		}

		public static string Serialize(object o)
		{
			// Uses the runtime type of o, so a null argument throws before anything is written.
			XmlSerializer xmlSerializer = new XmlSerializer(o.GetType());
			System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
			using (TextWriter textWriter = new StringWriter(stringBuilder))
			{
				XmlTextWriter xmlTextWriter = new XmlTextWriter(textWriter);
				try
				{
					xmlSerializer.Serialize(xmlTextWriter, o, XmlSerializationHelper.XmlSerializerNamespaces);
					return stringBuilder.ToString();
				}
				finally
				{
					if (xmlTextWriter != null)
					{
						((IDisposable)xmlTextWriter).Dispose();
					}
				}
			}
		}

		/// <summary>
		/// Returns object, which the caller casts to targetType. DTD processing is prohibited and
		/// no resolver is set, so a document containing a DTD throws and no external resources are
		/// loaded.
		/// </summary>
		public static object Deserialize(string xmlString, Type targetType)
		{
			TextReader textReader = new StringReader(xmlString);
			try
			{
				using (XmlTextReader xmlTextReader = new XmlTextReader(textReader))
				{
					xmlTextReader.DtdProcessing = DtdProcessing.Prohibit;
					xmlTextReader.XmlResolver = null;
					XmlSerializer xmlSerializer = new XmlSerializer(targetType);
					object obj = xmlSerializer.Deserialize(xmlTextReader);
					return obj;
				}
			}
			finally
			{
				if (textReader != null)
				{
					textReader.Dispose();
				}
			}
		}
	}
}
