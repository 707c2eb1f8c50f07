/*
 * Holds the size and placement settings of a horizontal member between a roof crease and its
 * opposite crease, either a collar beam or ridge straps, and turns them into drawable 2D geometry.
 * Settings persist in two ways: field by field through ISerializable, and as dialog defaults
 * through a config category named by the piece type. Compute derives the support height from a
 * purlin of the parent crease. CreateTiePiecePoly then clips the piece between the two crease
 * lines into a four-point outline and fills caller lists with drill shapes. The parent crease is
 * shared state that UpdateParentCrease replaces for ridge straps, and it is not serialized, so
 * Init must supply it again before geometry is built.
 */
namespace FenviVan.MelvaTix.IxreTia
{
	using System;
	using System.Drawing;
	using System.Runtime.Serialization;

	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.Roof;
	using Torvolio.CyGUI.Base;
	using Torvolio.PrilaZo.Configuration;


	[Serializable]
	public class TiePiece : System.ICloneable, ISerializable, ICyDialogDefaultsProvider
	{
		#region attributes

		/// <summary>
		/// Chosen at construction and fixed afterwards except through CopyValues or
		/// deserialization; it selects defaults, the config section name and several branches
		/// below.
		/// </summary>
		private eTiePieceType		m_type;
		private eTiePieceAlignment	m_align;
		/// <summary>
		/// eFree means the height is set by hand; eBelow, eAbove and eBetween let Compute place the
		/// piece against a purlin.
		/// </summary>
		private eTiePieceLocation	m_location;
		private double				m_width;
		private double				m_height;
		/// <summary>
		/// Lap depth: how far the piece reaches into the purlin it sits below or above (see
		/// Compute).
		/// </summary>
		private double				m_overlap;

		/// <summary>
		/// Height of the underside of the piece; the top is m_supHeight + m_height.
		/// </summary>
		private double				m_supHeight;
		/// <summary>
		/// Distance by which the crease lines are offset before clipping, so the outline ends a
		/// little inside the rafter faces.
		/// </summary>
		private double				m_cutProj;
		/// <summary>
		/// Used only for ridge straps on an absolute ridge purlin, as the gap below the crease's
		/// top cut point.
		/// </summary>
		private double				m_ridgeOffset;
		private bool				m_create;
		/// <summary>
		/// Index into the parent crease's purlins; -1 means no purlin.
		/// </summary>
		private int					m_purlinIndex;
		private bool				m_createDrillRafter;
		private bool				m_createDrillPurlin;
		private double				m_diameterDrillRafter;
		private double				m_diameterDrillPurlin;

		/// <summary>
		/// Not serialized and copied by reference; every geometry method dereferences it, so it
		/// must be set through the constructor, Init or ParentCrease first.
		/// </summary>
		private Crease				m_crease;
		/// <summary>
		/// Opaque tag; when set, the drill code casts it to CyDialogPage.
		/// </summary>
		private object				m_tag;

		#endregion attributes


		#region creation

		/// <summary>
		/// Collar beams start free at 0.06 by 0.2 with no purlin; any other type starts below
		/// purlin 0 at 0.03 by 0.12. Both start with 2.55 support height, no lap, double-sided
		/// alignment and drills off.
		/// </summary>
		public TiePiece(Crease parentCrease, eTiePieceType type)
		{
			m_type			= type;
			m_supHeight		= 2.55;
			m_overlap		= 0.0;
			m_align			= eTiePieceAlignment.eDoubleSided;
			m_ridgeOffset	= 0.5;
			if(type == eTiePieceType.eCollarBeam)
			{
				m_location = eTiePieceLocation.eFree;
				m_purlinIndex = -1;
				m_width = 0.06;
				m_height = 0.2;
				m_cutProj = 0.003;
			}
			else
			{
				m_location = eTiePieceLocation.eBelow;
				m_purlinIndex = 0;
				m_width = 0.03;
				m_height = 0.12;
				m_cutProj = 0.003;
			}
			m_create = false;
			m_createDrillRafter = false;
			m_createDrillPurlin = false;
			m_diameterDrillRafter = 0.014;
			m_diameterDrillPurlin = 0.014;
			m_crease = parentCrease;
		}

		/// <summary>
		/// Copy constructor; shares the crease and tag references with the source (see CopyValues).
		/// </summary>
		public TiePiece(TiePiece source)
		{
			CopyValues(source);
		}

		/// <summary>
		/// Restores every value field written by GetObjectData; crease and tag stay null until Init
		/// or ParentCrease sets them.
		/// </summary>
		protected TiePiece(SerializationInfo info, StreamingContext context)
		{	
			m_type = (eTiePieceType)info.GetValue("Type", typeof(eTiePieceType));
			m_align = (eTiePieceAlignment)info.GetValue("Alignment", typeof(eTiePieceAlignment));
			m_location = (eTiePieceLocation)info.GetValue("Location", typeof(eTiePieceLocation));
			m_width = (double)info.GetValue("Width", typeof(double));
			m_height = (double)info.GetValue("Height", typeof(double));
			m_overlap = (double)info.GetValue("LapDepth", typeof(double));
			m_supHeight = (double)info.GetValue("SupportHeight", typeof(double));
			m_cutProj = (double)info.GetValue("CutProjection", typeof(double));
			m_ridgeOffset = (double)info.GetValue("RidgeOffset", typeof(double));
			m_create = (bool)info.GetValue("Create", typeof(bool));
			m_purlinIndex = (int)info.GetValue("PurlinIndex", typeof(int));
			m_createDrillRafter = (bool)info.GetValue("CreateDrillRafter", typeof(bool));
			m_createDrillPurlin = (bool)info.GetValue("CreateDrillPurlin", typeof(bool));
			m_diameterDrillRafter = (double)info.GetValue("DrillDiameterRafter", typeof(double));
			m_diameterDrillPurlin = (double)info.GetValue("DrillDiameterPurlin", typeof(double));
		}

		#endregion creation


		#region methods

		/// <summary>
		/// Gives a copy that shares the parent crease and tag with this piece.
		/// </summary>
		public object Clone()
		{
			return new TiePiece(this);
		}

		/// <summary>
		/// Returns false only when no config category is given. If the type's section is missing it
		/// returns true and changes nothing. Otherwise each option that is absent or null falls
		/// back to a fixed value, not to the current field value. Location, purlin index, ridge
		/// offset and the purlin drill flag are never read here.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category;
			string sCategoryName;
			CyConfigCategory section;
			CyConfigOption option;
			bool bReturn = true;


			category = eventArgs.ConfigCategory;
			if(category!=null)
			{
				sCategoryName = "";
				// Types other than collar beam and ridge straps keep an empty name for the lookup.
				switch(m_type)
				{
					case eTiePieceType.eCollarBeam:
						sCategoryName = "TiePieceProperties";
						break;

					case eTiePieceType.eRidgeStraps:
						sCategoryName = "RidgeStrapsProperties";
						break;
				}

				section = category.FindCategory(sCategoryName);
				if(section!=null)
				{
					option = section.Options["mSupportHeight"];
					if(option!=null && option.Value!=null)
						m_supHeight = (double)option.Value;
					else
						m_supHeight = 1.2;

					option = section.Options["mLapDepth"];
					if(option!=null && option.Value!=null)
						m_overlap = (double)option.Value;
					else
						m_overlap = 0.0;

					option = section.Options["mAlignment"];
					if(option!=null && option.Value!=null)
						m_align = (eTiePieceAlignment)option.Value;
					else
						m_align = eTiePieceAlignment.eDoubleSided;

					option = section.Options["mWidth"];
					if(option!=null && option.Value!=null)
						m_width = (double)option.Value;
					else
					{
						// Fallbacks follow the type, as in the constructor: 0.06 by 0.2 for collar
						// beams and 0.03 by 0.12 for ridge straps.
						m_width = 0.06;
						if(m_type==eTiePieceType.eRidgeStraps)
							m_width = 0.03;
					}

					option = section.Options["mHeight"];
					if(option!=null && option.Value!=null)
						m_height = (double)option.Value;
					else
					{
						m_height = 0.2;
						if(m_type==eTiePieceType.eRidgeStraps)
							m_height = 0.12;
					}

					option = section.Options["mCutProjection"];
					if(option!=null && option.Value!=null)
						m_cutProj = (double)option.Value;
					else
					{
						m_cutProj = 0.003;
						if(m_type==eTiePieceType.eRidgeStraps)
							m_cutProj = 0.003;
					}

					option = section.Options["mCreateDrillRafter"];
					if(option!=null && option.Value!=null)
						m_createDrillRafter = (bool)option.Value;
					else
						m_createDrillRafter = false;

					option = section.Options["mDrillDiameterRafter"];
					if(option!=null && option.Value!=null)
						m_diameterDrillRafter = (double)option.Value;
					else
						m_diameterDrillRafter = 0.012;

					option = section.Options["mDrillDiameterPurlin"];
					if(option!=null && option.Value!=null)
						m_diameterDrillPurlin = (double)option.Value;
					else
						m_diameterDrillPurlin = 0.012;

					// Only ridge straps store the create flag.
					if(m_type==eTiePieceType.eRidgeStraps)
					{
						option = section.Options["mCreate"];
						if(option!=null && option.Value!=null)
							m_create = (bool)option.Value;
						else
							m_create = false;
					}
				}
			}
			else
				bReturn = false;

			return bReturn;
		}

		/// <summary>
		/// Mirror of ReadDefaults. It writes the same option names so a later read finds them, and
		/// it adds the type's section to the category when it is missing. It returns false only
		/// when there is no config category.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category;
			string sCategoryName;
			CyConfigCategory section;
			CyConfigOption option;
			bool bReturn = true;


			category = eventArgs.ConfigCategory;
			if(category!=null)
			{
				sCategoryName = "";
				switch(m_type)
				{
					case eTiePieceType.eCollarBeam:
						sCategoryName = "TiePieceProperties";
						break;

					case eTiePieceType.eRidgeStraps:
						sCategoryName = "RidgeStrapsProperties";
						break;
				}

				section = category.FindCategory(sCategoryName);
				if(section==null)
				{
					section = new CyConfigCategory(sCategoryName);
					category.Categories.Add(section);
				}

				option = section.Options["mSupportHeight", true];
				if(option!=null)
					option.Value = m_supHeight;

				option = section.Options["mLapDepth", true];
				if(option!=null)
					option.Value = m_overlap;

				option = section.Options["mAlignment", true];
				if(option!=null)
					option.Value = m_align;

				option = section.Options["mWidth", true];
				if(option!=null)
					option.Value = m_width;

				option = section.Options["mHeight", true];
				if(option!=null)
					option.Value = m_height;

				option = section.Options["mCutProjection", true];
				if(option!=null)
					option.Value = m_cutProj;

				option = section.Options["mCreateDrillRafter", true];
				if(option!=null)
					option.Value = m_createDrillRafter;

				option = section.Options["mDrillDiameterRafter", true];
				if(option!=null)
					option.Value = m_diameterDrillRafter;

				option = section.Options["mDrillDiameterPurlin", true];
				if(option!=null)
					option.Value = m_diameterDrillPurlin;

				if(m_type==eTiePieceType.eRidgeStraps)
				{
					option = section.Options["mCreate", true];
					if(option!=null)
						option.Value = m_create;
				}
			}
			else
				bReturn = false;

			return bReturn;
		}

		/// <summary>
		/// Writes the fifteen value fields under fixed keys that the serialization constructor
		/// reads back. Crease and tag are left out.
		/// </summary>
		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("Type", m_type);
			info.AddValue("Alignment", m_align);
			info.AddValue("Location", m_location);
			info.AddValue("Width", m_width);
			info.AddValue("Height", m_height);
			info.AddValue("LapDepth", m_overlap);
			info.AddValue("SupportHeight", m_supHeight);
			info.AddValue("CutProjection", m_cutProj);
			info.AddValue("RidgeOffset", m_ridgeOffset);
			info.AddValue("Create", m_create);
			info.AddValue("PurlinIndex", m_purlinIndex);
			info.AddValue("CreateDrillRafter", m_createDrillRafter);
			info.AddValue("CreateDrillPurlin", m_createDrillPurlin);
			info.AddValue("DrillDiameterRafter", m_diameterDrillRafter);
			info.AddValue("DrillDiameterPurlin", m_diameterDrillPurlin);
		}

		/// <summary>
		/// Copies all value fields and shares the crease and tag references rather than duplicating
		/// them.
		/// </summary>
		public void CopyValues(TiePiece source)
		{
			m_align = source.m_align;
			m_createDrillPurlin = source.m_createDrillPurlin;
			m_create = source.m_create;
			m_createDrillRafter = source.m_createDrillRafter;
			m_cutProj = source.m_cutProj;
			m_diameterDrillPurlin = source.m_diameterDrillPurlin;
			m_diameterDrillRafter = source.m_diameterDrillRafter;
			m_height = source.m_height;
			m_overlap = source.m_overlap;
			m_location = source.m_location;
			m_purlinIndex = source.m_purlinIndex;
			m_ridgeOffset = source.m_ridgeOffset;
			m_supHeight = source.m_supHeight;
			m_type = source.m_type;
			m_width = source.m_width;

			m_crease = source.m_crease;
			m_tag = source.m_tag;
		}

		/// <summary>
		/// Reattaches the parent crease, which deserialization leaves unset.
		/// </summary>
		public void Init(Crease parentCrease)
		{
			m_crease = parentCrease;
		}

		/// <summary>
		/// Works in section coordinates: the crease starts at x = 0 and the opposite crease at x =
		/// ceiling width. It returns the outline with points bottom-left, bottom-right, top-right
		/// and top-left. As side effects it appends drill shapes to the three lists. It then
		/// mirrors the outline and all three lists by mirrorPos when mirroring is set. Any
		/// exception is reported and null is returned.
		/// </summary>
		public Poly2 CreateTiePiecePoly(double mirrorPos, 
			bool mirroring,
			Poly2List polyRafterDrillLeft, 
			Poly2List polyRafterDrillRight,
			Poly2List polyPurlinDrill)
		{	
			try
			{
				Poly2 poly;
				Crease cr2;
				Line2 lineSup, lineCrease1, lineCrease2;

				#region init

				// For ridge straps this switches m_crease to the section's last crease before any
				// geometry is read.
				UpdateParentCrease();

				poly = new Poly2();

				cr2 = null;

				lineCrease1	= new Line2();

				double offs1 = m_cutProj;
				double offs2 = -m_cutProj;

				double dBaseLength = (m_crease.ParentSection as Section).CeilingWidth;

				lineCrease1.p1.y = m_crease.LayerHeight;
				lineCrease1.p1.x = 0.0;
				// A segment 100 long at the crease pitch stands in for the rafter line; the length
				// only has to reach past the piece.
				lineCrease1.p2.x = lineCrease1.p1.x + 100 * Util.Cos(m_crease.Pitch);
				lineCrease1.p2.y = lineCrease1.p1.y + 100 * Util.Sin(m_crease.Pitch);

				lineCrease2 = new Line2();

				// The opposite crease is the first one reaching the top of the piece; -1 means
				// there is none.
				int iOpp = FindOppositeCreaseIndex();

				if(iOpp>-1)
				{
					cr2 = (m_crease.ParentSection as Section).OppoSection.RoofCreases[iOpp] as Crease;

					lineCrease2.p1.y = cr2.LayerHeight;
					lineCrease2.p1.x = dBaseLength;
					lineCrease2.p2.x = lineCrease2.p1.x - 100 * Util.Cos(cr2.Pitch);
					lineCrease2.p2.y = lineCrease2.p1.y + 100 * Util.Sin(cr2.Pitch);
				}
				else
				{
					// With no opposite crease, a vertical line at the far wall bounds the piece
					// instead.
					lineCrease2.p1.y = -100;
					lineCrease2.p1.x = dBaseLength;
					lineCrease2.p2.x = dBaseLength;
					lineCrease2.p2.y = 100;
				}

				// If the two bounding lines have no intersection the outline cannot be closed, so
				// nothing is drawn.
				if(lineCrease1.IntersectLine(lineCrease2, new Vector2())==Line2.IntersectLineResult.eReturnNone)
					return null;

				// Bottom and top edges of the piece as horizontal lines. Example: crease from
				// (0,0) at 45°, opposite from (8,0) at 45°, support height 2.55; before offsets
				// the bottom corners fall at x = 2.55 and x = 5.45.
				lineSup = new Line2(0.0, m_supHeight,
					100.0, m_supHeight);

				Line2 lineSup2 = new Line2(0.0, m_supHeight + m_height,
					100.0, m_supHeight + m_height);

				#endregion init


				#region limitations

				// Purlin limits apply only to collar beams tied to a purlin; ridge straps skip
				// this block.
				if(m_location!=eTiePieceLocation.eFree && m_purlinIndex>=0 && m_type!=eTiePieceType.eRidgeStraps)
				{
					TemplatePurlin tp1 = m_crease.Purlins[m_purlinIndex];
					TemplatePurlin tp2 = null;
					int iOppIndex = FindOppositePurlinIndex(cr2);
					if(iOppIndex!=-1)
						tp2 = cr2.Purlins[iOppIndex];

					if(m_location==eTiePieceLocation.eBetween)
					{
						// Purlin placed horizontally: the bounding line becomes the vertical face
						// of the purlin at GroundDist + Size.x, and no offset is added.
						if(tp1.LocationType==ePurlinLocationType.eNormal) // horiz.
						{
							lineCrease1 = new Line2(tp1.GroundDist + tp1.Size.x, 0.0,
								tp1.GroundDist + tp1.Size.x, 200.0);

							offs1 = 0.0;
						}
						else // perp.
						{
							// Purlin placed perpendicular: the crease line is kept but shifted
							// past the purlin's width and plumb distance.
							offs1 = tp1.Size.x + tp1.PlumbDis;
						}

						if(iOppIndex!=-1)
						{
							if(tp2.LocationType==ePurlinLocationType.eNormal) // horiz.
							{
								// Same on the opposite side, measured back from the far wall.
								lineCrease2 = new Line2(dBaseLength - tp2.GroundDist - tp2.Size.x, 0.0,
									dBaseLength - tp2.GroundDist - tp2.Size.x, 200.0);

								offs2 = 0.0;
							}
							else // perp.
							{
								offs2 = -(tp2.Size.x + tp2.PlumbDis);
							}
						}
					}

					// Purlin drills are made only when the piece is tied above or below a purlin,
					// and for the opposite side only when both an opposite crease and an
					// overlapping purlin on it exist.
					if(m_location==eTiePieceLocation.eAbove || m_location==eTiePieceLocation.eBelow)
					{
						CreatePurlinDrill(m_crease, tp1, polyPurlinDrill, 0.0, false);

						if(iOppIndex!=-1 && iOpp!=-1)
						{
							CreatePurlinDrill(cr2, tp2, polyPurlinDrill, dBaseLength, true);
						}
					}
				}

				// Middle alignment replaces any earlier offset with the full rafter height. The
				// opposite side keeps -m_cutProj when there is no opposite crease.
				if(m_location!=eTiePieceLocation.eBetween && m_align==eTiePieceAlignment.eMiddle)
				{
					offs1 = m_crease.Rafter.Height; 
					if(cr2!=null) offs2 = -cr2.Rafter.Height;
				}

				lineCrease1 = lineCrease1.CreateParallel(offs1);
				lineCrease2 = lineCrease2.CreateParallel(offs2);

				#endregion limitations


				#region intersection

				Vector2 v1 = new Vector2();
				Vector2 v2 = new Vector2();
				Vector2 v3 = new Vector2();
				Vector2 v4 = new Vector2();

				// The corner order matches the polygon order, so the outline goes around without
				// crossing itself.
				lineSup.IntersectLine(lineCrease1, v1);
				lineSup.IntersectLine(lineCrease2, v2);
				lineSup2.IntersectLine(lineCrease2, v3);
				lineSup2.IntersectLine(lineCrease1, v4);

				#endregion intersection


				#region poly creation

				poly = new Poly2();

				poly.Points.Add(v1);

				poly.Points.Add(v2);

				poly.Points.Add(v3);

				poly.Points.Add(v4);

				#endregion poly creation


				#region drill

				// The first corner carries this piece and the second carries the tag, so a picked
				// point can be traced back to its object or dialog page.
				poly.Points[0].Tag = this; 
				poly.Points[1].Tag = Tag;

				// Rafter drills apply to collar beams only. The opposite side's drill is built
				// from x = 0 and handed the base length with mirroring set.
				if(m_type!=eTiePieceType.eRidgeStraps)
				{
					CreateRafterDrill(m_crease, polyRafterDrillLeft, 0, false);
					if(cr2!=null)
					{
						CreateRafterDrill(cr2, polyRafterDrillRight, dBaseLength, true);
					}
				}

				#endregion drill		

			
				#region mirroring

				SectionPair.PairMath.MirroringHor(mirroring, mirrorPos, poly);
				SectionPair.PairMath.MirroringHor(mirroring, mirrorPos, polyRafterDrillLeft);
				SectionPair.PairMath.MirroringHor(mirroring, mirrorPos, polyRafterDrillRight);
				SectionPair.PairMath.MirroringHor(mirroring, mirrorPos, polyPurlinDrill);		

				#endregion mirroring

				return poly;
			}
			catch(Exception exc)
			{
				Globals.ShowError(exc);
				return null;
			}
		}

		/// <summary>
		/// Appends a circle to polyDrill at the centre of the area shared by the rafter band and
		/// the piece. It returns false when the drill flag is off, when the rafter is vertical,
		/// when any needed intersection is missing, or when an exception occurs.
		/// </summary>
		public bool CreateRafterDrill(Crease cr, 
			Poly2List polyDrill, 
			double mirrorPos, 
			bool mirroring)
		{
			try
			{
				if(!m_createDrillRafter)
					return false;

				double dPitch = cr.Pitch;			
				// A cosine near zero means a vertical rafter, whose line never meets the
				// horizontal edges properly.
				if(Util.Abs(Util.Cos(dPitch))<0.00001)
					return false;

				Line2 l1, l2, l3, l4;

				l1 = new Line2();
				l1.p1.x = 0.0;
				l1.p1.y = cr.GetHeightAboutWall();
		
				l1.p2.x = l1.p1.x + 100 * Util.Cos(dPitch);
				l1.p2.y = l1.p1.y + 100 * Util.Sin(dPitch);
		
				l2 = new Line2(l1);
				// l2 and l3 are the rafter band's far side and the cut-offset near side. l4 and l5
				// are the piece's bottom and top.
				l2 = l2.CreateParallel(cr.Rafter.Height);
		
				l3 = new Line2(l1);
				l3 = l3.CreateParallel(m_cutProj);

				double dBaseLength = (cr.ParentSection as Section).CeilingWidth;

				// A near-zero ceiling width would make l4 and l5 degenerate, so 1.0 is used
				// instead; only their direction matters for the intersections.
				if(dBaseLength<0.01)
					dBaseLength = 1.0;
		
				l4 = new Line2(0.0, m_supHeight, dBaseLength, m_supHeight);

				Line2 l5 = new Line2(0.0, m_supHeight + m_height, dBaseLength, m_supHeight + m_height);

				Vector2 v1 = new Vector2();
				Vector2 v2 = new Vector2();		
				Vector2 v3 = new Vector2();
				Vector2 v4 = new Vector2();

				if(l4.IntersectLine(l2, v1)==Line2.IntersectLineResult.eReturnNone)
					return false;
	
				if(l4.IntersectLine(l3, v2)==Line2.IntersectLineResult.eReturnNone)
					return false;
		
				if(l5.IntersectLine(l2, v3)==Line2.IntersectLineResult.eReturnNone)
					return false;

				if(l5.IntersectLine(l3, v4)==Line2.IntersectLineResult.eReturnNone)
					return false;
		
				// The diagonals of the quadrilateral v1, v2, v3, v4 cross at v5, which is taken as
				// the drill centre.
				Line2 l6 = new Line2(v1.x, v1.y, v4.x, v4.y);
				Line2 l7 = new Line2(v2.x, v2.y, v3.x, v3.y);

				Vector2 v5 = new Vector2();

				if(l6.IntersectLine(l7, v5)==Line2.IntersectLineResult.eReturnNone)
					return false;

				double c_dDrillDiameter = 0.025; //sensible: 2.5 cm
			
				polyDrill.AddRange(SectionPair.PairMath.CreateDrillCircle(c_dDrillDiameter));
				// Shifts the whole list, so it is expected to hold only this drill when called.
				polyDrill.Translate(v5.x, v5.y);

				SectionPair.PairMath.MirroringHor(mirroring, mirrorPos, polyDrill);

				// When a tag is set it must be a CyDialogPage with at least one page node, or the
				// cast and index throw into the catch.
				if(Tag!=null)
				{
					CyDialogPage page = (Tag as CyDialogPage).PageNodes[0].DialogPage;

					foreach(Poly2 poly in polyDrill)
						poly.Points[1].Tag = page;
				}

				return true;
			}
			catch(Exception exc)
			{
				Globals.ShowError(exc);
				return false;
			}
		}

		/// <summary>
		/// Adds a side view of a drill running through both the purlin and the piece. The drill is
		/// centred on the purlin's width at GroundDist + Size.x / 2.
		/// </summary>
		private bool CreatePurlinDrill(Crease cr, 
			TemplatePurlin tp,
			Poly2List polyDrill,
			double mirrorPos, 
			bool mirroring)
		{
			try
			{
				if(!m_createDrillPurlin)
					return false;

				Vector2 v1 = new Vector2();
				v1.x = tp.GroundDist + tp.Size.x / 2.0;

				// The length covers the union of both height ranges. Example: purlin 2.40 to 2.56
				// and piece 2.50 to 2.62 give a drill from 2.40, 0.22 long.
				double dMaxHeight = Util.Max(tp.SuppHeight + tp.Size.y, m_supHeight + m_height);
				double dMinHeight = Util.Min(tp.SuppHeight, m_supHeight);
				double dDrillLength = dMaxHeight - dMinHeight;

				v1.y = dMinHeight;
		
				Poly2 poly;
				poly = new Poly2(SectionPair.PairMath.CreateDrillSideView(dDrillLength, 0.0));
				poly.Translate(v1);

				SectionPair.PairMath.MirroringHor(mirroring, mirrorPos, poly);

				polyDrill.Add(poly);

				if(Tag!=null)
				{
					CyDialogPage page = (Tag as CyDialogPage).PageNodes[0].DialogPage;

					foreach(Poly2 p in polyDrill)
						p.Points[1].Tag = page;
				}

				return true;
			}
			catch(Exception exc)
			{
				Globals.ShowError(exc);
				return false;
			}
		}

		/// <summary>
		/// Ridge straps always belong to the last crease of their section, whatever crease was
		/// given.
		/// </summary>
		private void UpdateParentCrease()
		{
			if(m_type==eTiePieceType.eRidgeStraps)
				m_crease = (m_crease.ParentSection as Section).LastCrease;
		}

		/// <summary>
		/// Returns the first crease of the opposite section whose top cut point is at or above the
		/// piece's top. If none qualifies, ridge straps take the last crease and collar beams get
		/// -1; -1 is also returned when there is no opposite section or an error occurs.
		/// </summary>
		public int FindOppositeCreaseIndex()
		{
			try
			{
				Section oppSec = (m_crease.ParentSection as Section).OppoSection;
				if(oppSec==null)
					return -1;

				double dTopHeight = m_supHeight + m_height;
			
				for(int i=0; i<oppSec.RoofCreases.Count; i++)
				{
					Crease c = oppSec.RoofCreases[i] as Crease; 
					if(dTopHeight <= c.GetTopCutPoint())
						return i;
				}

				if(m_type==eTiePieceType.eRidgeStraps)
					return oppSec.RoofCreases.Count - 1;
				else
					return -1;
			}
			catch(Exception exc)
			{
				Globals.ShowError(exc);
				return -1;
			}
		}

		/// <summary>
		/// Returns the first purlin of the given crease whose height range meets the piece's range
		/// (bounds inclusive), or -1. Example: piece 2.50 to 2.62 against purlin 2.40 to 2.56
		/// matches because the bottom 2.50 lies inside.
		/// </summary>
		public int FindOppositePurlinIndex(Crease oppCrease)
		{
			try
			{
				if(oppCrease==null)
					return -1;

				double dTopHeight = m_supHeight + m_height;
				double dBottomHeight = m_supHeight;
			
				for(int i=0; i<oppCrease.Purlins.Count; i++)
				{
					TemplatePurlin tp = oppCrease.Purlins[i];

					double maxHeight = tp.SuppHeight + tp.Size.y;
					double minHeight = tp.SuppHeight;

					if((dTopHeight<=maxHeight && dTopHeight>=minHeight) || 
						(dBottomHeight<=maxHeight && dBottomHeight>=minHeight) ||
						(dTopHeight>maxHeight && dBottomHeight<minHeight))
						return i;
				}

				return -1;
			}
			catch(Exception exc)
			{
				Globals.ShowError(exc);
				return -1;
			}
		}

		/// <summary>
		/// Sets m_supHeight from the related purlin; call it before CreateTiePiecePoly when
		/// location or purlin data change. Free pieces and pieces with a negative purlin index are
		/// left as they are.
		/// </summary>
		public void Compute()
		{
			UpdateParentCrease();

			if(m_location!=eTiePieceLocation.eFree && m_purlinIndex>=0)
			{
				TemplatePurlin tp = null;

				// A collar beam on a crease without purlins is turned into a free piece, so later
				// calls skip this method's placement.
				if((m_crease.Purlins.Count<=0) && (m_type == eTiePieceType.eCollarBeam))
				{
					m_location = eTiePieceLocation.eFree;
					m_purlinIndex = -1;
					return;
				}

				switch(m_type)
				{
					case eTiePieceType.eCollarBeam:
						tp = m_crease.Purlins[m_purlinIndex];
						break;

					case eTiePieceType.eRidgeStraps:
						// Ridge straps ignore the purlin index and use the section's ridge purlin.
						// An absolute ridge purlin places the straps m_ridgeOffset below the
						// crease's top cut point.
						tp = m_crease.ParentSection.RidgePurlin;
						if(tp.LocationType==ePurlinLocationType.eAbsolut)
						{
							m_supHeight = m_crease.GetTopCutPoint() - m_ridgeOffset - m_height;
							return; // absolut
						}
						break;
				}

				double groundHeight;	// ground height
				double trimHeight;		// trim height
				double maxHeight;		// maximal height
				double spTrimHeight;	// specified trim height
				
				// For an absolute purlin the bottom is lowered by its width times the sine of the
				// pitch, its vertical extent is its depth times that sine, and between-placement
				// centres the piece on that extent.
				if(tp.LocationType==ePurlinLocationType.eAbsolut)
				{
					groundHeight = tp.SuppHeight - tp.Size.x * Util.Sin(m_crease.Pitch);
					trimHeight = tp.Size.y * Util.Sin(m_crease.Pitch);
					maxHeight = tp.SuppHeight + trimHeight;
					spTrimHeight = groundHeight + trimHeight * 0.5 - m_height * 0.5;
				}
				else
				{
					groundHeight = tp.SuppHeight;
					trimHeight = tp.Size.y;
					maxHeight = tp.SuppHeight + trimHeight;
					spTrimHeight = groundHeight;
				}

				switch(m_location)
				{
					// Below puts the piece's top at the purlin bottom, then raises it by the lap.
					// Example: purlin at 2.40, height 0.2, lap 0.02 gives 2.22.
					case eTiePieceLocation.eBelow:
						m_supHeight = groundHeight - m_height;
						m_supHeight += m_overlap;
						break;

					// Above puts the piece's bottom at the purlin top, then lowers it by the lap.
					// Example: 2.40 + 0.16 - 0.02 = 2.54.
					case eTiePieceLocation.eAbove:
						m_supHeight = maxHeight;
						m_supHeight -= m_overlap;
						break;

					case eTiePieceLocation.eBetween:
						m_supHeight = spTrimHeight;
						break;
				}
			}
		}

		/// <summary>
		/// True when the two vertical ranges touch or overlap, bounds included. Example: 2.0 to 2.2
		/// and 2.2 to 2.4 count as overlaid.
		/// </summary>
		public static bool IsOverlayed(TiePiece tp1, TiePiece tp2)
		{
			double p1 = tp1.SupportHeight;
			double p2 = tp1.SupportHeight + tp1.Height;

			double p3 = tp2.SupportHeight;
			double p4 = tp2.SupportHeight + tp2.Height;

			if(p1>=p3 && p1<=p4)
			{ return true; }

			if(p2>=p3 && p2<=p4)
			{ return true; }

			// Covers the first piece fully enclosing the second, where neither end of the first
			// lies inside.
			if(p2>=p4 && p1<=p3)
			{ return true; }
		 
			return false;
		}

		#endregion methods


		#region accessor methods

		public Crease ParentCrease
		{
			get { return m_crease; }
			set { m_crease = value; }
		}

		/// <summary>
		/// Read-only, since the type decides section names and geometry branches.
		/// </summary>
		public eTiePieceType Type
		{
			get { return m_type; }
		}

		public eTiePieceAlignment Alignment
		{
			get { return m_align; }
			set { m_align = value; }
		}

		public eTiePieceLocation Location
		{
			get { return m_location; }
			set { m_location = value; }
		}

		public bool Create
		{
			get { return m_create; }
			set { m_create = value; }
		}

		public bool CreateDrillRafter
		{
			get { return m_createDrillRafter; }
			set { m_createDrillRafter = value; }
		}

		public bool CreateDrillPurlin
		{
			get { return m_createDrillPurlin; }
			set { m_createDrillPurlin = value; }
		}

		public int PurlinIndex
		{
			get { return m_purlinIndex; }
			set { m_purlinIndex = value; }
		}

		public double Width
		{
			get { return m_width; }
			set { m_width = value; }
		}

		public double Height
		{
			get { return m_height; }
			set { m_height = value; }
		}

		public double LapDepth
		{
			get { return m_overlap; }
			set { m_overlap = value; }
		}

		/// <summary>
		/// Overwritten by Compute whenever the piece is tied to a purlin.
		/// </summary>
		public double SupportHeight
		{
			get { return m_supHeight; }
			set { m_supHeight = value; }
		}

		public double CutProjection
		{
			get { return m_cutProj; }
			set { m_cutProj = value; }
		}

		public double RidgeOffset
		{
			get { return m_ridgeOffset; }
			set { m_ridgeOffset = value; }
		}

		public double DrillDiameterRafter
		{
			get { return m_diameterDrillRafter; }
			set { m_diameterDrillRafter = value; }
		}

		public double DrillDiameterPurlin
		{
			get { return m_diameterDrillPurlin; }
			set { m_diameterDrillPurlin = value; }
		}

		public object Tag
		{
			get { return m_tag; }
			set { m_tag = value; }
		}

		#endregion accessor methods
	}
}
