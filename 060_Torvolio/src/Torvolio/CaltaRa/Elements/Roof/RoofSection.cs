/*
 * Describes one section of a roof: a section type, an ordered list of creases (each with height,
 * pitch and overhang), a reference edge, inferior purlin, jamb/sill and ridge purlin settings,
 * wall info and dormers. Constructors, Clone, CopyValuesTo/CopyValuesFrom (through SharedDeepCopy)
 * and the serialization pair build or copy this state, and afterwards point the purlin and sill
 * properties at the first crease. Setting Type discards the creases and rebuilds preset ones for
 * the new type. Geometry queries hand the creases to CyRoofSection and crease objects, and
 * ReadDefaults/WriteDefaults keep the type, ridge cut projection and purlin settings in a
 * "RoofSection" config category.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyRoof;

namespace Torvolio.CaltaRa.Elements.Roof
{
	/// <summary>
	/// dur um einen Roof Abschnitt zu beschreiben
	/// </summary>
	[Serializable]
	public class RoofSection : ICloneable, ISerializable, ICyDialogDefaultsProvider
	{
		#region private section

		private RoofSectionType				roofSectionType;
		/// <summary>
		/// Ordered crease list; index 0 is the crease that the jamb/sill and inferior purlin
		/// properties are attached to wherever parents are set.
		/// </summary>
		protected	RoofCreaseList			roofCreases;
		private		Line3					referenceEdge;
		private		double					ridgeCutProjection;
		private		JampSillProperties		jampSillProps	=	new JampSillProperties();
		private		JampSillInfPurlinProperties jampPurlProps	=	new JampSillInfPurlinProperties();
		private		TemplatePurlin			ridgePurlin	=	new TemplatePurlin();
		private		RoofSectionWallInfo		wallInfo;
		/// <summary>
		/// GUIDs of the dormers, rebuilt from the dormers list in GetObjectData and the only dormer
		/// data read back by the deserialization constructor.
		/// </summary>
		internal	GuidCollList dormerGuids			=	new	GuidCollList();
		/// <summary>
		/// Live dormer objects added through AddDormer; GetObjectData casts each entry to
		/// BaseObject.
		/// </summary>
		internal	BaseObjectCollList dormers		=	new BaseObjectCollList();
		/// <summary>
		/// Held by reference only; the copy constructor passes the same instance to the copy, and
		/// SharedDeepCopy leaves it alone.
		/// </summary>
		private		RoofSection				oppositeSection;
		/// <summary>
		/// Read as a BaseRoof by CreateClonedSectionWithOneSectionRoof; any other type is treated
		/// like no parent.
		/// </summary>
		private		BaseObject				parentObject;
		private		CyDialogPage			dialogPage;

		#endregion

		#region ctors, dtors

		/// <summary>
		/// Builds a Hipped section with one crease from NewCrease. Because NewCrease is virtual, a
		/// derived override runs here before the derived constructor body.
		/// </summary>
		public RoofSection(Line3 refLine)
		{
			this.roofSectionType			=	RoofSectionType.Hipped;
			this.roofCreases	=	new RoofCreaseList(1);
			this.roofCreases.Add(this.NewCrease());
			// A new Line3 is built from refLine, so the section does not hold the caller's
			// instance.
			this.referenceEdge			=	new Line3(refLine);
			// The resource lookups sit in a try so that a failure is logged and the section is
			// still constructed with its other fields set.
			try
			{
				this.jampPurlProps.Purlin.Name = ResourceHelper.GetString("strInferiorPurlin");
				this.ridgePurlin.Name		= ResourceHelper.GetString("strRidgePurlin");
			}
			catch(Exception err)
			{
				Logging.Log(this, err);
			}
		}

		/// <summary>
		/// Picks the crease list constructor argument by type: 1 for Hipped, GableEnd and
		/// HippedGableEnd, 2 for Mansard and HippedGableEndWithHole, 3 for MansardEx. Any other
		/// type leaves roofCreases unassigned, and no crease objects are added here.
		/// </summary>
		public RoofSection(Line3 refLine, RoofSectionType sectionType)
		{
			this.roofSectionType	=	sectionType;
			this.referenceEdge	=	new Line3(refLine);
			
			switch (this.roofSectionType)
			{
				case RoofSectionType.Hipped:
				case RoofSectionType.GableEnd:
				case RoofSectionType.HippedGableEnd:
					this.roofCreases = new RoofCreaseList(1);
					break;
				case RoofSectionType.Mansard:
				case RoofSectionType.HippedGableEndWithHole:
					this.roofCreases = new RoofCreaseList(2);
					break;
				case RoofSectionType.MansardEx:
					this.roofCreases = new RoofCreaseList(3);
					break;
			}
		}

		/// <summary>
		/// Copy constructor used by Clone. Ridge purlin, inferior purlin properties and every
		/// crease are cloned, while OppositeSection is shared with the source.
		/// </summary>
		public RoofSection(RoofSection source)
		{
			this.ridgePurlin			=	source.ridgePurlin.Clone() as TemplatePurlin;
			this.ridgeCutProjection			=	source.ridgeCutProjection;
			this.OppositeSection =	source.OppositeSection;
			this.roofSectionType			=	source.roofSectionType;
			this.referenceEdge			=	new Line3(source.referenceEdge);
			this.jampPurlProps			=	source.jampPurlProps.Clone() as JampSillInfPurlinProperties;
			this.roofCreases		=	new RoofCreaseList();

			foreach (RoofCrease rc in source.roofCreases)
			{
				this.roofCreases.Add(rc.Clone() as RoofCrease);
			}

			// The dormer list is copied only when the source has entries; otherwise the copy keeps
			// the empty list from the field initializer.
			if(null != source.dormers && 0 < source.dormers.Count) 
			{
				this.dormers					=	new BaseObjectCollList(source.dormers);
			}
			
			if (null != source.wallInfo)
			{
				this.wallInfo					=	new RoofSectionWallInfo(source.wallInfo);
			}
			else
			{
				this.wallInfo					=	null;
			}
		}

		/// <summary>
		/// Reads the values under the same keys GetObjectData writes. Any exception ends the block
		/// silently, so fields after the failing read keep their initializer or default values.
		/// </summary>
		public RoofSection(SerializationInfo info, StreamingContext context)
		{
			try 
			{
				this.roofSectionType				=	(RoofSectionType)info.GetValue("RoofSectionType", typeof(RoofSectionType));
				this.roofCreases		=	(RoofCreaseList)info.GetValue("RoofCreases", typeof(RoofCreaseList));
				// Deserialized creases are pointed back at this section; null entries are skipped.
				foreach (RoofCrease creaseinfo in this.roofCreases)
				{
					if (null != creaseinfo)
					{
						creaseinfo.ParentSection = this;
					}
				}
				this.referenceEdge				=	(Line3)info.GetValue("RefLine", typeof(Line3));
				this.jampPurlProps				=	(JampSillInfPurlinProperties)info.GetValue("jampPurlProps", typeof(JampSillInfPurlinProperties)) as JampSillInfPurlinProperties;
				this.jampSillProps				=	(JampSillProperties)info.GetValue("jampSillProps", typeof(JampSillProperties)) as JampSillProperties;
				// Needs at least one crease; the inferior purlin and sill properties are attached
				// to the first one.
				this.jampPurlProps.ParentCrease	=	this.roofCreases[0];
				this.jampSillProps.ParentCrease	=	this.roofCreases[0];
				this.ridgePurlin				=	(TemplatePurlin)info.GetValue("ridgePurlin", typeof(TemplatePurlin));
				this.ridgeCutProjection				=	(double)info.GetValue("ridgeCutProjection", typeof(double));
				// Only the GUIDs come back here; the dormers list is not read.
				this.dormerGuids				=	(GuidCollList)info.GetValue("DormerGuids", typeof(GuidCollList));
				this.wallInfo				=	(RoofSectionWallInfo)info.GetValue("WallInfo", typeof(RoofSectionWallInfo));
			}
			catch
			{				
			}		
		}

		#endregion

		#region Property Ridge Purlin

		public TemplatePurlin RidgePurlin
		{
			get
			{
				return this.ridgePurlin;
			}
		}

		/// <summary>
		/// Property for the roof section wall properties
		/// </summary>
		public RoofSectionWallInfo WallInfo
		{
			get
			{
				return this.wallInfo;
			}
			set
			{
				this.wallInfo = value;
			}
		}

		#endregion

		#region Properties für den unteren Winkel: Pfetschen + Fensterbänkchen

		/// <summary>
		/// Property for accessing the inferior purlin
		/// </summary>
		public TemplatePurlin InferiorPurlin
		{
			get
			{
				return this.jampPurlProps.Purlin;
			}
			set
			{
				this.jampPurlProps.Purlin = value;
			}
		}

		public double InferiorPurlinWidth
		{
			get
			{
				// Width and height of the inferior purlin are the x and y of its Size.
				return this.InferiorPurlin.Size.x;
			}
			set
			{
				this.InferiorPurlin.Size.x = value;
			}
		}
		
		public double InferiorPurlinHeight
		{
			get
			{
				return this.InferiorPurlin.Size.y;
			}
			set
			{
				this.InferiorPurlin.Size.y = value;
			}
		}

		public JampSillProperties JampSillProps
		{
			get
			{
				return this.jampSillProps;
			}
			set
			{
				this.jampSillProps = value;
			}
		}

		public JampSillInfPurlinProperties JampPurlProps
		{
			get
			{
				return this.jampPurlProps;
			}
			set
			{
				this.jampPurlProps = value;
			}
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Property for accessing the RoofSection Reference Line
		/// </summary>
		public Line3 ReferenceEdge
		{
			get
			{
				return this.referenceEdge;
			}
			set
			{
				// Stores a new Line3 built from value rather than the assigned instance.
				this.referenceEdge = new Line3(value);
			}
		}

		public RoofSection OppositeSection
		{
			get
			{
				return this.oppositeSection;
			}
			set
			{
				this.oppositeSection = value;
			}
		}

		#endregion

		#region ICloneable Members

		public virtual object Clone()
		{
			return new RoofSection(this);
		}

		#endregion

		#region Roof Crease Property

		/// <summary>
		/// Factory for creases owned by this section; derived sections can override it, and the
		/// constructor, Type setter and SharedDeepCopy all create creases through it.
		/// </summary>
		public virtual RoofCrease NewCrease()
		{
			return new RoofCrease(this);
		}

		public RoofSectionType Type
		{
			get
			{
				return this.roofSectionType;
			}
			// Assigning the current type does nothing. Any other value clears all creases and adds
			// preset ones, pitches in radians (45d / 180 * π ≈ 0.785). Example: Mansard gets a
			// first crease at height 0.5, 60°, overhang 0.5 and a second at 2.9, 30°, no overhang.
			// Types that reach default end with an empty list.
			set
			{
				if (this.roofSectionType == value)
				{
					return;
				}

				this.roofSectionType = value;
				this.roofCreases.Clear();
				RoofCrease rc = null;
				switch (this.roofSectionType)
				{
					case RoofSectionType.Hipped:
					case RoofSectionType.Roof:
					case RoofSectionType.Quad:
					case RoofSectionType.Quad2:
					case RoofSectionType.AsymmetricalDoublePitch:
					case RoofSectionType.MonoPitch:
						rc = this.NewCrease();
						rc.Height = 0.5;
						rc.Pitch = 45d / 180 * Math.PI;
						rc.Overhang = 0.5;
						this.roofCreases.Add(rc);
						break;
						
					case RoofSectionType.Mansard:
						rc = this.NewCrease();
						rc.Height = 0.5;
						rc.Pitch = 60d / 180 * Math.PI;
						rc.Overhang = 0.5;
						this.roofCreases.Add(rc);
						rc = this.NewCrease();
						rc.Height = 2.9;
						rc.Pitch = 30d / 180 * Math.PI;
						rc.Overhang = 0.0;
						this.roofCreases.Add(rc);
						break;

					case RoofSectionType.MansardEx:
						rc = this.NewCrease();
						rc.Height = .5;
						rc.Pitch = 25d / 180 * Math.PI;
						rc.Overhang = .5;
						this.roofCreases.Add(rc);
						rc = this.NewCrease();
						rc.Height = 1d;
						rc.Pitch = 60d / 180 * Math.PI;
						rc.Overhang = 0.0;
						this.roofCreases.Add(rc);
						rc = this.NewCrease();
						rc.Height = 3d;
						rc.Pitch = 30d / 180 * Math.PI;
						rc.Overhang = 0.0;
						this.roofCreases.Add(rc);
						break;

					// Gable-like types get a single vertical crease (90°) at height 0 with a 0.6
					// overhang.
					case RoofSectionType.GableEnd:
					case RoofSectionType.Gable:
					case RoofSectionType.Triangle:
					case RoofSectionType.Symmetrical:
					case RoofSectionType.MonoPitchReverse:
					case RoofSectionType.GableShed:
						rc = this.NewCrease();
						rc.Height = 0.0;
						rc.Pitch = 90d / 180 * Math.PI;
						rc.Overhang = 0.6;
						this.roofCreases.Add(rc);
						break;

					case RoofSectionType.Flat:
						rc = this.NewCrease();
						rc.Height = 0.5;
						rc.Pitch = 0.0;
						rc.Overhang = 0.5;
						this.roofCreases.Add(rc);
						break;

					case RoofSectionType.HippedGableEnd:
						rc = this.NewCrease();
						rc.Height = 3.0;
						rc.Pitch = 45d / 180 * Math.PI;
						rc.Overhang = 0.5;
						this.roofCreases.Add(rc);
						break;

					// Two creases: a 45° crease at 2.9, then a vertical one at 3.5 with a 0.2
					// overhang.
					case RoofSectionType.HippedGableEndWithHole:
						rc = this.NewCrease();
						rc.Height = 2.9;
						rc.Pitch = 45d / 180 * Math.PI;
						rc.Overhang = 0.5;
						this.roofCreases.Add(rc);
						rc = this.NewCrease();
						rc.Height = 3.5;
						rc.Pitch = 90d / 180 * Math.PI;
						rc.Overhang = 0.2;
						this.roofCreases.Add(rc);
						break;

					default:
						break;
				}
			}
		}

		/// <summary>
		/// Returns the roof crease property
		/// </summary>
		public RoofCreaseList RoofCreases
		{
			get
			{
				return this.roofCreases;
			}
		}

		#endregion

		#region IDialogDefaultsProvider Members
		
		/// <summary>
		/// Returns false only when the event carries no config category. If the "RoofSection"
		/// subcategory is missing it returns true and changes nothing.
		/// </summary>
		public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory configCategory = eventArgs.ConfigCategory;
			bool success = true;

			if (null != configCategory)
			{
				CyConfigCategory roofSectionConfigCategory = configCategory.FindCategory("RoofSection");

				if (null != roofSectionConfigCategory)
				{
					CyConfigOption configOption
						= roofSectionConfigCategory.Options["RoofSectionType"];
					if (null != configOption && null != configOption.Value)
					{
						// Writes the field directly, bypassing the Type setter, so the existing
						// creases are not rebuilt for the loaded type.
						this.roofSectionType = (RoofSectionType)configOption.Value;
					}
					else
					{
						// A missing or empty option falls back to Hipped, just as
						// ridgeCutProjection falls back to 0.0 below.
						this.roofSectionType = RoofSectionType.Hipped;
					}

					this.jampPurlProps.ReadDefaults(eventArgs);
					this.jampSillProps.ReadDefaults(eventArgs);

					// The category name is assigned before the ridge purlin reads, so it reads
					// under "RidgePurlin"; WriteDefaults does the same before writing.
					this.ridgePurlin.CatName = "RidgePurlin";
					this.ridgePurlin.ReadDefaults(eventArgs);

					configOption = roofSectionConfigCategory.Options["ridgeCutProjection"];
					if (null != configOption && null != configOption.Value)
					{
						this.ridgeCutProjection = (double)configOption.Value;
					}
					else
					{
						this.ridgeCutProjection = 0.0;
					}
				}
			}
			else
			{
				success = false;
			}

			return success;
		}

		/// <summary>
		/// Creates the "RoofSection" subcategory when absent. Returns false only when the event
		/// carries no config category.
		/// </summary>
		public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool success = true;
			CyConfigCategory configCategory = eventArgs.ConfigCategory;

			if (null != configCategory)
			{
				CyConfigCategory roofSectionConfigCategory
					= configCategory.FindCategory("RoofSection");

				if (null == roofSectionConfigCategory)
				{
					// create a new Category
					roofSectionConfigCategory
						= new CyConfigCategory("RoofSection");
					configCategory.Categories.Add(roofSectionConfigCategory);
				}

				CyConfigOption configOption
					= roofSectionConfigCategory.Options["RoofSectionType", true];
				if (null != configOption)
				{
					// Stored as an int; ReadDefaults casts the stored value back to
					// RoofSectionType.
					configOption.Value = (int)this.roofSectionType;
				}

				this.jampPurlProps.WriteDefaults(eventArgs);
				this.jampSillProps.WriteDefaults(eventArgs);

				this.ridgePurlin.CatName = "RidgePurlin";
				this.ridgePurlin.WriteDefaults(eventArgs);

				configOption = roofSectionConfigCategory.Options["ridgeCutProjection", true];
				if (null != configOption)
				{
					configOption.Value = this.ridgeCutProjection;
				}
			}
			else
			{
				success = false;
			}

			return success;
		}
		
		#endregion

		/// <summary>
		/// Returnes the ridge cut projection for rafters
		/// </summary>
		public double RafterRidgeCutProjection
		{
			get
			{
				return this.ridgeCutProjection;
			}
			set
			{
				this.ridgeCutProjection = value;
			}
		}

		/// <summary>
		/// Parent (CyRoof) Object
		/// </summary>
		public BaseObject ParentObject
		{
			get
			{
				return this.parentObject;
			}
			set
			{
				this.parentObject = value;
			}
		}

		/// <summary>
		/// Gets the associated CyDialogs Page.
		/// Will be null if no Page is assigned.
		/// </summary>
		public CyDialogPage DialogPage
		{
			get
			{
				return this.dialogPage;
			}
			set
			{
				this.dialogPage = value;
			}
		}

		/// <summary>
		/// Z-Range Berechnungen
		/// (wird nach dem einlesen von xml-Dateien benötigt)
		/// </summary>
		public void MoveZ(double z)
		{
			#region pfette bewegen

			// Shifts the inferior purlin's support height and every crease by the same z, so a
			// section read at one level can be moved as a whole.
			if (this.InferiorPurlin != null)
				this.InferiorPurlin.SuppHeight += z;

			#endregion
			
			#region traufkante bewegen

			foreach (RoofCrease rc in this.RoofCreases)
			{
				rc.MoveZ(z);
			}
			#endregion
		}
 
		/// <summary>
		/// indicate that dormer must alloted to roofsection
		/// </summary>		
		public virtual void AddDormer(BaseDormer dormer)
		{
			this.dormers.Add(dormer);
		}

		internal BaseObjectCollList Dormers
		{
			get
			{
				return this.dormers;
			}
		}

        /// <summary>
        /// Cloned theSection und erzeugt für das zweimalige erzeugen einer 1-Teil Dachfläche
        /// </summary>
        public virtual RoofSection CreateClonedSectionWithOneSectionRoof()
        {
            // Clones this section so it can become the only section of a new roof. Each cloned
            // crease gets a fixed width taken from the matching original crease's CreaseReference,
            // with 3 as the floor: width 4.2 stays 4.2, width 2.5 or no reference gives 3.
            RoofSection clonedSection;
            clonedSection = this.Clone() as RoofSection;
            if (clonedSection == null)
                throw new BaseArgumentNullException("clonedSection");

            for (int i = 0; i < clonedSection.RoofCreases.Count; i++)
            {
                RoofCrease crease = this.RoofCreases[i];
                if (crease.CreaseReference != null && 3 < crease.CreaseReference.Width)
                    clonedSection.RoofCreases[i].FixWidth = crease.CreaseReference.Width;
                else
                    clonedSection.RoofCreases[i].FixWidth = 3;
            }

            // Style properties come from a clone of the parent roof's first Properties entry with
            // its sections cleared; with no BaseRoof parent, or when that entry is not
            // RoofStyleProperties, fresh properties are used.
            RoofStyleProperties styleProps = null;
            BaseRoof parentRoof = null;
            if (this.ParentObject != null)
                parentRoof = this.ParentObject as BaseRoof;
            if (parentRoof != null)
            {
                RoofStyleProperties localStyleProps = parentRoof.Properties[0] as RoofStyleProperties;
                if (localStyleProps != null)
                {
                    styleProps = localStyleProps.Clone() as RoofStyleProperties;
                    styleProps.RoofSections.Clear();
                }
            }

            if (styleProps == null)
                styleProps = new RoofStyleProperties();
            styleProps.RoofSections.Add(clonedSection);

            // Without a BaseRoof parent no new roof is created and the clone keeps no parent.
            clonedSection.ParentObject = (parentRoof != null) ? (parentRoof.NewRoof(styleProps, false)) as BaseRoof : null;
            return clonedSection;
        }

		/// <summary>
		/// Clears both dormer collections together so the object list and the GUID list do not
		/// drift apart.
		/// </summary>
		protected void ClearDormerFields()
		{
			this.dormers.Clear();
			this.dormerGuids.Clear();
		}

		/// <summary>
		/// For each crease of src, creates the matching Cy crease against des, links the two both
		/// ways, re-parents the crease to src and appends the Cy crease to des in list order. Each
		/// call replaces the CreaseReference of src's creases.
		/// </summary>
		public static void CopyValuesTo(RoofSection src, CyRoofSection des)
		{
			foreach (RoofCrease creaseInfo in src.RoofCreases)
			{
				CyRoofCreaseBase crease = creaseInfo.CreateCyRoofCrease(des);
				creaseInfo.CreaseReference = crease;
				creaseInfo.ParentSection = src;
				crease.CreaseDataReference = creaseInfo;

				des.AddCrease(crease);
			}
		}

		/// <summary>
		/// allot roof section properties
		/// </summary>		
		public virtual void SetParents()
		{
			// Needs at least one crease. ParentSection is set between UpdateParentReferences and
			// OnReconstructReferences, so the reconstruct step sees this section as parent.
			this.jampPurlProps.ParentCrease	=	this.jampSillProps.ParentCrease = this.RoofCreases[0];
			
			foreach (RoofCrease rc in this.RoofCreases)
			{
				rc.UpdateParentReferences();
				// allot parents
				rc.ParentSection = this;
				rc.OnReconstructReferences();
			}
		}

		public virtual void CalcCreases()
		{
		}

		public virtual void InitCreasesOfSection()
		{
		}

		#region NEW methods

		/// <summary>
		/// Builds a temporary CyRoofSection from the reference edge and creases and asks it for the
		/// height at distanceY. Returns false with height 0 when it reports no result or anything
		/// throws. Afterwards the creases reference the temporary Cy creases.
		/// </summary>
		public bool ComputeHeightInDistance(double distanceY, out double height)
		{
			height = 0.0;
			try
			{
				CyRoofSection csec = new CyRoofSection(this.ReferenceEdge);
				RoofSection.CopyValuesTo(this, csec);
				DoubleObject d = new DoubleObject();
				if (csec.ComputeHeightInDistance(distanceY, d))
				{
					height = d.Value;
					return true;
				}
				else
				{
					return false;
				}
			}
			catch
			{
				return false;
			}
		}

		/// <summary>
		/// Moves both endpoints of the existing reference edge through M in place rather than
		/// replacing the Line3.
		/// </summary>
		internal void Transform(Torvolio.CyMath.Matrix34 M)
		{
			this.referenceEdge.p1 = M.MultPoint(this.referenceEdge.p1);
			this.referenceEdge.p2 = M.MultPoint(this.referenceEdge.p2);
		}

		/// <summary>
		/// Collects the surfaces of all creases in crease order. Each polygon is cast to
		/// CyRoofSurface, which throws InvalidCastException for any other Poly3.
		/// </summary>
		public CyMath.Collections.Poly3List GetSurfaces()
		{

			CyMath.Collections.Poly3List polyList = new CyMath.Collections.Poly3List();
			IRoofCreaseEnumerator rcEnum = this.RoofCreases.GetEnumerator();
			while (rcEnum.MoveNext())
			{
				foreach (CyMath.Geo3D.Poly3 poly in rcEnum.Current.GetSurfaces())
				{
					CyRoofSurface crSurf = (CyRoofSurface)poly;
					polyList.Add(crSurf);
				}
			}

			return polyList;
		}		

		#endregion

        #region Static Methods

        /// <summary>
        /// Copies type, cloned reference edge, purlins, sill properties, ridge cut projection,
        /// creases, dormers and wall info from source into destination. Opposite section, parent
        /// object, dialog page and dormer GUIDs are not touched.
        /// </summary>
        static void SharedDeepCopy(RoofSection destination, RoofSection source)
        {
            destination.roofSectionType                = source.roofSectionType;
            destination.referenceEdge				   = source.referenceEdge.Clone() as Line3;
            destination.ridgePurlin				   = source.ridgePurlin.Clone() as TemplatePurlin;
            destination.ridgeCutProjection				   = source.ridgeCutProjection;
            destination.jampPurlProps				   = source.jampPurlProps.Clone() as JampSillInfPurlinProperties;
            destination.jampSillProps				   = source.jampSillProps.Clone() as JampSillProperties;

            // Existing destination creases are reused when the counts match; otherwise a new list
            // of NewCrease objects is built first. Example: destination with 1 crease, source
            // Mansard with 2, gives a fresh list of two creases that are then filled.
            int count = source.roofCreases.Count;
            if (destination.roofCreases.Count != count)
            {
                destination.roofCreases = new RoofCreaseList();
                for (int i = 0; i < count; i++)
                {
                    destination.roofCreases.Add(destination.NewCrease());
                }
            }

            for (int i = 0; i < count; i++)
            {
                destination.roofCreases[i].CopyValuesFrom(source.roofCreases[i]);
            }
            
            // The destination gets its own list, but it holds the same dormer instances as the
            // source.
            if (source.dormers!= null)
            {
                destination.dormers = new BaseObjectCollList();
                foreach (IBaseObject iBO in source.dormers)
                {
                    BaseDormer dormer = (BaseDormer)iBO;
                    destination.dormers.Add(dormer);
                }
            }

            if (null != source.wallInfo)
            {
                destination.wallInfo = new RoofSectionWallInfo(source.wallInfo);
            }
            else
            {
                destination.wallInfo = null;
            }
        }

        #endregion

        /// <summary>
        /// copy values from this to destination
        /// does not allot parents
        /// </summary>
        public virtual void CopyValuesTo(RoofSection destination)
        {
            #region check

            if (destination == null)
                throw new BaseArgumentNullException("destination");

            if (destination == this)
                return;

            #endregion

            SharedDeepCopy(destination, this);
            destination.jampPurlProps.ParentCrease = destination.RoofCreases[0];
            destination.jampSillProps.ParentCrease = destination.RoofCreases[0];
        }

        /// <summary>
        /// copy values from source to this
        /// does not allot parents
        /// </summary>
        /// <param name="source"></param>
        public void CopyValuesFrom(RoofSection source)
        {
            #region check

            if (source == null)
                throw new BaseArgumentNullException("source");

            if (source == this)
                return;

            #endregion

            SharedDeepCopy(this, source);
            this.jampPurlProps.ParentCrease = this.RoofCreases[0];
            this.jampSillProps.ParentCrease = this.RoofCreases[0];
        }

		#region ISerializable Members
		/// <summary>
		/// Rebuilds dormerGuids from the live dormers on every call, replacing the field, and then
		/// writes all values under the keys the deserialization constructor reads.
		/// </summary>
		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			this.dormerGuids = new GuidCollList();
			foreach (IBaseObject iBO in this.dormers)
			{
				BaseObject baseObject = (BaseObject)iBO;
				this.dormerGuids.Add(baseObject.ObjectGuid);
			}
			info.AddValue("RoofSectionType", this.roofSectionType);
			info.AddValue("RoofCreases", this.roofCreases);
			info.AddValue("RefLine", this.referenceEdge);
			info.AddValue("jampPurlProps", this.jampPurlProps);
			info.AddValue("jampSillProps", this.jampSillProps);
			info.AddValue("ridgePurlin", this.ridgePurlin);
			info.AddValue("ridgeCutProjection", this.ridgeCutProjection);
			info.AddValue("DormerGuids", this.dormerGuids);
			info.AddValue("WallInfo", this.wallInfo);
		}
		#endregion
	}
}
