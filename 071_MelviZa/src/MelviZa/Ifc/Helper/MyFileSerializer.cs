/*
 * Lets the devDept file serializer store CustomData objects, which carry only a Description
 * string, through a protobuf-net surrogate. MyFileSerializer registers both types in the
 * serializer model, and the surrogate converts between the two in either direction. Type lookup
 * first tries a case-insensitive Type.GetType and then falls back to the base lookup.
 */
using System;
using System.Text;
using devDept.Serialization;
using ProtoBuf.Meta;
using MelviZa.Core;


namespace MelviZa.Ifc.Helper
{
	public class CustomData
	{
		private    string описание;

		public  CustomData()
		{
		}

		public  string Description
		{
			get { return описание; }
			set { описание = value; }
		} 

		/// <summary>
		/// One line: a StringTable label followed by the description.
		/// </summary>
		public virtual string Dump()
		{
			StringBuilder sb = new StringBuilder();
			StringBuilder stringBuilder = sb.AppendLine(StringTable.Get(2592) + Description);
			return sb.ToString();
		}

		/// <summary>
		/// Virtual so a derived type can return its own surrogate; the implicit conversion below
		/// goes through this method.
		/// </summary>
		public virtual CustomDataSurrogate ConvertToSurrogate()
		{
			return new CustomDataSurrogate(this);
		}
	}

	
	public class CustomDataSurrogate : Surrogate<CustomData>
	{
		public string Description;
		
		public CustomDataSurrogate(CustomData obj)
			: base(obj)
		{
		}

		protected override CustomData ConvertToObject()
		{
			CustomData result;
			result = new CustomData();
			CopyDataToObject(result);
			return result;
		}

		protected override void CopyDataToObject(CustomData cd)
		{
			cd.Description = Description;
		}

		protected override void CopyDataFromObject(CustomData cd)
		{
			Description = cd.Description;
		}

		/// <summary>
		/// Both conversions map null to null.
		/// </summary>
		public static implicit operator CustomData(CustomDataSurrogate surrogate)
		{
			if ((object)surrogate != null)
			{
				return surrogate.ConvertToObject();
			}
			return null;
		}

		public static implicit operator CustomDataSurrogate(CustomData source)
		{
			if (source != null)
			{
				return source.ConvertToSurrogate();
			}
			return null;
		}
	}

	public class MyFileSerializer : FileSerializer
	{
		public MyFileSerializer()
		{
		}

		public MyFileSerializer(contentType contentType)
			: base(contentType)
		{
		}

		protected override void FillModel()
		{
			// Returns early once the model is compiled, so registration happens only before
			// compilation.
			if (base.ModelIsCompiled())
			{
				return;
			}
			base.FillModel();
			base.Model.Add(typeof(CustomData), false).SetSurrogate(typeof(CustomDataSurrogate));
			// The surrogate gets a single field numbered 1 and a before-deserialize callback, both
			// named by StringTable entries. UseConstructor is off because the surrogate has no
			// parameterless constructor.
			MetaType surrogateMetaType = base.Model[typeof(CustomDataSurrogate)].Add(1, StringTable.Get(2621));
			MetaType callbackMetaType = surrogateMetaType.SetCallbacks((string)null, (string)null, StringTable.Get(2644), (string)null);
			surrogateMetaType.UseConstructor = false;
		}

		protected override Type GetTypeForObject(string typeName)
		{
			Type type = Type.GetType(typeName, false, true);
			if (type != null)
			{
				return type;
			}
			return base.GetTypeForObject(typeName);
		}
	}
}
