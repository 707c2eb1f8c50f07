/*
 * Holds the settings for dividing a roof area into tile columns: fixed widths at the left and
 * right edges, a minimum and maximum tile width, an optional half tile on one side, and reference
 * points that place the area along the crease's local x. InitLayerDistances fills the reference
 * points and area length from a roof surface. GetAxisDists turns all these values into a list of x
 * positions and stores the column width it chose in WidthCurrend. The values travel through
 * serialization, through CopyValues for copies and dialog data, and through the configuration
 * defaults read by ReadDefaults and written by WriteDefaults.
 */
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using System;
using System.Runtime.Serialization;
using Torvolio.CyRoof;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CaltaRa.Elements;


namespace FenviVan.MelvaTix.Elements.Roof
{

	[Serializable]
	public class RoofTileSeperateProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// Field initializers give the values of a new instance. ReadDefaults uses other fallbacks
		/// when a config option is missing: 0 for FixWidthLeft and 1 for every other number.
		/// </summary>
		private double fixWidthLeft = 0.26;

		private double fixWidthRight = 0.29;

		private double widthMin = 0.298;

		private double widthMax = 0.302;

		private double widthHalf = 0.15;

		/// <summary>
		/// Together with areaLength these fix the ends used by GetAxisDists: the area runs from
		/// RefPointLeft to AreaLength + RefPointRight.
		/// </summary>
		private double refPointLeft;

		private double refPointRight;

		private bool halfTile;

		/// <summary>
		/// Exposed as HTileSideLeft. True puts the half tile on the left side in GetAxisDists.
		/// </summary>
		private bool halfTileSide;

		/// <summary>
		/// Column width last chosen by GetAxisDists.
		/// </summary>
		private double widthCurrend;

		private double areaLength;

		public RoofTileSeperateProperties()
			: base(typeof(BaseRoofTileSeperate), 0)
		{
		}

		public RoofTileSeperateProperties(RoofTileSeperateProperties source)
			: base(source)
		{
			CopyValues(this, source);
		}

		/// <summary>
		/// Reads the same eleven keys that GetObjectData writes. A key missing from the stream
		/// makes GetValue throw, so both lists must stay in step.
		/// </summary>
		protected RoofTileSeperateProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			areaLength = (double)info.GetValue("AreaLength", typeof(double));
			fixWidthLeft = (double)info.GetValue("FixWidthLeft", typeof(double));
			fixWidthRight = (double)info.GetValue("FixWidthRight", typeof(double));
			widthMin = (double)info.GetValue("WidthMin", typeof(double));
			widthMax = (double)info.GetValue("WidthMax", typeof(double));
			widthHalf = (double)info.GetValue("WidthHalf", typeof(double));
			refPointLeft = (double)info.GetValue("RefPointLeft", typeof(double));
			refPointRight = (double)info.GetValue("RefPointRight", typeof(double));
			halfTile = (bool)info.GetValue("HalfTile", typeof(bool));
			halfTileSide = (bool)info.GetValue("HalfTileSide", typeof(bool));
			widthCurrend = (double)info.GetValue("WidthCurrend", typeof(double));
		}

		/// <summary>
		/// Copies every field through its property. The copy constructor, Clone and both dialog
		/// copy methods use it.
		/// </summary>
		private static void CopyValues(RoofTileSeperateProperties target, RoofTileSeperateProperties source)
		{
			target.AreaLength = source.AreaLength;
			target.FixWidthLeft = source.FixWidthLeft;
			target.FixWidthRight = source.FixWidthRight;
			target.WidthMin = source.WidthMin;
			target.WidthMax = source.WidthMax;
			target.WidthHalf = source.WidthHalf;
			target.RefPointLeft = source.RefPointLeft;
			target.RefPointRight = source.RefPointRight;
			target.HalfTile = source.HalfTile;
			target.HTileSideLeft = source.HTileSideLeft;
			target.WidthCurrend = source.WidthCurrend;
		}

		/// <summary>
		/// Copying onto itself does nothing, and a null or differently typed destination throws.
		/// The base values are copied before the tile values.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			else
			{
				if (destination == this)
				{
					return;
				}
				// A wrong type gives null here, which the check below rejects.
				RoofTileSeperateProperties roofTileSeperateProperty = destination as RoofTileSeperateProperties;
				if (roofTileSeperateProperty == null)
				{
					throw new BaseArgumentException("Parameter has not type 'RoofTileSeperateProperties'.", "destination");
				}
				base.CopyValuesTo(destination);
				RoofTileSeperateProperties.CopyValues(roofTileSeperateProperty, this);
				return;
			}
		}

		/// <summary>
		/// Mirrors CopyValuesTo with the same checks, copying from source into this instance.
		/// </summary>
		public override void CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			else
			{
				if (source == this)
				{
					return;
				}
				RoofTileSeperateProperties d = source as RoofTileSeperateProperties;
				if (d == null)
				{
					throw new BaseArgumentException("Parameter has not type 'RoofTileSeperateProperties'.", "source");
				}
				base.CopyValuesFrom(source);
				RoofTileSeperateProperties.CopyValues(this, d);
				return;
			}
		}

		/// <summary>
		/// Fires the adding and added events with the same arguments. An exception is logged with
		/// its stack trace and reported as false.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			bool added;
			try
			{
				AddDialogPagesEventArgs addDialogPagesEventArg = new AddDialogPagesEventArgs(args);
				this.FireAddingDialogPages(addDialogPagesEventArg);
				this.FireAddedDialogPages(addDialogPagesEventArg);
				added = true;
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception.StackTrace, LoggingType.Error);
				added = false;
			}
			return added;
		}

		/// <summary>
		/// Each option that is missing or has no value falls back to a fixed number rather than to
		/// the field initializer. With no category at all, the fields keep their values and false
		/// is returned.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			bool hasConfig = true;
			if (configCategory == null)
			{
				hasConfig = false;
			}
			else
			{
				CyConfigOption item = configCategory.Options["FixWidthLeft"];
				if (item == null || item.Value == null)
				{
					fixWidthLeft = 0;
				}
				else
				{
					fixWidthLeft = (double)item.Value;
				}
				item = configCategory.Options["FixWidthRight"];
				if (item == null || item.Value == null)
				{
					fixWidthRight = 1;
				}
				else
				{
					fixWidthRight = (double)item.Value;
				}
				item = configCategory.Options["WidthMin"];
				if (item == null || item.Value == null)
				{
					widthMin = 1;
				}
				else
				{
					widthMin = (double)item.Value;
				}
				item = configCategory.Options["WidthMax"];
				if (item == null || item.Value == null)
				{
					widthMax = 1;
				}
				else
				{
					widthMax = (double)item.Value;
				}
				item = configCategory.Options["WidthHalf"];
				if (item == null || item.Value == null)
				{
					widthHalf = 1;
				}
				else
				{
					widthHalf = (double)item.Value;
				}
				item = configCategory.Options["RefPointLeft"];
				if (item == null || item.Value == null)
				{
					refPointLeft = 1;
				}
				else
				{
					refPointLeft = (double)item.Value;
				}
				item = configCategory.Options["RefPointRight"];
				if (item == null || item.Value == null)
				{
					refPointRight = 1;
				}
				else
				{
					refPointRight = (double)item.Value;
				}
				item = configCategory.Options["HalfTile"];
				if (item == null || item.Value == null)
				{
					halfTile = false;
				}
				else
				{
					halfTile = (bool)item.Value;
				}
				item = configCategory.Options["HalfTileSide"];
				if (item == null || item.Value == null)
				{
					halfTileSide = false;
				}
				else
				{
					halfTileSide = (bool)item.Value;
				}
				item = configCategory.Options["WidthCurrend"];
				if (item == null || item.Value == null)
				{
					widthCurrend = 1;
				}
				else
				{
					widthCurrend = (double)item.Value;
				}
			}
			// Default materials are created whenever the list is empty, even when no config
			// category exists.
			if (materials.Count == 0)
			{
				this.CreateDefaultMaterials();
			}
			return hasConfig;
		}

		/// <summary>
		/// Writes each field into the option returned for its key and skips any key for which none
		/// comes back. Returns false only when there is no category.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool hasConfig = true;
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			if (configCategory != null)
			{
				CyConfigOption item = configCategory.Options["FixWidthLeft", true];
				if (item != null)
				{
					item.Value = fixWidthLeft;
				}
				item = configCategory.Options["FixWidthRight", true];
				if (item != null)
				{
					item.Value = fixWidthRight;
				}
				item = configCategory.Options["WidthMin", true];
				if (item != null)
				{
					item.Value = widthMin;
				}
				item = configCategory.Options["WidthMax", true];
				if (item != null)
				{
					item.Value = widthMax;
				}
				item = configCategory.Options["WidthHalf", true];
				if (item != null)
				{
					item.Value = widthHalf;
				}
				item = configCategory.Options["RefPointLeft", true];
				if (item != null)
				{
					item.Value = refPointLeft;
				}
				item = configCategory.Options["RefPointRight", true];
				if (item != null)
				{
					item.Value = refPointRight;
				}
				item = configCategory.Options["HalfTile", true];
				if (item != null)
				{
					item.Value = halfTile;
				}
				item = configCategory.Options["HalfTileSide", true];
				if (item != null)
				{
					item.Value = halfTileSide;
				}
				item = configCategory.Options["WidthCurrend", true];
				if (item != null)
				{
					item.Value = widthCurrend;
				}
			}
			else
			{
				hasConfig = false;
			}
			return hasConfig;
		}

		public override object Clone()
		{
			return new RoofTileSeperateProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("AreaLength", areaLength);
			info.AddValue("FixWidthLeft", fixWidthLeft);
			info.AddValue("FixWidthRight", fixWidthRight);
			info.AddValue("WidthMin", widthMin);
			info.AddValue("WidthMax", widthMax);
			info.AddValue("WidthHalf", widthHalf);
			info.AddValue("RefPointLeft", refPointLeft);
			info.AddValue("RefPointRight", refPointRight);
			info.AddValue("HalfTile", halfTile);
			info.AddValue("HalfTileSide", halfTileSide);
			info.AddValue("WidthCurrend", widthCurrend);
		}

		/// <summary>
		/// Finds the smallest and largest x of the surface's points in the crease's local frame and
		/// stores them as the area ends. Returns false when the surface has no roof surface.
		/// </summary>
		public bool InitLayerDistances(BaseRoofSurface surfaceElement)
		{
			bool initialized;
			try
			{
				BaseRoofCrease parent = surfaceElement.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
				BaseRoofSection baseRoofSection = parent.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
				// Inverting the crease matrix maps the roof points into the crease's local frame
				// before their x values are compared.
				Matrix34 matrix34 = Matrix34.Invert(parent.CreaseProperties.Data.GetMatrix());
				CyRoofSurface roofSurface = surfaceElement.RoofSurface;
				if (roofSurface == null)
				{
					initialized = false;
				}
				else
				{
					// Start values of plus and minus 1E+99 let the first point set both bounds.
					double minX = 1E+99;
					double maxX = -1E+99;
					foreach (CyRoofEdge point in roofSurface.Points)
					{
						Vector3 localPoint = matrix34.MultPoint(point);
						minX = Util.Min(localPoint.x, minX);
						maxX = Util.Max(localPoint.x, maxX);
					}
					// RefPointRight is stored relative to the section's reference edge length, so
					// AreaLength + RefPointRight gives back maxX. For minX = -0.1, maxX = 5.2 and
					// an edge length of 5, RefPointLeft is -0.1 and RefPointRight is 0.2.
					AreaLength = baseRoofSection.SectionProperties.Data.ReferenceEdge.Length;
					RefPointLeft = minX;
					RefPointRight = maxX - AreaLength;
					initialized = true;
				}
			}
			catch (Exception exception)
			{
				// A surface without a crease parent, or a crease without a section parent, ends in
				// an exception here; it is logged and the method returns false.
				Logging.Log(this, exception.StackTrace, LoggingType.Error);
				return false;
			}
			return initialized;
		}

		/// <summary>
		/// Returns the x positions of the column lines from the left edge to the right edge. The
		/// list is empty when the fixed widths leave no room, and null after an exception.
		/// </summary>
		public DoubleCollection GetAxisDists()
		{
			try
			{
				DoubleCollection doubleCollection1 = new DoubleCollection();
				double refPointLeft = RefPointLeft;
				// The usable span runs from RefPointLeft + FixWidthLeft to AreaLength +
				// RefPointRight - FixWidthRight.
				double areaLength = AreaLength + RefPointRight;
				double fixWidthLeft = refPointLeft + FixWidthLeft;
				double fixWidthRight = areaLength - FixWidthRight;
				if (fixWidthRight < fixWidthLeft)
				{
					return doubleCollection1;
				}
				// A half tile narrows the span by WidthHalf on the chosen side, and its outer edge
				// is still added to the result below.
				if (HalfTile)
				{
					if (HTileSideLeft)
					{
						fixWidthLeft = fixWidthLeft + this.widthHalf;
					}
					else
					{
						fixWidthRight = fixWidthRight - this.widthHalf;
					}
				}
				if (fixWidthRight < fixWidthLeft)
				{
					return doubleCollection1;
				}
				double widthMin = fixWidthRight - fixWidthLeft;
				// The target width is the mean of WidthMin and WidthMax. Trace with the defaults,
				// RefPointLeft 0, AreaLength 5, RefPointRight 0 and no half tile: the span is 4.71
				// - 0.26 = 4.45 and the target is 0.3. A count of 14 gives 0.3179 and 15 gives
				// 0.2967, which is closer, so the result is 15 columns of 0.2967 and 16 positions.
				double widthMin1 = 0.5 * (this.widthMin + this.widthMax);
				// A span shorter than the target gives tileCount 0 and an infinite width in double
				// division. The tileCount + 1 candidate then wins, and one column covering the
				// full span is used.
				int tileCount = (int)(widthMin / widthMin1);
				double widthHalf = widthMin / (double)tileCount;
				double widthHalf1 = widthMin / (double)(tileCount + 1);
				// Of the truncated count and the next higher one, the count whose width lies
				// nearer the target is taken.
				if (Util.Abs(widthHalf1 - widthMin1) < Util.Abs(widthHalf - widthMin1))
				{
					widthHalf = widthHalf1;
					tileCount++;
				}
				if (HalfTile && HTileSideLeft)
				{
					doubleCollection1.Add(fixWidthLeft - WidthHalf);
				}
				doubleCollection1.Add(fixWidthLeft);
				this.widthCurrend = widthHalf;
				// Starts at 1 and stops before tileCount because the two end lines are added
				// separately.
				for (int i = 1; i < tileCount; i++)
				{
					doubleCollection1.Add(fixWidthLeft + (double)i * widthHalf);
				}
				// With the half tile on the right, its outer edge is added before fixWidthRight,
				// so the last two entries are the outer edge followed by the inner line.
				if (HalfTile && !HTileSideLeft)
				{
					doubleCollection1.Add(fixWidthRight + WidthHalf);
				}
				doubleCollection1.Add(fixWidthRight);
				return doubleCollection1;
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception.StackTrace, LoggingType.Error);
				return null;
			}
		}

		public double AreaLength
		{
			get
			{
				return areaLength;
			}
			set
			{
				areaLength = value;
			}
		}

		public double FixWidthLeft
		{
			get
			{
				return fixWidthLeft;
			}
			set
			{
				fixWidthLeft = value;
			}
		}

		public double FixWidthRight
		{
			get
			{
				return fixWidthRight;
			}
			set
			{
				fixWidthRight = value;
			}
		}

		public bool HalfTile
		{
			get
			{
				return halfTile;
			}
			set
			{
				halfTile = value;
			}
		}

		/// <summary>
		/// Serialized and stored in the configuration under the key HalfTileSide.
		/// </summary>
		public bool HTileSideLeft
		{
			get
			{
				return halfTileSide;
			}
			set
			{
				halfTileSide = value;
			}
		}

		public double RefPointLeft
		{
			get
			{
				return refPointLeft;
			}
			set
			{
				refPointLeft = value;
			}
		}

		public double RefPointRight
		{
			get
			{
				return refPointRight;
			}
			set
			{
				refPointRight = value;
			}
		}

		public double WidthCurrend
		{
			get
			{
				return widthCurrend;
			}
			set
			{
				widthCurrend = value;
			}
		}

		public double WidthHalf
		{
			get
			{
				return widthHalf;
			}
			set
			{
				widthHalf = value;
			}
		}

		public double WidthMax
		{
			get
			{
				return widthMax;
			}
			set
			{
				widthMax = value;
			}
		}

		public double WidthMin
		{
			get
			{
				return widthMin;
			}
			set
			{
				widthMin = value;
			}
		}
	}
}
