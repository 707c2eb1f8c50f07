/*
 * Derives trace lines and stand positions for each row of a standard flat-roof grid from which
 * fields hold modules, taking sizes and stand settings from GenericFlatProperties. Compute runs
 * the base computation, sizes gridRows to rowDistances, then rebuilds every row through
 * ComputeRow. Trace lines here sit half a stand length, not half a field, below the field point.
 * The file and name properties return null when the plant properties are of another type. They
 * return "NoName", or the base profile file, when reading those properties throws.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.PlugIns.SolarPlants.Flat.Flex;
using Torvolio.PlugIns.SolarPlants.Flat.Internals;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using Torvolio.CyVisu.Public;

namespace Torvolio.PlugIns.SolarPlants.Flat.GenericFlatStandard
{
	[Serializable]
	public class GenericFlatRoof: GridFlex
	{
		internal const double	MinScale = 0.9;
		internal const double	MaxScale = 1.1;

		public				GenericFlatRoof (BaseSolarArea parentArea)
			: base (parentArea)
		{
		}

		public				GenericFlatRoof (BaseSolarArea parentArea,
												Vector2 fieldSize)
			: base (parentArea, fieldSize)
		{
		}

		public				GenericFlatRoof (GenericFlatRoof srcGrid)
			: base (srcGrid)
		{
		}

		protected			GenericFlatRoof (SerializationInfo info,
												StreamingContext context)
			: base (info , context)
		{
		}

		public override object Clone ()
		{
			return new GenericFlatRoof(this);
		}

		/// <summary>
		/// The null check follows the base copy, and the hand-off ends in the two-argument
		/// CopyValuesTo rather than this override.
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

		/// <summary>
		/// Gives "NoName" when the plant properties are of another type.
		/// </summary>
		public override string		PlantTypeName
		{
			get
			{
				GenericFlatProperties properties =
					parentArea.IPlantProperties as GenericFlatProperties;

				if (properties != null)
					return properties.TypeName;

				return "NoName";
			}
		}

		/// <summary>
		/// Null for another plant type; "NoName" only when reading the properties throws.
		/// </summary>
		public override string		ModuleFile
		{
			get
			{
				try
				{
					GenericFlatProperties properties =
						parentArea.IPlantProperties as GenericFlatProperties;

					if (properties != null)
						return properties.ModuleFile;

					return null;
				}
				catch
				{
					return "NoName";
				}
			}
		}

		/// <summary>
		/// Any exception while counting PlaceModule fields gives -1; ModuleCntAssigned also
		/// requires the Assigned flag.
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
				try
				{
					GenericFlatProperties properties =
						parentArea.IPlantProperties as GenericFlatProperties;

					if (properties != null)
						return properties.StandFile;

					return null;
				}
				catch
				{
					return "NoName";
				}
			}
		}

		/// <summary>
		/// A different plant type gives null; the base file is used only when reading the
		/// properties throws.
		/// </summary>
		public override string		GetProfileFile (eProfileMountingType type)
		{
			try
			{
				GenericFlatProperties properties =
					parentArea.IPlantProperties as GenericFlatProperties;

				if (properties != null)
					return properties.GetProfileFile(type);

				return null;
			}
			catch
			{
				return base.GetProfileFile (type);
			}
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

			GenericFlatProperties properties = parentArea.IPlantProperties as GenericFlatProperties;

			if (properties == null)
				return;

			// gridRows is rebuilt only when its length differs from rowDistances. ComputeRow
			// indexes it at every y below countY, so it needs at least that many entries.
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
										GenericFlatProperties properties)
		{
			// Resetting both outputs first leaves a row without modules with null arrays.
			GridRow row = gridRows [y];

			row.AxisCoords = null;
			row.StandCoords = null;

			bool noItem = false;

			// The scan stops at the first module field, with noItem then true.
			for (int x=0; x < countX && ! noItem; ++x)
				if (fields[x, y].PlaceModule)
					noItem = true;

			if (noItem == false)
				return;

			Line3List traceElements = new Line3List ();
			Vector2List standCoords = new Vector2List ();

			// gleis
			int fieldCnt = 1;
			// dist equals one field width, stepping from a field's left edge to its right edge.
			double dist = properties.FieldSize.x / fieldCnt;
			double offsetX = 0.004;

			bool placeLine = false;
			double lineBeginX = 0.0;

			// Every unbroken run of module fields yields one trace line. It starts at its first
			// field's left edge, at x 0 or after an empty field. It closes at its last field's
			// right edge, before an empty field or at the row end. Each end is pushed out by
			// offsetX.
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

					// With StandOnTheEnds, a run of three module fields yields four stands: three
					// left edges plus the last right edge.
					if (properties.StandOnTheEnds)
						standCoords.Add (new Vector2 (point.x, point.y));

					point.x += dist;

					if (drawStand)
					{
						if (properties.StandOnTheEnds)
							standCoords.Add (new Vector2 (point.x, point.y));

						// Here the trace line sits half the stand length below the field point.
						double baseY = point.y - properties.StandLengthY * 0.5;

						// linienteil
						traceElements.Add (new Line3 (
							new Vector3 (lineBeginX - offsetX, baseY, 0.0),
							new Vector3 (point.x + offsetX, baseY, 0.0)));

						placeLine = false;
					}
				}
			}

			// Without end stands, stands are spaced StandDistance apart along each line. A
			// leftover of at most 0.6 is split evenly before the first and after the last stand. A
			// larger leftover adds a final stand exactly at the line end.
			if (! properties.StandOnTheEnds)
			{
				foreach (Line3 line in traceElements)
				{
					double length = line.Length - 2 * offsetX;

					if (length < 0.001)
						continue;

					// Length 2.5 at StandDistance 1.0 gives fullCount 2 and a leftover 0.5, so
					// stands at 0.25, 1.25 and 2.25 from the run start.
					int fullCount = (int) (length / properties.StandDistance);
					double fullLen = properties.StandDistance * fullCount;
					double halfLen = length - fullLen;

					// Adding half a stand length back to the trace line's y puts stands at the
					// field point's y.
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

			// Empty lists leave the row's arrays null.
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
