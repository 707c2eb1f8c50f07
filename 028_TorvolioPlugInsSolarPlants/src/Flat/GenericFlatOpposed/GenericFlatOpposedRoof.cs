/*
 * Flex grid for a generic flat-roof layout. After the base computation it builds, for each row,
 * axis lines along runs of consecutive module fields and the points where stands go. All sizes
 * come from the parent area's GenericFlatOpposedProperties, and the name and file getters return
 * "NoName" when those properties are of another type. Compute makes sure gridRows matches
 * rowDistances in length, then CreateGridRow fills each row's AxisCoords and StandCoords. Stands
 * are placed either at both ends of every module field or spaced by StandDistance along each axis.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.Serialization;


using Infragistics.Win;
using Infragistics.Win.UltraWinEditors;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.V2D;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.RoofPanels;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Serialization;
using Torvolio.CyVisu;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;

using Size = System.Drawing.Size;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed
{
	[Serializable]
	public class GenericFlatOpposedRoof : GridFlex
	{
		#region members

		internal const double lowerScaleFactor = 0.9;
		internal const double upperScaleFactor = 1.1;

		#endregion members

		#region construction

		public GenericFlatOpposedRoof( BaseSolarArea parentArea )
			: base( parentArea )
		{
		}

		public GenericFlatOpposedRoof( BaseSolarArea parentArea, Vector2 fieldSize )
			: base( parentArea, fieldSize )
		{
		}

		/// <summary>
		///   The copy constructor.
		/// </summary>
		/// <param name = "srcGrid">The instance to copy.</param>
		public GenericFlatOpposedRoof( GenericFlatOpposedRoof srcGrid )
			: base( srcGrid )
		{
		}

		/// <summary>
		///   The serialization Constructor
		/// </summary>
		/// <param name = "info">Serialization-Info</param>
		/// <param name = "context">Serialization-Context</param>
		protected GenericFlatOpposedRoof( SerializationInfo info, StreamingContext context )
			: base( info, context )
		{
		}

		#endregion construction

		#region interface

		/// <summary>
		///   Creates copy of instance.
		/// </summary>
		/// <returns>Object.</returns>
		public override object Clone()
		{
			return new GenericFlatOpposedRoof( this );
		}

		/// <summary>
		///   Copy all values from this instance to the destination instance
		/// </summary>
		/// <param name="destination">The target instance</param>
		public override void CopyValuesTo( Grid destination )
		{
			base.CopyValuesTo( destination );

			if ( destination == null )
			{
				throw new BaseArgumentNullException( "destination" );
			}
			if ( destination == this )
			{
				return;
			}
			// Hands over to the destination's CopyValuesFrom. For a GenericFlatOpposedRoof
			// destination, that calls back into the internal CopyValuesTo(dest, false) on this
			// instance.
			destination.CopyValuesFrom( this );
		}

		/// <summary>
		///   Copy all values from the source instance to this instance
		/// </summary>
		/// <param name="source">spurce instance</param>
		public override void CopyValuesFrom( Grid source )
		{
			base.CopyValuesFrom( source );

			if ( source == null )
			{
				throw new BaseArgumentNullException( "source" );
			}
			if ( source == this )
			{
				return;
			}
			// CopyValuesTo is called without a deep copy.
			source.CopyValuesTo( this, false );
		}

		/// <summary>
		///   OnDeserialization
		/// </summary>
		/// <param name="sender">The sender.</param>
		public override void OnDeserialization( Object sender )
		{
			base.OnDeserialization( sender );
		}

		#endregion interface

		#region protected/private methods

		public override string PlantTypeName
		{
			get
			{
				GenericFlatOpposedProperties props = parentArea.IPlantProperties as GenericFlatOpposedProperties;
				if ( props == null )
				{
					return "NoName";
				}
				return props.TypeName;
			}
		}

		public override string ModuleFile
		{
			get
			{
				GenericFlatOpposedProperties props = parentArea.IPlantProperties as GenericFlatOpposedProperties;
				if ( props == null )
				{
					return "NoName";
				}
				return props.ModuleFile;
			}
		}

		public override int ModuleCntCommon
		{
			get
			{
				try
				{
					// Counts fields flagged PlaceModule. Any exception while counting yields -1
					// instead of propagating.
					return GetNumberOfResultingItems( GridFieldResultFlags.PlaceModule, GridNodeResultFlags.None );
				}
				catch
				{
					return -1;
				}
			}
		}

		public override int ModuleCntAssigned
		{
			get
			{
				try
				{
					// Same count, limited to fields that are also flagged Assigned, with -1 on
					// failure.
					return GetNumberOfResultingItems( GridFieldResultFlags.PlaceModule | GridFieldResultFlags.Assigned, GridNodeResultFlags.None );
				}
				catch
				{
					return -1;
				}
			}
		}

		/// <summary>
		/// This layout reports no trays and no end trays.
		/// </summary>
		public override int TraysCnt
		{
			get
			{
				return 0;
			}
		}

		public override int TraysEndCnt
		{
			get
			{
				return 0;
			}
		}

		public override string StandFile
		{
			get
			{
				GenericFlatOpposedProperties props = parentArea.IPlantProperties as GenericFlatOpposedProperties;
				if ( props == null )
				{
					return "NoName";
				}
				return props.StandFile;
			}
		}

		public override string GetProfileFile( eProfileMountingType type )
		{
			GenericFlatOpposedProperties props = parentArea.IPlantProperties as GenericFlatOpposedProperties;
			if ( props == null )
			{
				// Uses the base profile file when the parent properties are not of the generic
				// type.
				return base.GetProfileFile( type );
			}
			return props.GetProfileFile( type );
		}

		internal override void CopyValuesTo( Grid dest, bool deepCopy )
		{
			base.CopyValuesTo( dest, deepCopy );
		}

		#endregion protected/private methods

		#region Compute (overridden in derived classes)

		public override void Compute()
		{
			base.Compute();

			// Dimension 0 of fields is the column (X) index and dimension 1 is the row (Y) index.
			int fieldCountX = fields.GetLength( 0 );
			int fieldCountY = fields.GetLength( 1 );

			if ( fieldCountX == 0 || fieldCountY == 0 )
			{
				return;
			}

			BaseSolarArea _parentArea = parentArea;
			if ( _parentArea == null )
			{
				return;
			}
			if ( _parentArea.Props == null )
			{
				return;
			}
			GenericFlatOpposedProperties props = _parentArea.IPlantProperties as GenericFlatOpposedProperties;
			if ( props == null )
			{
				return;
			}
			// gridRows is rebuilt only when it is missing or its length differs from rowDistances.
			// The row loop below indexes it up to fieldCountY, so rowDistances must have an entry
			// for every field row.
			if ( gridRows == null || gridRows.Length != rowDistances.Length )
			{
				gridRows = new GridRow[rowDistances.Length];
				for ( int index = 0; index < rowDistances.Length; ++index )
				{
					gridRows[index] = new GridRow();
				}
			}
			for ( int rowIndex = 0; rowIndex < fieldCountY; ++rowIndex )
			{
				CreateGridRow( fieldCountX, rowIndex, props );
			}
		}

		private void CreateGridRow( int fieldCountX, int rowIndex, GenericFlatOpposedProperties props )
		{
			// Clearing first means a row that no longer holds any module ends with null axis and
			// stand coordinates.
			GridRow gridRow = gridRows[rowIndex];
			gridRow.AxisCoords = null;
			gridRow.StandCoords = null;

			bool anyModuleOnRow = false;
			// The scan stops at the first module found.
			for ( int index = 0; index < fieldCountX && !anyModuleOnRow; ++index )
			{
				if ( fields[index, rowIndex].PlaceModule )
				{
					anyModuleOnRow = true;
				}
			}
			if ( !anyModuleOnRow )
			{
				return;
			}
			Line3List gridAxisCoords = new Line3List();
			Vector2List gridStandCoords = new Vector2List();
			bool firstOnMultipleRow = false;
			double fromX = 0.0;
			// With intervalsOnRowHalf at 1 the display length is the full field width. The
			// variable is reused later as the stand interval count.
			int intervalsOnRowHalf = 1;
			double _displayLengthX = props.FieldSize.x / intervalsOnRowHalf;

			// Each axis is extended by 0.004 at both ends.
			double overLength = 0.04 / 10.0;
			for ( int index = 0; index < fieldCountX; ++index )
			{
				if ( fields[index, rowIndex].PlaceModule )
				{
					Vector2 toPoint = GetGridFieldPoint( index, rowIndex );
					// Steps back half a field width. Adding the full width further down then gives
					// the point half a width beyond the field point.
					toPoint.x -= props.FieldSize.x * 0.5;

					// A run begins at a module field whose left neighbour is missing or holds no
					// module, and fromX keeps that start.
					if ( !firstOnMultipleRow )
					{
						int previousIndex = index - 1;
						if ( previousIndex < 0 || !fields[previousIndex, rowIndex].PlaceModule )
						{
							firstOnMultipleRow = true;
							fromX = toPoint.x;
						}
					}
					// A run ends at the last column or just before a field without a module.
					bool lastOnMultipleRow = false;
					int nextIndex = index + 1;
					if ( nextIndex < fieldCountX )
					{
						lastOnMultipleRow = !fields[nextIndex, rowIndex].PlaceModule;
					}
					else
					{
						lastOnMultipleRow = true;
					}
					if ( props.StandOnTheEnds )
					{
						gridStandCoords.Add( new Vector2( toPoint.x, toPoint.y ) );
					}
					toPoint.x += _displayLengthX;

					// When a run closes, one axis line is added from its start to its end, shifted
					// down by half the stand length in Y and lengthened by overLength at both
					// ends. Example: three fields of width 1.0 starting at x=0 give an axis from
					// -0.004 to 3.004.
					if ( lastOnMultipleRow )
					{
						if ( props.StandOnTheEnds )
						{
							gridStandCoords.Add( new Vector2( toPoint.x, toPoint.y ) );
						}
						double y_mitte = toPoint.y;
						y_mitte -= props.StandLengthY * 0.5;
						gridAxisCoords.Add( new Line3( new Vector3( fromX - overLength, y_mitte, 0 ), new Vector3( toPoint.x + overLength, y_mitte, 0 ) ) );
						firstOnMultipleRow = false;
					}
				}
			}
			if ( !props.StandOnTheEnds )
			{
				foreach ( Line3 gridAxis in gridAxisCoords )
				{
					// Removes the end extensions again to get the real run length.
					double axisLength = gridAxis.Length - 2 * overLength;
					if ( axisLength < 0.001 )
					{
						continue;
					}
					// Example with StandDistance 2.0. For axisLength 5.0 the count is 2 and the
					// remainder 1.0 is over 0.6, so the intervals become 3 and stands go at 0, 2,
					// 4 and at the forced end 5.0. For axisLength 4.5 the count is 2 and the
					// remainder 0.5, so the start shifts by 0.25 and stands go at 0.25, 2.25 and
					// 4.25.
					int standCntOnRow = (int)( axisLength / props.StandDistance );
					double distancesOnStandCntOnRow = props.StandDistance * standCntOnRow;
					double remainingDistance = axisLength - distancesOnStandCntOnRow;

					// Adds half the stand length back, undoing the axis's Y shift so the stands
					// sit at the field row's y.
					double y_mitte = gridAxis.p1.y + props.StandLengthY * 0.5;

					intervalsOnRowHalf = standCntOnRow;

					double x = gridAxis.p1.x + overLength;
					const double lastStandChangeMin = 0.6;
					if ( remainingDistance <= lastStandChangeMin )
					{
						//Rest auf Start und Ende aufteilen, wenn prozessKonform.
						x += remainingDistance / 2;
					}
					else
					{
						intervalsOnRowHalf++;
					}
					for ( int i = 0; i <= intervalsOnRowHalf; i++ )
					{
						if ( i > standCntOnRow )
						{
							x = gridAxis.p1.x + overLength + axisLength;
						}
						gridStandCoords.Add( new Vector2( x, y_mitte ) );
						x += props.StandDistance;
					}
				}
			}

			// Lists are copied into arrays, and an empty list leaves the row's array null.
			if ( gridAxisCoords.Count > 0 )
			{
				gridRow.AxisCoords = new Line3[gridAxisCoords.Count];
				for ( int i = 0; i < gridAxisCoords.Count; ++i )
				{
					gridRow.AxisCoords[i] = gridAxisCoords[i];
				}
			}

			if ( gridStandCoords.Count > 0 )
			{
				gridRow.StandCoords = new Vector2[gridStandCoords.Count];
				for ( int i = 0; i < gridStandCoords.Count; ++i )
				{
					gridRow.StandCoords[i] = gridStandCoords[i];
				}
			}
		}
		#endregion Compute (overridden in derived classes)
	}
}
