/*
 * Dialog data for a foil sub shell that can place its own properties page into a page dialog. The
 * copy constructor lets the base copy constructor run first and then calls CopyValuesTo, which
 * copies objectName and hands off to a private overload with an empty body, so nothing beyond the
 * base state and the name is copied here. Clone goes through the copy constructor.
 */
using System;
using System.Runtime.Serialization;
using System.Drawing.Imaging;
using Infragistics.Win;
using Infragistics.Win.Misc;
using Infragistics.Win.UltraWinEditors;

using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Serialization;

using CyBaseArgumentNullException = Torvolio.PrilaZo.BaseArgumentNullException;
using CyBaseArgumentException = Torvolio.PrilaZo.BaseArgumentException;
using CyClassVersionAttribute = Torvolio.PrilaZo.Attributes.ClassVersionAttribute;

namespace Torvolio.CaltaRa
{
	[Serializable]
	public class FoilSubShellProperties : FoilProperties, ICyDialogPageProvider
	{
		#region Construction and Destruction

		/// <summary>
		/// Passes the BFoilSubShell type and 0 to the base constructor.
		/// </summary>
		public FoilSubShellProperties() : base(typeof(BFoilSubShell), 0)
		{
		}
		
		public FoilSubShellProperties(FoilSubShellProperties source) : base(source)
		{
			if (source == null)
			{
				throw new CyBaseArgumentNullException("source",
				                                      "Trying to initialize a " +
				                                      "'FoilSubShellProperties' object using a null reference.");
			}

			source.CopyValuesTo(this);
		}

		protected FoilSubShellProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		#endregion

		#region Static Methods

		#endregion

		#region Methods

		public override void CopyValuesTo(CyDialogData destination)
		{
			if( destination == null )
			{
				throw new CyBaseArgumentNullException("destination");
			}

			if( destination == this )
			{
				return;
			}

			FoilSubShellProperties properties = destination as FoilSubShellProperties;
			if (properties == null)
			{
				// A destination of any other type is rejected with an exception rather than
				// ignored.
				throw new CyBaseArgumentException("Parameter 'destination' is not of type 'FoilSubShellProperties'.");
			}

			properties.objectName = objectName;
			// Overload resolution picks the private CopyValuesTo(FoilSubShellProperties), the
			// closer match for this argument type, so this line does not recurse into this method.
			CopyValuesTo(properties); // FoilSubShellProperties
		}
		
		// ICyDialogPageProvider
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if( args == null )
			{
				return false;
			}

			// 'FoilSubShellProperties' page
			FoilSubShellPropertiesPage propertiesPage = new FoilSubShellPropertiesPage();
			propertiesPage.ListImage = ResourceHelper.LoadBitmap("imgFoil32");
			propertiesPage.TreeImage = ResourceHelper.LoadBitmap("imgFoil16");
			propertiesPage.SetDataReference(this);
			args.PageDialog.Text = ResourceHelper.GetString("strFoil");
			// The page is nested under the parent node when one is given, otherwise added at the
			// top level of the page container; false is returned only for null args.
			if (args.ParentPageNode != null)
			{
				args.ParentPageNode.PageNodes.Add(propertiesPage);
			}
			else
			{
				args.PageContainer.PageNodes.Add(propertiesPage);
			}
			return true;
		}
		
		public override object Clone()
		{
			// Create a copy of this object and return the result.
			return new FoilSubShellProperties(this);
		}

		private void CopyValuesTo(FoilSubShellProperties destination)
		{
		}

		#endregion
	}
}
