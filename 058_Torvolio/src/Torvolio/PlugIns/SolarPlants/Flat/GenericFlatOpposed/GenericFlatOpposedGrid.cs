/*
 * Turns the module fields of an opposed flat-roof grid into trace lines and stand positions for
 * each row. Compute first runs the base computation and makes sure there is one GridRow per row
 * distance. ComputeRow then rebuilds each row from the fields' PlaceModule flags. The element's
 * visualization reads the resulting AxisCoords to place profiles. The other members report files
 * and counts from the parent area's plant properties and fall back to fixed values when those are
 * not GenericFlatOpposedProperties.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;

using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatOpposed
{
	[Serializable]
	public class GenericFlatOpposedGrid: GridFlex
	{
		internal const double	MinScale = 0.9;
		internal const double	MaxScale = 1.1;

		public				GenericFlatOpposedGrid (BaseSolarArea parentArea)
			: base (parentArea)
		{
		}

		public				GenericFlatOpposedGrid (BaseSolarArea parentArea,
													Vector2 fieldSize)
			: base (parentArea, fieldSize)
		{
		}

		public				GenericFlatOpposedGrid (GenericFlatOpposedGrid srcGrid)
			: base (srcGrid)
		{
		}

		protected			GenericFlatOpposedGrid (SerializationInfo info,
													StreamingContext context)
			: base (info , context)
		{
		}

		public override object Clone ()
		{
			return new GenericFlatOpposedGrid(this);
		}

		/// <summary>
		/// The base copy runs before the null check. The hand-off to CopyValuesFrom ends in the
		/// two-argument CopyValuesTo, not in this override.
		/// </summary>
		public override void CopyValuesTo (Grid destination)
		{
			base.CopyValuesTo (destination);

			if (destination == null)
				throw new BaseArgumentNullException("destination");

			if (destination == this)
				return;

			destination.CopyValuesFrom(this);
		}

		public override void CopyValuesFrom (Grid source)
		{
			base.CopyValuesFrom (source);

			if (source == null)
				throw new BaseArgumentNullException("source");

			if (source == this)
				return;

			source.CopyValuesTo (this, false);
		}

		public override string		PlantTypeName
		{
			get
			{
				GenericFlatOpposedProperties properties =
					parentArea.IPlantProperties as GenericFlatOpposedProperties;

				if (properties == null)
					return "NoName";

				return properties.TypeName;
			}
		}

		public override string		ModuleFile
		{
			get
			{
				GenericFlatOpposedProperties properties =
					parentArea.IPlantProperties as GenericFlatOpposedProperties;

				if (properties == null)
					return "NoName";

				return properties.ModuleFile;
			}
		}

		/// <summary>
		/// Counts fields flagged PlaceModule; any exception from counting gives -1.
		/// </summary>
		public override int	ModuleCntCommon
		{
			get
			{
				try
				{
					return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule, GridNodeResultFlags.None);
				}
				catch
				{
					return -1;
				}
			}
		}

		public override int	ModuleCntAssigned
		{
			get
			{
				try
				{
					return GetNumberOfResultingItems(GridFieldResultFlags.PlaceModule|GridFieldResultFlags.Assigned, GridNodeResultFlags.None);
				}
				catch
				{
					return -1;
				}
			}
		}

		public override int	TraysCnt
		{
			get
			{
				return 0;
			}
		}

		public override int	TraysEndCnt
		{
			get
			{
				return 0;
			}
		}

		public override string		StandFile
		{
			get
			{
				GenericFlatOpposedProperties properties =
					parentArea.IPlantProperties as GenericFlatOpposedProperties;

				if (properties == null)
					return "NoName";

				return properties.StandFile;
			}
		}

		public override string		GetProfileFile (eProfileMountingType type)
		{
			GenericFlatOpposedProperties properties =
				parentArea.IPlantProperties as GenericFlatOpposedProperties;

			if (properties == null)
				return base.GetProfileFile (type);

			return properties.GetProfileFile(type);
		}

		public override void	Compute ()
		{
			base.Compute ();

			int countX = fields.GetLength (0);
			int countY = fields.GetLength (1);

			if (countX == 0 || countY == 0)
				return;

			if (parentArea == null)
				return;

			if (parentArea.Props == null)
				return;

			GenericFlatOpposedProperties properties =
				parentArea.IPlantProperties as GenericFlatOpposedProperties;

			if (properties == null)
				return;

			// GridRow objects are reused unless their count differs from rowDistances. ComputeRow
			// reads them at every y below countY.
			if (gridRows == null || gridRows.Length != rowDistances.Length)
			{
				gridRows = new GridRow[rowDistances.Length];

				for (int ii=0; ii < rowDistances.Length; ++ii)
					gridRows[ii] = new GridRow ();
			}

			for (int y=0; y < countY; ++y)
				ComputeRow (countX, y, properties);
		}

		private void			ComputeRow (int countX, int y,
										GenericFlatOpposedProperties properties)
		{
			// Both outputs are reset first, so a row without modules ends with null AxisCoords and
			// StandCoords.
			GridRow row = gridRows [y];

			row.AxisCoords = null;
			row.StandCoords = null;

			bool noItem = false;

			// noItem turns true at the first module field and ends the scan.
			for (int x=0; x < countX && ! noItem; ++x)
				if (fields[x, y].PlaceModule)
					noItem = true;

			if (noItem == false)
				return;

			Line3List traceElements = new Line3List ();
			Vector2List standCoords = new Vector2List ();

			// gleis
			int fieldCnt = 1;
			// With fieldCnt 1, dist is a whole field width, taking a field's left edge to its
			// right edge.
			double dist = properties.FieldSize.x / fieldCnt;
			double offsetX = 0.004;

			bool placeLine = false;
			double lineBeginX = 0.0;

			// Each run of adjacent module fields yields one trace line, from the left edge of its
			// first field to the right edge of its last, widened by offsetX at both ends. With
			// FieldSize.x 1.0 and field points at x 0.5, 1.5 and 2.5, the line spans -0.004 to
			// 3.004.
			for (int x=0; x < countX; ++x)
			{
				if (fields[x, y].PlaceModule)
				{
					Vector2 point = GetGridFieldPoint (x, y);
					point.x -= properties.FieldSize.x * 0.5;

					if (! placeLine)
					{
						// erstes querprofil
						int prevX = x - 1;

						if (prevX >= 0)
						{
							// nicht das erste x
							if (! fields[prevX, y].PlaceModule)
							{
								lineBeginX = point.x;
								placeLine = true;
							}
						}
						else
						{
							placeLine = true;
							lineBeginX = point.x;
						}
					}

					int nextX = x + 1;
					bool drawStand;

					if (nextX < countX)
					{
						drawStand = ! fields[nextX, y].PlaceModule;
					}
					else
					{
						drawStand = true;
					}

					// End stands go at every module field's left edge, plus the right edge of each
					// run's last field.
					if (properties.StandOnTheEnds)
						standCoords.Add (new Vector2 (point.x, point.y));

					point.x += dist;

					if (drawStand)
					{
						if (properties.StandOnTheEnds)
							standCoords.Add (new Vector2 (point.x, point.y));

						// The trace line lies half a field below the field point in y.
						double baseY = point.y - properties.FieldSize.y * 0.5;

						// linienteil
						traceElements.Add (new Line3 (
							new Vector3 (lineBeginX - offsetX, baseY, 0.0),
							new Vector3 (point.x + offsetX, baseY, 0.0)));

						placeLine = false;
					}
				}
			}

			// Spreads stands at StandDistance along each trace line. A leftover of at most 0.6
			// centres them; otherwise an extra stand goes at the line end. Length 3.5 at spacing
			// 1.0 gives 0.25, 1.25, 2.25 and 3.25 from the run start. Length 3.75 gives 0, 1, 2, 3
			// and 3.75.
			if (! properties.StandOnTheEnds)
			{
				foreach (Line3 line in traceElements)
				{
					// Removing both offsetX widenings leaves the run's own length; runs under
					// 0.001 get no stands.
					double length = line.Length - 2 * offsetX;

					if (length < 0.001)
						continue;

					int fullCount = (int) (length / properties.StandDistance);
					double fullLen = properties.StandDistance * fullCount;
					double halfLen = length - fullLen;

					double baseY = line.p1.y + properties.StandLengthY * 0.5;
					fieldCnt = fullCount;

					double baseX = line.p1.x + offsetX;

					if (halfLen <= 0.6)
					{
						baseX += halfLen / 2;
					}
					else
					{
						fieldCnt++;
					}

					for (int ii=0; ii <= fieldCnt; ++ii)
					{
						if (ii > fullCount)
							baseX = line.p1.x + offsetX + length;

						standCoords.Add (new Vector2 (baseX, baseY));
						baseX += properties.StandDistance;
					}
				}
			}

			// Only non-empty lists become arrays, so empty results stay null.
			if (traceElements.Count > 0)
			{
				row.AxisCoords = new Line3 [traceElements.Count];

				for (int ii=0; ii < traceElements.Count; ++ii)
					row.AxisCoords[ii] = traceElements [ii];
			}

			if (standCoords.Count > 0)
			{
				row.StandCoords = new Vector2 [standCoords.Count];

				for (int ii=0; ii < standCoords.Count; ++ii)
					row.StandCoords[ii] = standCoords[ii];
			}
		}
	}
}
