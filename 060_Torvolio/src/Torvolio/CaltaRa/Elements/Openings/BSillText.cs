/*
 * Provides the sill text element for openings, a child text that adds no fields of its own to
 * BChildText. The constructors pass straight to the base. The two clone methods differ only in
 * whether the copy gets a fresh objectGuid. GetTypeName swaps in sill-specific resource strings
 * for the three default name cases.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyCore;
using Torvolio.CyCore.Text;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements.Roof;

namespace Torvolio.CaltaRa.Elements.Openings
{
	[Serializable()]
	public class BSillText : BChildText
	{
		#region Constructors
		
		public BSillText(Document doc, BaseObject parentObject, IView view, TextProperties properties) : base(doc, parentObject, view, properties, true, typeof(BSillText))
		{
			// no constructor params
		}

		public BSillText(BSillText source) : base(source)
		{
			// nothing to do
		}

		#region Deserialization-Constructor

		protected BSillText(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// no additional variables
		}

		#endregion
		#endregion
		
		#region Copy methods
		
		/// <summary>
		/// Gives the copy made by the copy constructor a new objectGuid, so it does not share an
		/// identity with the source; CloneUndo below assigns no new one.
		/// </summary>
		public override object Clone()
		{
			BSillText clone = new BSillText(this);
			
			// new GUID
			clone.objectGuid = Guid.NewGuid();
			
			return clone;
		}
		
		public override object CloneUndo()
		{
			return new BSillText(this);
		}
		#endregion

		#region public methods
		
		/// <summary>
		/// Any case other than the three default ones goes to the base implementation; placing the
		/// default label first does not change which case is matched.
		/// </summary>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				default:
					return base.GetTypeName(nameCase);
				case TypeNameCase.DefaultSingular:
					return ResourceHelper.GetString("strSillTextSingular");
				case TypeNameCase.DefaultPlural:
					return ResourceHelper.GetString("strSillTextPlural");
				case TypeNameCase.DefaultGenitive:
					return ResourceHelper.GetString("strSillTextGenitive");
			}
		}
		#endregion
	}
}
