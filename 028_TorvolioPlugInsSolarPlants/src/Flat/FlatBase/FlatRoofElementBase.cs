/*
 * Row element of a flat-roof solar area that, when 2D labels are inserted, places a module-number
 * text at each field of its own grid row that holds a module. Insert2DRepLabels follows the chain
 * from the row properties to the parent area, then its properties, then its GridFlex grid. It
 * returns without drawing if any link is missing or the view is not a visible Form. A Graphics
 * object from the form is used only to measure label boxes and is disposed in the finally block.
 */
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyCore.V2D;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;

namespace Torvolio.PlugIns.SolarPlants.Flat.FlatBase
{
	public class FlatRoofElementBase : SolarModulRowElement
	{
		public FlatRoofElementBase( Document doc, SolarModulRowProperties props )
			: base( doc, props )
		{
		}

		public FlatRoofElementBase( SolarModulRowElement source )
			: base( source )
		{
		}

		public FlatRoofElementBase( SerializationInfo info, StreamingContext context )
			: base( info, context )
		{
		}

		#region ModuleNumbers

		protected override void Insert2DRepLabels( ViewMan2D viewMan2D )
		{
			SolarModulRowProperties props = this.RowProps as SolarModulRowProperties;
			if ( props == null )
			{
				return;
			}
			BaseSolarArea parentArea = ParentAreaElement;
			if ( parentArea == null )
			{
				return;
			}
			SolarAreaProperties areaProps = parentArea.Props;
			if ( areaProps == null )
			{
				return;
			}
			GridFlex grid = areaProps.Grid as GridFlex;
			if ( grid == null )
			{
				return;
			}
			Form form = viewMan2D.View as Form;
			if ( form == null || !form.Visible )
			{
				return;
			}
			// Created only to measure text, and disposed in finally even when the method returns
			// early below.
			Graphics g = form.CreateGraphics();
			try
			{
				int cntFieldX = grid.FieldCountX;
				int cntFieldY = grid.FieldCountY;
				// A grid with no columns or no rows gets no labels.
				if ( cntFieldX <= 0 || cntFieldY <= 0 )
				{
					return;
				}

				for ( int fieldNr = 0; fieldNr < cntFieldX; ++fieldNr )
				{
					// The row index picks the single grid row this element labels, and the loop
					// walks every column of it.
					int rowIndex = props.RowIndex;
					if ( !grid.Fields[fieldNr, rowIndex].PlaceModule )
					{
						continue;
					}
					int modNr = grid.Fields[fieldNr, rowIndex].PositionNumber;
					// Assignable fields show the stored position number plus one, so a stored 4 is
					// displayed as 5.
					if ( grid.Fields[fieldNr, rowIndex].IsAssignable )
					{
						modNr++;
					}
					// The east-west swap flag is passed on inverted.
					string modNrString = grid.Fields[fieldNr, rowIndex].GetDisplayText( modNr, !grid.SwapEastWest, this.displaySystemSetIndexOffset, this.displaySystemIndexOffset );
					double _xMove = 0.0;
					double _yMove = 0.0;
					// A field whose text box cannot be retrieved is left without a label.
					if ( false == SolarPlants.RetrieveTextBox( g, areaProps.Font, areaProps.TextData, modNrString, ref _xMove, ref _yMove ) )
					{
						continue;
					}
					// The field point is in grid-local coordinates and is transformed to world
					// coordinates before the text is inserted.
					Vector3 textPos = new Vector3( grid.GetGridFieldPoint( fieldNr, rowIndex ) );
					textPos.Transform( grid.LocalToWorldTransformation );
					viewMan2D.InsertText(this, textPos, modNrString, areaProps.Font, _xMove, _yMove, areaProps.TextData, V2DObjectBehaviorFlags.TryCam | V2DObjectBehaviorFlags.CacheTransformCoordinates, drawingPriority );
				}
			}
			finally
			{
				g.Dispose();
			}
		}

		#endregion ModuleNumbers
	}
}
