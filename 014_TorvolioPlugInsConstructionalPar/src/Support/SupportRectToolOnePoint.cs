/*
 * Sets up the one-point support tool from stored default support properties, or from a new Beam
 * property set when none exist. It then takes the height from the foil and builds the cursor
 * preview from those properties.
 */
namespace Torvolio.PlugIns.ConstructionalParts.Support
{
	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.Support;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Cursors;
	using Torvolio.CyCore.Tools;
	using Torvolio.CyMath;
	using Torvolio.CySolid;

	/// <summary>
	/// 	Implicit constructing tool for class <see cref="Torvolio.PlugIns.ConstructionalParts.Support.SupportRectTool">SupportRectTool</see>.
	/// </summary>
	public class SupportRectToolOnePoint : SupportToolOnePoint
	{
		public SupportRectToolOnePoint( Document doc, BFoil foil, string undoText, Cursor cursor, ExclusiveMode exclusiveMode )
			: base( doc, foil, undoText, cursor, exclusiveMode )
		{
			this.props = (BaseSupportProperties) Application.BaseProps.FindBaseProperties( typeof( BaseSupport ), 0 );

			// The fallback means props is never null when CreateCursor builds the preview from it.
			if( this.props == null )
			{
				this.props = new BaseSupportProperties( SupportType.Beam, true );
			}

			// init height
			this.props.Height = AECManager.GetHeightFromFoil( document, this.foil );

			// create preview of cursor
			CreateCursor();
		}

	}
}
