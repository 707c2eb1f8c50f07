/*
 * Supplies the representation properties for cut-out openings, typed to BaseCutOut, with no values
 * beyond OpeningRepresentationProperties. Its only own behaviour is raising the adding and added
 * dialog-page events without adding any pages, and cloning through the copy constructor.
 */
using System;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.Preview;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.Openings
{
	[Serializable()]
	public class CutOutRepresentationProperties : OpeningRepresentationProperties, ICyDialogPageProvider
	{
		#region constructor

		public CutOutRepresentationProperties() : base(typeof(BaseCutOut), 0)
		{
			// no additional properties
		}
		
		public CutOutRepresentationProperties(CutOutRepresentationProperties source) : base(source)
		{
			// no own properties
		}
		#endregion

		#region deserialisation-constructor

		protected CutOutRepresentationProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
		{
			// no additional variables
		}
		#endregion
		
		#region ICyDialogPageProvider Member
		
		/// <summary>
		/// Both events share one args object, and the method always returns true.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			
			this.FireAddingDialogPages(eventArgs);
			
			this.FireAddedDialogPages(eventArgs);
			
			return true;
		}
		#endregion

		#region ICloneable Member
		
		public override object Clone()
		{
			return new CutOutRepresentationProperties(this);
		}
		#endregion
	}
}
