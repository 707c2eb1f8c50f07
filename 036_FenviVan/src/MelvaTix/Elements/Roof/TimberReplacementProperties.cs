/*
 * Holds the settings for timber replacement elements in a roof: manual geometry flags for four
 * sides, trimmer joist and packed piece dimensions, lath spacing, and the replacement type and
 * owning object type. The same fields move through binary serialization, the dialog defaults
 * configuration and the type-checked copy methods. Their short key names, such as trimJoist and
 * pakdPiece, must match between writer and reader. The class also measures how far its parent roof
 * window sits from the nearest batten of an IxreTia Crease. It does this by converting the window
 * position into crease coordinates and comparing it against batten outlines built locally.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu.Public;

namespace FenviVan.MelvaTix.Elements.Roof
{
	#region Class TimberReplacementProperties

	/// <summary>
	/// Base properties class for timber replacement elements in a roof
	/// </summary>
	[Serializable()]
	public class TimberReplacementProperties : AECProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region Attributes

		private eReplacementTypes type;

		/// <summary>
		/// objectType is set by the first constructor, by copying and by ObjectType, and it has no
		/// serialization key.
		/// </summary>
		private Type objectType;

		#region General attributes

		private bool geometricManuelTop = false;
		private bool geometricManuelLft = false;
		private bool geometricManuelRgt = false;
		private bool geometricManuelBtm = false;

		#endregion General attributes

		#region TrimmerJoist attributes

		/// <summary>
		/// When an option is missing, ReadDefaults falls back to these same trimmer joist and
		/// packed piece numbers.
		/// </summary>
		private double trimmerJoistWidth = 0.08;
		private double trimmerJoistHeight = 0.16;
		private bool trimmerJoistRafterHeight = false;
		private double trimmerJoistDistance = 0.05;

		#endregion TrimmerJoist attributes

		#region PackedPiece attributes

		private double packedPieceWidth = 0.08;
		private double packedPieceHeight = 0.16;
		private bool packedPieceRafterHeight = false;
		private double packedPieceDistanceSides = 0.05;

		#endregion PackedPiece attributes

		#region Lath attributes

		private double lathDistance = 0.1;
		private bool lathDistVariable = true;

		#endregion Lath attributes

		#endregion Attributes

		#region Construction

		/// <summary>
		/// Constructor that uses default values
		/// </summary>
		/// <param name="objectType">Type of object these properties belong to</param>
		public TimberReplacementProperties(Type objectType, eReplacementTypes type, int subType)
			: base(objectType, subType)
		{
			// Only this constructor takes objectType directly; the copy constructor gets it
			// through CopyAttributes.
			this.type = type;
			this.objectType = objectType;
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="source">Source properties object</param>
		public TimberReplacementProperties(TimberReplacementProperties source)
			: base(source)
		{
			// After the base copy, CopyValuesFrom copies every field of this class, including type
			// and objectType.
			this.CopyValuesFrom(source);
		}

		/// <summary>
		/// Deserializing constructor
		/// </summary>
		/// <param name="info">Serialization info</param>
		/// <param name="context">Streaming context</param>
		protected TimberReplacementProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// The keys are shortened forms of the field names and must match GetObjectData. There
			// is no try block, so a stream lacking any key fails with the exception GetValue
			// throws. objectType is not read.
			type = (eReplacementTypes)info.GetValue("type", typeof(eReplacementTypes));

			geometricManuelTop = (bool)info.GetValue("geometricManTop", typeof(bool));
			geometricManuelLft = (bool)info.GetValue("geometricManLft", typeof(bool));
			geometricManuelRgt = (bool)info.GetValue("geometricManRgt", typeof(bool));
			geometricManuelBtm = (bool)info.GetValue("geometricManBtm", typeof(bool));

			trimmerJoistWidth = (double)info.GetValue("trimJoistWidth", typeof(double));
			trimmerJoistHeight = (double)info.GetValue("trimJoistHeight", typeof(double));
			trimmerJoistRafterHeight = (bool)info.GetValue("trimJoistRafterHeight", typeof(bool));
			trimmerJoistDistance = (double)info.GetValue("trimJoistDistance", typeof(double));

			packedPieceWidth = (double)info.GetValue("pakdPieceWidth", typeof(double));
			packedPieceHeight = (double)info.GetValue("pakdPieceHeight", typeof(double));
			packedPieceRafterHeight = (bool)info.GetValue("pakdPieceRafterHeight", typeof(bool));
			packedPieceDistanceSides = (double)info.GetValue("pakdPieceDistSides", typeof(double));

			lathDistance = (double)info.GetValue("lathDistance", typeof(double));
			lathDistVariable = (bool)info.GetValue("lathDistVariable", typeof(bool));
		}

		#endregion Construction

		#region Serialization

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			// Writes the same keys that the deserializing constructor reads; objectType is not
			// written.
			info.AddValue("type", type);

			info.AddValue("geometricManTop", this.geometricManuelTop);
			info.AddValue("geometricManLft", this.geometricManuelLft);
			info.AddValue("geometricManRgt", this.geometricManuelRgt);
			info.AddValue("geometricManBtm", this.geometricManuelBtm);

			info.AddValue("trimJoistWidth", this.trimmerJoistWidth);
			info.AddValue("trimJoistHeight", this.trimmerJoistHeight);
			info.AddValue("trimJoistRafterHeight", this.trimmerJoistRafterHeight);
			info.AddValue("trimJoistDistance", this.trimmerJoistDistance);

			info.AddValue("pakdPieceWidth", this.packedPieceWidth);
			info.AddValue("pakdPieceHeight", this.packedPieceHeight);
			info.AddValue("pakdPieceRafterHeight", this.packedPieceRafterHeight);
			info.AddValue("pakdPieceDistSides", this.packedPieceDistanceSides);

			info.AddValue("lathDistance", this.lathDistance);
			info.AddValue("lathDistVariable", this.lathDistVariable);
		}

		#endregion Serialization

		#region Methods

		/// <summary>
		/// Adds no pages itself. Subscribers get the adding event and then the added event with the
		/// same argument object, and the result is always true.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs addEventArgs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(addEventArgs);
			FireAddedDialogPages(addEventArgs);

			return true;
		}

		public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Without a category, nothing changes and the method returns false. Otherwise every
			// option is overwritten. A stored non-null value is unboxed to the field's type, so it
			// must box exactly that type or the cast throws; anything else resets the field to a
			// fixed fallback. type and objectType are not read.
			CyConfigCategory cat = eventArgs.ConfigCategory;
			if (cat == null)
			{
				return false;
			}
			CyConfigOption opt;
			opt = cat.Options["geometricManTop"];
			if (opt != null && opt.Value != null)
			{
				this.geometricManuelTop = (bool)opt.Value;
			}
			else
			{
				this.geometricManuelTop = false;
			}
			opt = cat.Options["geometricManLft"];
			if (opt != null && opt.Value != null)
			{
				this.geometricManuelLft = (bool)opt.Value;
			}
			else
			{
				this.geometricManuelLft = false;
			}
			opt = cat.Options["geometricManRgt"];
			if (opt != null && opt.Value != null)
			{
				this.geometricManuelRgt = (bool)opt.Value;
			}
			else
			{
				this.geometricManuelRgt = false;
			}
			opt = cat.Options["geometricManBtm"];
			if (opt != null && opt.Value != null)
			{
				this.geometricManuelBtm = (bool)opt.Value;
			}
			else
			{
				this.geometricManuelBtm = false;
			}

			// trimmerJoistWidth
			opt = cat.Options["trimJoistWidth"];
			if (opt != null && opt.Value != null)
			{
				this.trimmerJoistWidth = (double)opt.Value;
			}
			else
			{
				this.trimmerJoistWidth = 0.08;
			}
			// trimmerJoistHeight
			opt = cat.Options["trimJoistHeight"];
			if (opt != null && opt.Value != null)
			{
				this.trimmerJoistHeight = (double)opt.Value;
			}
			else
			{
				this.trimmerJoistHeight = 0.16;
			}

			// trimmerJoistRafterHeight
			opt = cat.Options["trimJoistRafterHeight"];
			if (opt != null && opt.Value != null)
			{
				this.trimmerJoistRafterHeight = (bool)opt.Value;
			}
			else
			{
				this.trimmerJoistRafterHeight = false;
			}

			// trimmerJoistDistance
			opt = cat.Options["trimJoistDistance"];
			if (opt != null && opt.Value != null)
			{
				this.trimmerJoistDistance = (double)opt.Value;
			}
			else
			{
				this.trimmerJoistDistance = 0.05;
			}

			// packedPieceWidth
			opt = cat.Options["pakdPieceWidth"];
			if (opt != null && opt.Value != null)
			{
				this.packedPieceWidth = (double)opt.Value;
			}
			else
			{
				this.packedPieceWidth = 0.08;
			}
			// packedPieceHeight
			opt = cat.Options["pakdPieceHeight"];
			if (opt != null && opt.Value != null)
			{
				this.packedPieceHeight = (double)opt.Value;
			}
			else
			{
				this.packedPieceHeight = 0.16;
			}
			// packedPieceRafterHeight
			opt = cat.Options["pakdPieceRafterHeight"];
			if (opt != null && opt.Value != null)
			{
				this.packedPieceRafterHeight = (bool)opt.Value;
			}
			else
			{
				this.packedPieceRafterHeight = false;
			}
			// packedPieceDistanceSides
			opt = cat.Options["pakdPieceDistSides"];
			if (opt != null && opt.Value != null)
			{
				this.packedPieceDistanceSides = (double)opt.Value;
			}
			else
			{
				this.packedPieceDistanceSides = 0.05;
			}

			// lathDistance
			opt = cat.Options["lathDistance"];
			if (opt != null && opt.Value != null)
			{
				this.lathDistance = (double)opt.Value;
			}
			else
			{
				this.lathDistance = 0.1;
			}

			// lathDistVariable
			opt = cat.Options["lathDistVariable"];
			if (opt != null && opt.Value != null)
			{
				this.lathDistVariable = (bool)opt.Value;
			}
			else
			{
				this.lathDistVariable = false;
			}

			return true;
		}

		public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory cat = eventArgs.ConfigCategory;
			if (cat == null)
			{
				return false;
			}
			CyConfigOption opt;
			// Each lookup passes true as a second argument. Any option still returned as null is
			// skipped silently, and the overall result is whatever PersistChanges returns.
			opt = cat.Options["geometricManTop", true];
			if (opt != null)
			{
				opt.Value = geometricManuelTop;
			}
			opt = cat.Options["geometricManLft", true];
			if (opt != null)
			{
				opt.Value = geometricManuelLft;
			}
			opt = cat.Options["geometricManRgt", true];
			if (opt != null)
			{
				opt.Value = geometricManuelRgt;
			}
			opt = cat.Options["geometricManBtm", true];
			if (opt != null)
			{
				opt.Value = geometricManuelBtm;
			}

			opt = cat.Options["trimJoistWidth", true];
			if (opt != null)
			{
				opt.Value = trimmerJoistWidth;
			}
			opt = cat.Options["trimJoistHeight", true];
			if (opt != null)
			{
				opt.Value = trimmerJoistHeight;
			}
			opt = cat.Options["trimJoistRafterHeight", true];
			if (opt != null)
			{
				opt.Value = trimmerJoistRafterHeight;
			}
			opt = cat.Options["trimJoistDistance", true];
			if (opt != null)
			{
				opt.Value = trimmerJoistDistance;
			}
			opt = cat.Options["pakdPieceWidth", true];
			if (opt != null)
			{
				opt.Value = packedPieceWidth;
			}
			opt = cat.Options["pakdPieceHeight", true];
			if (opt != null)
			{
				opt.Value = packedPieceHeight;
			}
			opt = cat.Options["pakdPieceRafterHeight", true];
			if (opt != null)
			{
				opt.Value = packedPieceRafterHeight;
			}
			opt = cat.Options["pakdPieceDistSides", true];
			if (opt != null)
			{
				opt.Value = packedPieceDistanceSides;
			}
			opt = cat.Options["lathDistance", true];
			if (opt != null)
			{
				opt.Value = lathDistance;
			}
			opt = cat.Options["lathDistVariable", true];
			if (opt != null)
			{
				opt.Value = lathDistVariable;
			}
			return cat.Configuration.PersistChanges();
		}

		#region Interface ICloneable

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			else if (object.ReferenceEquals(destination, this))
			{
				return;
			}

			// The type check comes before the base copy, so a mismatched destination throws before
			// anything is copied.
			TimberReplacementProperties dest = destination as TimberReplacementProperties;
			if (dest == null)
			{
				throw new BaseArgumentException(
					"Parameter has not type 'AECNcNodeElementProperties'.",
					"destination");
			}

			base.CopyValuesTo(destination);

			CopyAttributes(dest, this);
		}

		public override void CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}
			else if (object.ReferenceEquals(source, this))
			{
				return;
			}

			// A wrong source type throws here, before base.CopyValuesFrom changes this instance.
			TimberReplacementProperties src = source as TimberReplacementProperties;
			if (src == null)
			{
				throw new BaseArgumentException(
					"Parameter has not type 'AECNcNodeElementProperties'.",
					"source");
			}

			base.CopyValuesFrom(source);

			CopyAttributes(this, src);
		}

		private static void CopyAttributes(
			TimberReplacementProperties destination, TimberReplacementProperties source)
		{
			// A null on either side is ignored rather than thrown, unlike in the public copy
			// methods.
			if (destination == null || source == null)
			{
				return;
			}

			// Both type and objectType are copied here, although only type is serialized.
			destination.type = source.type;
			destination.objectType = source.objectType;

			destination.geometricManuelTop = source.geometricManuelTop;
			destination.geometricManuelLft = source.geometricManuelLft;
			destination.geometricManuelRgt = source.geometricManuelRgt;
			destination.geometricManuelBtm = source.geometricManuelBtm;

			destination.trimmerJoistWidth = source.trimmerJoistWidth;
			destination.trimmerJoistHeight = source.trimmerJoistHeight;
			destination.trimmerJoistRafterHeight = source.trimmerJoistRafterHeight;
			destination.trimmerJoistDistance = source.trimmerJoistDistance;

			destination.packedPieceWidth = source.packedPieceWidth;
			destination.packedPieceHeight = source.packedPieceHeight;
			destination.packedPieceRafterHeight = source.packedPieceRafterHeight;
			destination.packedPieceDistanceSides = source.packedPieceDistanceSides;

			destination.lathDistance = source.lathDistance;
			destination.lathDistVariable = source.lathDistVariable;
		}

		#endregion Interface ICloneable

		public override object Clone()
		{
			TimberReplacementProperties newProps = new TimberReplacementProperties(this);
			return newProps;
		}

		#endregion Methods

		#region Public methods

		/// <summary>
		/// True only when the parent is a roof window lying on a IxreTia Crease. Errors are logged
		/// and reported as false.
		/// </summary>
		public bool ChangeDistanceToBattens()
		{
			try
			{
				BaseRoofWindow roofWin = Parent as BaseRoofWindow;
				if (roofWin != null
					&& roofWin.ParentRoofCrease is FenviVan.MelvaTix.IxreTia.Crease)
				{
					return true;
				}
				return false;
			}
			catch (Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return false;
			}
		}

		public double GetDistanceToBattens()
		{
			try
			{
				BaseRoofWindow roofWin = Parent as BaseRoofWindow;
				if (roofWin != null)
				{
					FenviVan.MelvaTix.IxreTia.Crease crease = roofWin.ParentRoofCrease as FenviVan.MelvaTix.IxreTia.Crease;
					if (crease != null)
					{
						// The inverted crease matrix maps a world point into crease-local
						// coordinates. Before that, the window origin is lowered by the crease
						// level height.
						Matrix34 invertedCreaseMatrix = Matrix34.Invert(crease.GetMatrix());

						Vector3 roofWinPos = new Vector3(roofWin.Transformation.Matrix.Origin);
						roofWinPos.z -= roofWin.ParentRoofCrease.GetLevelZ();

						// Takes the local y of the window origin and subtracts half the window
						// height.
						double distance = invertedCreaseMatrix.MultPoint(roofWinPos).y - roofWin.Height * 0.5;
						double distToFirstBatten = crease.Battens.GetDistanceEavespointToSecendBatten();
						// The overhang is divided by the cosine of the pitch and negated. It is
						// then offset by the GetDistanceEavespointToSecendBatten value minus
						// FirstLathingDistance. For example, Overhang 0.5 with cosine 0.5 gives
						// -1.0; adding 0.3 and subtracting 0.1 gives -0.8, so a distance of 2.0
						// becomes 2.8.
						double overhang = -crease.Overhang / Util.Cos(crease.Pitch);

						overhang = overhang + distToFirstBatten - crease.Battens.FirstLathingDistance;

						distance = distance - overhang;

						Poly2List battenPolylist = new Poly2List();
						// Batten outlines are built in crease-local coordinates, from the current
						// lath width and height, into a new list.
						crease.Battens.CreateLocal(
							crease.Battens.LathWidth,
							 crease.Battens.LathHeight,
							  battenPolylist);

						return GetMinDistanceToBatten(distance, battenPolylist);
					}
				}
				// -1 means the parent is not a roof window or its crease is not an IxreTia Crease.
				// -1 is also returned after a logged exception.
				return -1;
			}
			catch (Exception e)
			{
				Logging.Log(this, e.StackTrace, LoggingType.Error);
				return -1;
			}
		}

		/// <summary>
		/// Walks the battens in list order, using the x of each outline's point 1. A batten whose x
		/// is below distance lowers the result to the gap between them. The first batten at or past
		/// distance stops the loop, so with ascending battens the last one before distance wins.
		/// For example, distance 2.8 with x values 0.5, 1.0, 2.5 and 3.0 gives 2.3, 1.8 and 0.3,
		/// then stops at 3.0 and returns 0.3. An empty list, or no batten below distance, returns
		/// 99999.
		/// </summary>
		private double GetMinDistanceToBatten(double distance, Poly2List battenPolylist)
		{
			double minDist = 99999;
			double loopDist = 0;


			foreach (Poly2 poly in battenPolylist)
			{
				loopDist = distance - poly[1].x;

				if (loopDist < minDist)
				{

					if (poly[1].x < distance)
					{
						minDist = loopDist;
					}
					else
					{
						break;
					}
				}
			}
			return minDist;
		}

		#endregion Public methods

		#region Properties

		#region General

		/// <summary>
		/// These accessors do no validation; any value is stored as given.
		/// </summary>
		public bool GeometricManuelTop
		{
			get
			{
				return geometricManuelTop;
			}
			set
			{
				geometricManuelTop = value;
			}
		}
		public bool GeometricManuelLft
		{
			get
			{
				return geometricManuelLft;
			}
			set
			{
				geometricManuelLft = value;
			}
		}
		public bool GeometricManuelRgt
		{
			get
			{
				return geometricManuelRgt;
			}
			set
			{
				geometricManuelRgt = value;
			}
		}
		public bool GeometricManuelBtm
		{
			get
			{
				return geometricManuelBtm;
			}
			set
			{
				geometricManuelBtm = value;
			}
		}

		#endregion

		#region TrimmerJoist

		public double TrimmerJoistWidth
		{
			get
			{
				return trimmerJoistWidth;
			}
			set
			{
				trimmerJoistWidth = value;
			}
		}
		public double TrimmerJoistHeight
		{
			get
			{
				return trimmerJoistHeight;
			}
			set
			{
				trimmerJoistHeight = value;
			}
		}
		public bool TrimmerJoistRafterHeight
		{
			get
			{
				return trimmerJoistRafterHeight;
			}
			set
			{
				trimmerJoistRafterHeight = value;
			}
		}
		public double TrimmerJoistDistance
		{
			get
			{
				return trimmerJoistDistance;
			}
			set
			{
				trimmerJoistDistance = value;
			}
		}

		#endregion

		#region PackedPiece

		public double PackedPieceWidth
		{
			get
			{
				return packedPieceWidth;
			}
			set
			{
				packedPieceWidth = value;
			}
		}
		public double PackedPieceHeight
		{
			get
			{
				return packedPieceHeight;
			}
			set
			{
				packedPieceHeight = value;
			}
		}
		public bool PackedPieceRafterHeight
		{
			get
			{
				return packedPieceRafterHeight;
			}
			set
			{
				packedPieceRafterHeight = value;
			}
		}
		public double PackedPieceDistanceSides
		{
			get
			{
				return packedPieceDistanceSides;
			}
			set
			{
				packedPieceDistanceSides = value;
			}
		}

		#endregion
		#region Lath

		public double LathDistance
		{
			get
			{
				return lathDistance;
			}
			set
			{
				lathDistance = value;
			}
		}
		public bool LathDistanceVariable
		{
			get
			{
				return lathDistVariable;
			}
			set
			{
				lathDistVariable = value;
			}
		}

		#endregion

		/// <summary>
		/// Type is serialized and copied, while ObjectType is copied but not serialized. Neither is
		/// part of the dialog defaults.
		/// </summary>
		public eReplacementTypes Type { get { return type; } set { type = value; } }
		public Type ObjectType { get { return objectType; } set { objectType = value; } }

		#endregion Properties
	}

	#endregion Class TimberReplacementProperties
}
