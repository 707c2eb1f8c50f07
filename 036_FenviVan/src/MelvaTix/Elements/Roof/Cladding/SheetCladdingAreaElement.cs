/*
 * Builds the sheet cladding laid over a roof area. The area's roof surface, taken from the element
 * itself or else from its parent roof surface, is swept into a tall prism with hole prisms
 * subtracted; that prism is exposed as DiffSolid. For a given roof crease, the roof surface is
 * moved into the crease's local frame and covered by parallel strips one profile width apart. Each
 * strip becomes a trapezoidal, corrugated or standing seam sheet element, depending on the
 * crease's current sheet profile data. Properties for each strip come from stored base properties
 * or from new defaults, with a material copied from the parent roof shape.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CySolid;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyRoof;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;


using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.IxreTia;




namespace FenviVan.MelvaTix.Elements.Roof.Cladding
{
    [Serializable]

    public class SheetCladdingAreaElement : BaseRoofSurface, IAECTreeElement, ISerializable, ICloneable
    {
        #region Fields

        /// <summary>
        /// Prism of the roof surface outline with its holes cut out; rebuilt by
        /// ConstructSolidGeometry and null when that fails or the outline is degenerate.
        /// </summary>
        private Solid difSolid;

        #endregion


        #region Properties

     

        /// <summary>
        /// (Hidden) Eigenschaft für das Element. 
        /// </summary>
        public Solid DiffSolid
        {
            // Null until ConstructSolidGeometry has produced a solid.
            get { return difSolid; }
        }

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="doc">Document, in dem das Element geneuert wird.</param>
        /// <param name="props">Eigenschaft des Element</param>
        /// <param name="surPoly">Grundrissbereich für das Dachelement</param>

        public SheetCladdingAreaElement(Document doc, SheetCladdingAreaProperties props, CyRoofSurface surPoly) : base(doc, (RoofSurfaceProperties)props, surPoly)
        {
        }

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="src">Source Element</param>
        public SheetCladdingAreaElement(SheetCladdingAreaElement src) : base(src)
        {
        }

        /// <summary>
        /// Konstruktor zur Serialisierung.
        /// </summary>
        public SheetCladdingAreaElement(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }

        #endregion

        #region IBaseObject Member

        /// <summary>
        /// Populates a <see cref="SerializationInfo"/> with the data needed to serialize the target object.
        /// </summary>
        /// <param name="info">The <see cref="SerializationInfo"/> to populate with data. </param>
        /// <param name="context">The destination (see <see cref="StreamingContext"/>) for this serialization. </param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }

        #endregion

        #region ICloneable Member

        /// <summary>
        /// Erstellt die Kopie des BaseObjects.
        /// </summary>
        /// <returns>Kopie dieses <see cref="BaseObject"/>.</returns>
        public override object Clone()
        {
            // The copy constructor copies this element's state, so a new GUID is set to give the
            // copy an identity of its own.
            return new SheetCladdingAreaElement(this) { objectGuid = Guid.NewGuid() };
        }

        /// <summary>
        /// Liefert ein Undo-Element für dieses Dachelement.
        /// </summary>
        /// <returns>Ein Undo-Element für dieses Dachelement.</returns>
        public override object CloneUndo()
        {
            // Cast with as, so the result is null if the clone is not a SheetCladdingAreaElement.
            return CloneWithChildren(null, true, null, true) as SheetCladdingAreaElement;
        }



        #endregion

        #region RoofElement Member

        /// <summary>
        /// Grundrissfläche dieses Dachelements. Die selbe Polylinie wird durch den Shape benutzt. Sie kann nicht separat gedreht oder verschoben werden.
        /// </summary>
        public override CyRoofSurface RoofSurface
		{
			get
			{
			    // Lazy fallback: without a surface of its own, the element caches its parent's
			    // surface on first read. Later changes to the parent's surface are not picked up
			    // once a value is cached.
			    if (mCyRoofSurface == null)
			    {
			        if (Parent is BaseRoofSurface surface)
			        {
			            mCyRoofSurface = surface.RoofSurface;
			        }
			    }

			    return mCyRoofSurface;
			}
			set
			{
				mCyRoofSurface = value;
			}
		}

		/// <summary>
		/// Konstruiert die Gemotry der 3D-Solids von diesem Element. 
		/// </summary>
		public override void ConstructSolidGeometry()
		{
			try
			{
				// Cleared first so that an early return or an exception leaves no stale solid.
				difSolid = null;
				if(null != RoofSurface)
				{
					BBox3 bb = RoofSurface.GetBBox();
					double zMin = bb.min.z;
					double zMax = bb.max.z;

					// durch einer weiteren großen Wert verlängern
					zMin -= 10.0;
					// The prism overshoots the surface in z so the solid fully encloses it: with a
					// surface z range of 2 to 5, the prism runs from -8 to 15.
					zMax += 10.0;

					Poly3 PtsLower = new Poly3();
					foreach(Vector3 pt in RoofSurface.Points)
					{
						PtsLower.Points.Add(new Vector3(pt.x, pt.y, zMin));
					}
					// Simplifying can drop points, so the count is checked afterwards; fewer than
					// three cannot form a base polygon.
					PtsLower.RemoveUnnecessaryPoints();
				
					if(PtsLower.Points.Count<3)
					{
						return;
					}

					difSolid = new Solid();
					// The footprint is projected flat to zMin and swept straight up, so only the
					// x/y outline matters.
					difSolid.Sweep(PtsLower, new Vector3(0, 0, zMax-zMin));

					if(null!=RoofSurface.Holes)
					{
						// Each hole prism reaches one unit beyond the outer prism at both ends, so
						// the subtraction cuts fully through it: with the example above, -9 to 16.
						zMin--;
						zMax++;
						foreach(Poly3 hole in RoofSurface.Holes)
						{
							Poly3 PtsLowerInv = new Poly3();
							foreach(Vector3 pt in hole.Points)
							{
								PtsLowerInv.Points.Add(new Vector3(pt.x, pt.y, zMin));
							}
							PtsLowerInv.RemoveUnnecessaryPoints();
						
							if(PtsLowerInv.Points.Count>=3)
							{
								Solid difSolidInv = new Solid();
								difSolidInv.Sweep(PtsLowerInv, new Vector3(0, 0, zMax-zMin));
								// Holes with fewer than three usable points are skipped rather
								// than failing the whole solid.
								difSolid = Solid.Difference(difSolid, difSolidInv);
							}
						}
					}
				}
			}
			catch
			{
				// Any geometry failure leaves the element without a difference solid instead of
				// propagating.
				difSolid = null;
			}		
		}

        #endregion



        #region Methods


        internal CyRoofSurface PolyClone(BaseRoofShape parentShape, CyRoofSurface poly, Matrix34 InvParentMatr)
        {
           if (null == poly)
            {
                return null;
            }

             // Lifts the surface by the parent shape's level height and then combines it with the
             // given inverse matrix, so the copy lands in that target frame. The copy is tagged
             // with this element so it can be traced back.
             Matrix34 MatrL2P = Matrix34.Translation(0, 0, parentShape.GetLevelZ());

            MatrL2P *= InvParentMatr;

            CyRoofSurface polyNew = AECRoofSurface.SurfacePolyCloneFrom(poly, MatrL2P);
            polyNew.Tag = this;

            return polyNew;
        }

        SheetBaseElement createProfileElem(Document doc, Matrix34 matr, double length, BaseNcBeamProperties props, Poly2 ItemQueProfile, ISheetProfileData data)
        {
            SheetBaseElement element = null;
            // Exact type match: a subclass of one of these data types yields null. Props are cast
            // with as and may arrive null if they do not match the data type.
            if (data.GetType() == typeof(TrapezProfileData))
            {
                element = new TrapezoidaleElement(doc, matr, length, props as TrapezoidaleProperties, ItemQueProfile);
            }
            else if (data.GetType() == typeof(CorrugatedSheetCladdingData))
            {
                element = new CorrugatedSheetElement(doc, matr, length, props as CorrugatedProperties, ItemQueProfile);
            }
            else if (data.GetType() == typeof(StandingSeamData))
            {
                element = new StandingSeamElement(doc, matr, length, props as StandingSeamProperties, ItemQueProfile);
            }
            return element;
        }


        private BaseNcBeamProperties findProfileProps(ISheetProfileData data, ref int mInd)
        {
            if (null == data)
            {
                return null;
            }

            else if (data.GetType() == typeof(TrapezProfileData))
            {
                // The stored base properties are used when found, otherwise new defaults. mInd is
                // set to the index of the parent shape material copied to each profile.
                BaseNcBeamProperties props = (TrapezoidaleProperties)Application.BaseProps.FindBaseProperties(typeof(TrapezoidaleElement), 0, typeof(TrapezoidaleProperties));
                if (null == props)
                {
                    props = new TrapezoidaleProperties(typeof(TrapezoidaleElement), true);
                }
                mInd = 13;
                return props;
            }
            else if (data.GetType() == typeof(CorrugatedSheetCladdingData))
            {
                BaseNcBeamProperties props = (CorrugatedProperties)Application.BaseProps.FindBaseProperties(typeof(CorrugatedSheetElement), 0, typeof(CorrugatedProperties));
                if (null == props)
                {
                    props = new CorrugatedProperties(typeof(CorrugatedSheetElement), true);
                }
                mInd = 14;
                return props;
            }
            else if (data.GetType() == typeof(StandingSeamData))
            {
                // Like the other two branches, this lookup passes the element type and the
                // properties type.
                BaseNcBeamProperties props = (StandingSeamProperties)Application.BaseProps.FindBaseProperties(typeof(StandingSeamElement), 0, typeof(StandingSeamProperties));
                if (null == props)
                {
                    props = new StandingSeamProperties(typeof(StandingSeamElement), true);
                }
                mInd = 15;
                return props;
            }

            // Unrecognised profile data returns null and leaves mInd unchanged.
            return null;
        }

        public BaseObjectCollList CreateSheetProfileElements(BaseRoofCrease creaseEle)
        {
            try
            {
                Matrix34 creaseMatr = creaseEle.CreaseMatrix;
                Matrix34 creaseInvMatr = creaseEle.MatrixToLocal;
                BaseObjectCollList assemblyColl = new BaseObjectCollList();
                // Without a parent roof shape there is no level height or material source, so no
                // profiles are produced.
                if (!(creaseEle.FindParent(typeof(BaseRoofShape)) is BaseRoofShape parentShape))
{
                    return new BaseObjectCollList();
                }

                int mInd = 1;
                // An unsupported or missing sheet profile type ends the method with an empty list.
                BaseNcBeamProperties props = findProfileProps(creaseEle.CreaseProperties.Data.CurrentSheetProfileData, ref mInd);
                if (null == props)
                {
                    return new BaseObjectCollList();
                }

                // If the crease supplies no matrices, its global matrix and that matrix's inverse
                // are used instead.
                if (null == creaseMatr || null == creaseInvMatr)
                {
                    creaseMatr = creaseEle.GetGlobalMatrix();
                    creaseInvMatr = Matrix34.Invert(creaseMatr);
                }

                ISheetProfileData data = creaseEle.CreaseProperties.Data.CurrentSheetProfileData;
                double distance = data.ElementWidth;
                Poly2 ItemQueProfile = data.CreateCrossSectionPoly();

                // A cross section needs at least three points to form a polygon.
                if (ItemQueProfile.PointCount < 3)
                {
                    return assemblyColl;
                }

                // The roof surface is brought into crease-local coordinates so the strips can be
                // laid out along the local x axis.
                CyRoofSurface polyRoof = this.PolyClone(parentShape, RoofSurface, creaseInvMatr);

                BBox3 bb = polyRoof.GetBBox();
                Vector3 center = new Vector3(bb.min.x + (0.5 * bb.Width), 0, 0);

                // The strips are centred on the bounding box. Width 10 and distance 1 give 4 per
                // side and a start 1 in from min.x. The start is still more than half a strip
                // (plus 0.002) in from min.x, so a fifth is added: 11 strips starting at min.x.
                // With width 9, 4 per side start 0.5 in and the test fails: 9 strips.
                int profileCountR = (int)(0.5 * (bb.Width - distance) / distance);
                double xBeginLeft = center.x - profileCountR * distance;
                if ((xBeginLeft - 0.5 * distance) > bb.min.x + 0.002)
                {
                    profileCountR += 1;
                    xBeginLeft -= distance;
                }
                
                // One strip at the centre plus the same count on each side, so the count is always
                // odd.
                int profileCount = 2 * profileCountR + 1;

                RayXYZArray profRaysL = new RayXYZArray();
                double x = xBeginLeft;
                
                for (int ind = 0; ind < profileCount; ind++)
                {
                    // Each ray starts at the bounding box's min.y and spans its full depth in y.
                    profRaysL.Add(new RayXYZ(x, bb.min.y, 0, 0, bb.Depth, 0));
                    x += distance;
                }

                // All strips sit at half the ledge height above the surface's first point.
                double yFirstSide = polyRoof.Points[0].z + 0.5 * data.LedgeHeight;
                foreach (RayXYZ ray in profRaysL.Rays)
                {
                    ray.Org.z = yFirstSide;
                }

                foreach (RayXYZ ray in profRaysL.Rays)
                {
                    Vector3 cornBeg = creaseMatr.MultPoint(ray.Org);
                    Vector3 cornEnd = creaseMatr.MultPoint(ray.End);
                    // Ray ends are mapped back to global space, and each element is placed along
                    // that segment with the segment's length.
                    Matrix34 elemMatr = Matrix34.FromTwoPoints(cornBeg, cornEnd);

                    // Each strip gets its own copy of the properties, sized to the profile width
                    // and ledge height. The material copy is best-effort: a failed cast or index
                    // is ignored.
                    BaseNcBeamProperties profileProps = (props.Clone()) as BaseNcBeamProperties;
                    profileProps.Width = distance;
                    profileProps.Height = data.LedgeHeight;
                    if (parentShape != null)
                    {
                        try
                        {
                            (profileProps.Materials[0] as AECMaterial).CopyValuesFrom(((parentShape.ShapeProps as AECProperties).Materials[mInd] as AECMaterial));
                        }
                        catch { }
                    }

                    // Null results from an unmatched data type are simply not added.
                    SheetBaseElement prof = createProfileElem(creaseEle.Document, elemMatr, cornBeg.GetDistanceTo(cornEnd), profileProps, ItemQueProfile, data);

                    if (null != prof)
                    {
                        assemblyColl.Add(prof);
                    }

                }

                return assemblyColl;
            }
            catch
            {
                // Any exception during generation yields an empty list, not a partial one.
                return new BaseObjectCollList();
            }
        }
        #endregion
    }
}
