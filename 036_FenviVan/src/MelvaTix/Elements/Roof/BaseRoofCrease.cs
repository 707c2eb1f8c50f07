/*
 * Roof crease element that keeps its child roof surfaces, battens, purlins, rafters and trimmers
 * in step with the crease data held in its RoofCreaseProperties. ConstructSolidGeometry drives a
 * rebuild in a fixed order. It refreshes the crease-to-world matrix and its inverse, and refills
 * the surface lists from the surface children. It then rebuilds, or on a verge removes, tile
 * separators, draggs and openings, and places purlins, battens and rafters for free timber work,
 * or only battens otherwise. Purlin axes come in through PurlinAxes; rafter axes are produced by
 * CreateRafters or UpdateProjectRays. UpdateReference pushes eaves drag points and opening holes
 * the other way, into a CyRoofCreaseBase.
 */
namespace FenviVan.MelvaTix.Elements.Roof
{
	using System;
	using System.Data;
	using System.Drawing;
	using System.Text;
	using System.Collections.Generic;
	
	using Torvolio.PrilaZo;
	using Torvolio.CyCore;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyGUI;
	using Torvolio.CySolid;
	using Torvolio.CyNcStruct;
	using Torvolio.CyNcStruct.Lib3D;
	using Torvolio.CaltaRa;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CaltaRa.Collections;
	
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.Roof;
	using Torvolio.CaltaRa.Materials;
    using Torvolio.CyRoof;
    using FenviVan.MelvaTix;
    using FenviVan.MelvaTix.IxreTia;
    using FenviVan.MelvaTix.GeoTools;
    using FenviVan.MelvaTix.Elements.Roof;

    using Torvolio.CyMath.Geo3D;
    using Torvolio.CyMath.Geo2D;
    using B = FenviVan.MelvaTix.Elements.Beams.BeamRafter;
    using D = FenviVan.MelvaTix.IxreTia.Crease;
    using J = FenviVan.MelvaTix.Elements.Roof.BaseRoofDoubleCrease;
    using K = FenviVan.MelvaTix.Elements.Beams.BeamBattens;

    /// <summary>
    /// the crease element for the CyBase framework
    /// </summary>
    [Serializable]
	public class BaseRoofCrease : AECRoofPartialElement
	{
		#region attributes
        /// <summary>
        /// Rafter axes of the crease. CreateRafters replaces them with the terminated axes from
        /// RoofStaticalStructure, or with an empty array when none come back. UpdateProjectRays
        /// rebuilds them from the rafter boxes, and ClearRafters sets them to null.
        /// </summary>
        internal RayXYZArray rafterRays;
        /// <summary>
        /// Purlin axes, each carrying a PurlinInfo in its Tag; set from outside through PurlinAxes.
        /// While this is null, CreatePurlins and PlacePurlins return at once and leave the existing
        /// purlins untouched.
        /// </summary>
        internal RayXYZArray purlinRays;
        /// <summary>
        /// Surfaces in crease coordinates, filled by UpdateSurfaceLists with the inverse global
        /// matrix. Entry i belongs to the same surface element as roofSurfaces[i], because both
        /// lists are always added to together.
        /// </summary>
        internal Poly3List transformedSurfaces = new Poly3List();
        /// <summary>
        /// World-coordinate CyRoofSurface of each surface child that has one, in the same order as
        /// transformedSurfaces; GetEdgeRays and the automatic section width read this cached list
        /// rather than the children.
        /// </summary>
        internal Poly3List roofSurfaces = new Poly3List();
        /// <summary>
        /// Cladding surfaces handed out as CladdingElements; ConstructCouplingPurlinAreas gives
        /// entry i to the i-th coupling purlin area it finds.
        /// </summary>
        internal Poly3List roofSurfaceList = new Poly3List();
        /// <summary>
        /// Exposed read-only through TempGlobalTopCladdingSurfaceList; starts as an empty list.
        /// </summary>
        internal Poly3List topCladdingSurfaces = new Poly3List();
        /// <summary>
        /// Crease-to-world matrix (crease matrix combined with the roof level) and its inverse;
        /// both are written only by UpdateCreaseMatrix and are null before it first runs.
        /// </summary>
        internal Matrix34 globalMatrix, inverseGlobalMatrix;
		#endregion
		
		#region constructors
		/// <summary>
		/// ctor
		/// </summary>
		/// <param name="doc"></param>
		/// <param name="props"></param>
		public BaseRoofCrease(Document doc, RoofCreaseProperties props) : base(doc)
		{
			// The crease data are kept in objectProps, and CreaseProperties finds them there again
			// by type, so every later access to the crease data reads this object.
			this.objectProps.Add(props);
		}

		/// <summary>
		/// ctor
		/// </summary>
		/// <param name="src"></param>
		public BaseRoofCrease(BaseRoofCrease src) : base(src)
		{
			// the copy (the one Undo brings back) keeps the surfaces its battens are clipped by
			this.transformedSurfaces = src.transformedSurfaces;
			// Both surface lists are taken by reference, so the copy and its source share the same
			// list objects until UpdateSurfaceLists gives either of them new lists. The axes, the
			// cladding list and the matrices are not taken from src here.
			this.roofSurfaces = src.roofSurfaces;
		}
		
		/// <summary>
		/// ctor. only to use with serialization
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public BaseRoofCrease(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base (info, context)
		{
		}		
		#endregion // constructors
				
		#region RoofCrease members		

		/// <summary>
		/// The base references are rebuilt first, then the crease data are linked to the section.
		/// Any exception is logged and not passed on to the caller.
		/// </summary>
		public override void OnReconstructReferences()
		{
			try
			{ 		
				base.OnReconstructReferences();
				ReconstructCreaseReferences();
			}
			catch (Exception ex)
			{
                Logging.Log(this, ex);
			}
		}
		
		/// <summary>
		/// Links the crease data back to the parent section's data and to this element's guid, then
		/// lets the crease data rebuild their own references. Nothing happens when the parent is
		/// not a BaseRoofSection.
		/// </summary>
		protected void ReconstructCreaseReferences()
		{
			try
			{       
				BaseRoofSection section = this.Parent as BaseRoofSection;
				if(section == null) return;			
				
			    // This direct cast throws if the section data are not a Section; the catch below
			    // logs it, and the crease data keep whatever references they had.
			    Section sd = (Section)section.SectionProperties.Data;
                Crease cd = this.CreaseProperties.Data;
				cd.ParentSection = sd;
				cd.BaseObjectReference = this.ObjectGuid;
				cd.OnReconstructReferences();
			}
			catch (Exception ex)
			{
                Logging.Log(this, ex);
			}
		}
		#endregion // RoofCrease members
		
		#region AID

		/// <summary>
		/// Goes through the copy constructor, so the clone shares both surface lists with this
		/// crease, and then gets a new guid so it does not carry this crease's identity.
		/// </summary>
		public override object Clone()
		{
			BaseRoofCrease clone = new BaseRoofCrease(this);
			clone.objectGuid = Guid.NewGuid();
			return clone;
		}

		/// <summary>
		/// The undo copy goes through CloneWithChildren with the children included, not through
		/// Clone, so no new guid is set here.
		/// </summary>
		public override object CloneUndo()
		{
			return this.CloneWithChildren(null,true,null, true) as BaseRoofCrease;
		}
		
				
		/// <summary>
		/// A dragg child takes the crease's first lathing distance as its first distance before the
		/// base adds it; other children pass through unchanged.
		/// </summary>
		public override int AddChildElement(IAECElement childElement, bool undoRedo)
		{
			try
			{
			    BaseRoofDragg dragg = childElement as BaseRoofDragg;
                if (dragg != null) dragg.DraggProps.FirstDistance = this.CreaseProperties.Data.Battens.FirstLathingDistance;
			}
			catch (Exception ex)
			{
                // A failure while setting the distance is only logged at debug level, and the
                // child is still added below.
                Logging.Log(this, "AddChildElement", ex, LoggingType.Debug);
			}
			return base.AddChildElement(childElement, undoRedo);
		}
		#endregion // AID

        /// <summary>
        /// Builds the placement matrix of a purlin from the matrix in its PurlinInfo. If the ray
        /// points against the matrix x axis, the ray itself is reversed in place (origin moved to
        /// its end, direction negated), so the shared purlinRays entry changes too. The matrix is
        /// then shifted along x by the plumb parameter of the ray origin on that axis, so the
        /// purlin starts at the ray's start.
        /// </summary>
        private Matrix34 GetPurlinMatrix(RayXYZ ray, ab.PurlinInfo purlinInfo)
        {
            var matrix = new Matrix34(purlinInfo.matrix);
            var axis = matrix.MultNormalNotNormalize(new Vector3(1, 0, 0));
            // The direction is normalised but the axis is not; only the sign of the dot product
            // matters, so a zero or negative value means the ray runs opposite to or across the
            // axis.
            if (Vector3.DotProduct(Vector3.Normalize(ray.Dir), axis) < 0)
            {
                ray.Org += ray.Dir;
                ray.Dir *= -1;
            }

            // Plumb parameter of the ray origin on the line from the matrix origin to the point at
            // local x = 1, which is then used as the x shift.
            var lambda = Vector3.GetLambdaPlumb(matrix.Origin, matrix.MultPointX(1), ray.Org);
            matrix = Matrix34.Translation(lambda, 0, 0) * matrix;
            return matrix;
        }

        /// <summary>
        /// Refits a purlin that was moved by hand to a new axis. It takes the cross section and
        /// name from the PurlinInfo, then places the purlin on the new axis matrix at the plumb
        /// foot of its current origin. Its position along the axis is kept, while its orientation
        /// follows the axis. Length and material are left as they are. It returns false, after
        /// logging, if any step throws.
        /// </summary>
        private bool FitManualPurlin(FenviVan.MelvaTix.Elements.Beams.BeamPurlin purlin, Matrix34 matrix, ab.PurlinInfo purlinInfo)
        {
            try
            {
                var props = purlin.BeamProperties;
                props.Width = purlinInfo.purlin.Size.x;
                props.Height = purlinInfo.purlin.Size.y;
                props.Name = purlinInfo.purlin.Name;

                var current = purlin.Bough.Matrix;
                // The current origin is projected onto the new axis and the matrix is shifted to
                // that foot, so the hand-placed start point survives the refit.
                var target = Matrix34.Translation(Vector3.GetLambdaPlumb(matrix.Origin, matrix.MultPointX(1), current.Origin), 0, 0) * matrix;
                purlin.Bough.TransformCoordinates(true, target);
                purlin.ConstructSolidGeometry();
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
                return false;
            }
        }

        /// <summary>
        /// Gives ray index its purlin. It reuses existing[index] when that many exist; otherwise it
        /// builds a new free timber purlin and adds it as a child. Size, name, material kind and
        /// axis all come from the ray's PurlinInfo. It returns null only when a hand-moved purlin
        /// cannot be refitted.
        /// </summary>
        private FenviVan.MelvaTix.Elements.Beams.BeamPurlin CreatePurlin(RayXYZArray rays, int index, BaseObjectCollList existing)
        {
            FenviVan.MelvaTix.Elements.Beams.BeamPurlin
                element = null;
            // GetPurlinMatrix below may reverse this ray in place, so ray.Dir is only read after
            // that call.
            var ray = (RayXYZ)rays.Rays[index];
            var purlinInfo = (ab.PurlinInfo)ray.Tag;
            var matrix = GetPurlinMatrix(ray, purlinInfo);
            AECMaterial material = null;
            // The material is looked up on the nearest roof parent; without one, the purlin is
            // built with a null material.
            AECRoofElement roof = base.FindParent(typeof(AECRoofElement)) as AECRoofElement;
            if (roof != null)
            {
                var materialIndex = -1;
                // Type 1, 2 and 3 are the same codes that PlaceInfPurlins, PlaceTypPurlins and
                // PlaceRidgePurlins pass in. Any other value leaves materialIndex at -1 and the
                // material null.
                switch (purlinInfo.typ)
                {
                    case 1:      // inf
                        materialIndex = (int)RoofMaterial.InfPurlin;
                        break;
                    case 2:      // typ-purlin
                        materialIndex = (int)RoofMaterial.CentrePurlin;
                        break;
                    case 3:      // ridgepurlin
                        materialIndex = (int)RoofMaterial.RidgePurlin;
                        break;
                }

                if (materialIndex >= 0) material = roof.RoofProps.Materials[materialIndex] as AECMaterial;
            }

            if (index < existing.Count)
            {
                element = (FenviVan.MelvaTix.Elements.Beams
                    .BeamPurlin)existing[index];
                if (element.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical))
                {
                    if (!this.FitManualPurlin(element, matrix, purlinInfo)) return null;
                }
                else
                {
                    // A reused purlin that is not geometrically manual is rebuilt completely: new
                    // section and name, material, length LX from the ray, cleared clients, fresh
                    // beam ends, then the new matrix.
                    var props = element.BeamProperties;
                    props.Width = purlinInfo.purlin.Size.x;
                    props.Height = purlinInfo.purlin.Size.y;
                    props.Name = purlinInfo.purlin.Name;

                    element.CopyMaterialFrom(material);
                    element.Bough.SetParaDouble("LX",ray.Dir.Length);
                    // Clients are cleared and the beam ends reinitialised before the solids get
                    // the bough parameters again, so nothing from the earlier placement stays
                    // attached to the node.
                    element.Bough.Clients.Clear();
                    element.Bough.CNC_InitBeamEnds();
                    foreach (NcBaseObj solid in element.Bough.Solids)
                    {
                        // Each solid's parameter list is replaced by the bough's current
                        // parameters, so the solids match the bough after LX was set above.
                        solid.Parameter.Clear();
                        foreach (NcPara para in element.Bough.Parameter)
                        {
                            solid.Parameter.Add(para);
                        }
                    }
                    element.Bough.TransformCoordinates(true, matrix);
                    element.ConstructSolidGeometry();
                    // The ray start and the PurlinInfo both point at the placed purlin, so later
                    // steps can get from an axis to its beam and node.
                    ray.Org.Tag = element.Bough;

                    purlinInfo.nodeElementRef = element;                                        
                }
            }
            else
            {
                // New purlins are free timber beams of the BeamPurlin type; their length is the
                // ray length, and the matrix already holds the start shift.
                var props = new FenviVan.MelvaTix.Elements.Beams.BaseNcBeamProperties
                    (typeof(FenviVan.MelvaTix.Elements.Beams.BeamPurlin),
                    FenviVan.MelvaTix.Elements.Beams.eNcBeamTypes.FreeTimber, true);

                props.Width = purlinInfo.purlin.Size.x;
                props.Height = purlinInfo.purlin.Size.y;
                props.Name = purlinInfo.purlin.Name;
                
                element = new FenviVan.MelvaTix.Elements.Beams.BeamPurlin(this.Document, matrix, ray.Dir.Length, props);
                element.CopyMaterialFrom(material);
                element.ConstructSolidGeometry();

                ray.Org.Tag = element.Bough;
                purlinInfo.nodeElementRef = element;

                // Added without undo; this goes through the AddChildElement override, which only
                // changes dragg children.
                this.AddChildElement(element, false);
            }

            return element;
        }

        #region purlins

        /// <summary>
        /// Two rays overlap when an end point of either lies on the other within 0.0001, as
        /// reported by the on-flag of GetPlumbPoint. Each end is tried only while the earlier plumb
        /// call in the same block succeeded, and the lambda values are not used. Parallel rays that
        /// do not touch therefore return false.
        /// </summary>
        private bool RaysOverlap(RayXYZ a, RayXYZ b)
        {
            var tolerance = 0.0001;
            var lambdaOrg = 0.0;
            var lambdaEnd = 0.0;
            var onOrg = false;
            var onEnd = false;
            Vector3 plumbPoint = null;
            if (RayXYZ.GetPlumbPoint(a, b.Org, tolerance, ref plumbPoint, ref lambdaOrg, ref onOrg))
            {
                if (onOrg) return true;
                if (RayXYZ.GetPlumbPoint(a, b.End, tolerance, ref plumbPoint, ref lambdaEnd, ref onEnd))
                {
                    if (onEnd) return true;
                }
            }

            if (RayXYZ.GetPlumbPoint(b, a.Org, tolerance, ref plumbPoint, ref lambdaOrg, ref onOrg))
            {
                if (onOrg) return true;
                if (RayXYZ.GetPlumbPoint(b, a.End, tolerance, ref plumbPoint, ref lambdaEnd, ref onEnd))
                {
                    if (onEnd) return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Places the purlins of one kind (type code and attribute name) for one item index. It
        /// picks out the existing purlins tagged with that name and TempIndex, and the rays of that
        /// type and item that lie inside the surface. It pairs ray i with matching purlin i and
        /// adds every purlin it keeps or creates to placed. CreatePurlins later removes every child
        /// purlin that is not in placed.
        /// </summary>
        private void PlacePurlins(int type, string name, int index, BaseObjectCollList purlins, ref BaseObjectCollList placed)
        {
            try
            {
                if (this.purlinRays == null) return;
                var tempIndex = -1;

                var matching = new BaseObjectCollList();
                foreach (FenviVan.MelvaTix.Elements.Beams.BeamPurlin purlin in purlins)
                {
                    // A purlin matches only if its Purlin attribute equals name, ignoring case,
                    // and its TempIndex attribute can be read and equals index; untagged purlins
                    // never match and end up removed.
                    var attribute = purlin.Bough.Attributes.Find("Purlin");
                    if (attribute != null && string.Compare(name, attribute.mVal, true) == 0 
                        && purlin.Bough.Attributes.GetValue("TempIndex", ref tempIndex) && index == tempIndex)
                    {
                        matching.Add(purlin);
                    }
                }

                RayXYZArray rays = new RayXYZArray();
                foreach (RayXYZ ray in this.purlinRays.Rays)
                {
                    var info = ray.Tag as ab.PurlinInfo;
                    // The PurlinInfo is read through an as cast; a ray without one makes info
                    // null, the access throws, and the catch ends placing for this kind with
                    // nothing added to placed.
                    if (info.typ == type && info.IsInsideSurface && info.item == index)
                    {
                        rays.Add(ray);
                    }
                }

                // When there are more rays than matching purlins and at least one of those purlins
                // was moved by hand, the rays are cut down to those the matching purlins overlap.
                // Each purlin, in order, takes the first ray it overlaps. For example, with 3 rays
                // and 2 purlins where only the second overlaps ray 2, rays becomes just [ray 2]. A
                // ray can appear twice if two purlins overlap it.
                if (matching.Count > 0 && rays.Rays.Count > matching.Count)
                {
                    var hasManual = false;
                    foreach (FenviVan.MelvaTix.Elements.Beams.BeamPurlin purlin in matching)
                    {
                        if (purlin.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical))
                        {
                            hasManual = true; break;
                        }
                    }

                    if (hasManual)
                    {
                        var fittedRays = new RayXYZArray();
                        var length = 0.0;
                        foreach (FenviVan.MelvaTix.Elements.Beams.BeamPurlin purlin in matching)
                        {
                            var matrix = purlin.Bough.Matrix;
                            // The purlin's own axis is rebuilt from its bough: origin plus the
                            // local x direction scaled by the length parameter LX.
                            length = purlin.Bough.Parameter.FindDouble("LX");
                            var purlinRay = new RayXYZ(false, matrix.Origin, matrix.MultNormalNotNormalize(Vector3.unitX * length));

                            foreach (RayXYZ ray in rays.Rays)
                            {
                                if (this.RaysOverlap(purlinRay, ray))
                                {
                                    fittedRays.Add(ray);
                                    break;
                                }
                            }
                        }

                        rays = fittedRays;
                    }
                }

                var handled = new BaseObjectCollList();
                for (var i = 0; i < rays.Count; i++)
                {
                    var info = rays.Item(i).Tag as ab.PurlinInfo;

                    // Ray i pairs with matching[i]. A purlin flagged geometrical or rotated is
                    // kept as it is, retagged with this item, and skipped for creation.
                    if (i < matching.Count)
                    {
                        var existing = matching[i] as FenviVan.MelvaTix.Elements.Beams.BeamPurlin;
                        if (existing.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical)
                             || existing.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.rotated))
                        {
                            placed.Add(existing);
                            handled.Add(existing);
                            existing.Bough.Attributes.Set(new NcAttribute("Purlin", name, false));
                            existing.Bough.Attributes.Set(new NcAttribute("TempIndex", info.item.ToString(), false));

                            // Every kept geometrical purlin is refitted against the axis of ray 0,
                            // not ray i; a rotated one only has its solids rebuilt.
                            if (!existing.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.rotated))
                            {
                                var firstInfo = rays.Item(0).Tag as ab.PurlinInfo;
                                this.FitManualPurlin(existing, GetPurlinMatrix(rays.Item(0), firstInfo), firstInfo);
                            }
                            else existing.ConstructSolidGeometry();

                            continue;
                        }
                    }

                    // For i below matching.Count this reuses matching[i] through CreatePurlin;
                    // beyond that it creates a new purlin.
                    var created = this.CreatePurlin(rays, i, matching);
                    if (created != null)
                    {
                        placed.Add(created);
                        handled.Add(created);
                        // The Purlin and TempIndex attributes are what the next call uses to find
                        // this purlin again as a match.
                        created.Bough.Attributes.Set(new NcAttribute("Purlin", name, false));
                        created.Bough.Attributes.Set(new NcAttribute("TempIndex", info.item.ToString(), false));
                    }
                }

                // Matched beams past the number of handled rays are kept only if manual or
                // rotated; others are left out of placed and removed later by CreatePurlins.
                if (handled.Count < matching.Count)
                {
                    for(int j = handled.Count; j < matching.Count; j++)
                    {
                        var remaining = matching[j] as FenviVan.MelvaTix.Elements.Beams.BeamPurlin;
                        if (remaining != null)
                        {
                            if (remaining.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical)
                                || remaining.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.rotated))
                            {
                                // Leftover manual purlins are refitted to the first ray's axis and
                                // get that ray's item as TempIndex. Only those that are rotated,
                                // or refit without failing, go into placed.
                                var firstInfo = rays.Item(0).Tag as ab.PurlinInfo;
                                bool done = false;

                                if (remaining.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.rotated))
                                {
                                    done = true;
                                    remaining.ConstructSolidGeometry();
                                }
                                else done = this.FitManualPurlin(remaining, GetPurlinMatrix(rays.Item(0), firstInfo), firstInfo);

                                if (done)
                                {
                                    remaining.Bough.Attributes.Set(new NcAttribute("Purlin", name, false));
                                    remaining.Bough.Attributes.Set(new NcAttribute("TempIndex", firstInfo.item.ToString(), false));
                                    placed.Add(remaining);
                                }
                            }
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Type 1 with item 0 only; these are the purlins that CreatePurlin gives the InfPurlin
        /// material.
        /// </summary>
        private void PlaceInfPurlins(BaseObjectCollList purlins, ref BaseObjectCollList placed)
        {
            this.PlacePurlins(1, "TypInfPurlin", 0, purlins, ref placed);
        }

        private void PlaceTypPurlins(BaseObjectCollList purlins, ref BaseObjectCollList placed)
        {
            // Typ purlins run once per entry in the crease's Purlins list, and that position is
            // the item index the rays and TempIndex must carry.
            for (var index = 0; index < this.CreaseProperties.Data.Purlins.Count; index++)
            {
                this.PlacePurlins(2, "TypPurlin", index, purlins, ref placed);
            }
        }

        private void PlaceRidgePurlins(BaseObjectCollList purlins, ref BaseObjectCollList placed)
        {
            // Type 3 with item 0 only, the RidgePurlin material in CreatePurlin.
            this.PlacePurlins(3, "TypRidgePurlin", 0, purlins, ref placed);
        }

        /// <summary>
        /// hier wird das kantenholz montiert
        /// </summary>
        internal void CreatePurlins()
        {
            try
            {
                // With no purlin axes set, nothing happens, and even manual purlins are kept.
                if (this.purlinRays == null) return;
                var obsolete = new BaseObjectCollList();
                var purlins = this.FindChildren(typeof(FenviVan.MelvaTix.Elements.Beams.BeamPurlin), false);
                // On a verge every child purlin is removed, manual ones included. Otherwise, with
                // axes present, all purlins start as obsolete and only those placed by the three
                // Place calls survive. With an empty axis list, only purlins without the
                // geometrical flag are removed, so rotated-only ones go as well.
                if (!this.CreaseProperties.Data.IsVerge)
                {
                    if (this.purlinRays.Count > 0)
                    {
                        obsolete.AddRange(purlins);
                        if (!this.CreaseProperties.Data.IsVerge)
                        {
                            var placed = new BaseObjectCollList();
                            var referenceEdge = this.ParentSectionElement.SectionProperties.Data.ReferenceEdge;

                            // Inf, typ and ridge purlins are placed in this order into one shared
                            // placed list; each call sees the full child list but only picks
                            // purlins tagged for its own kind.
                            this.PlaceInfPurlins(purlins, ref placed);
                            this.PlaceTypPurlins(purlins, ref placed);
                            this.PlaceRidgePurlins(purlins, ref placed);

                            foreach (FenviVan.MelvaTix.Elements.Beams.BeamPurlin c in placed)
                            {
                                obsolete.Remove(c);
                            }
                        }

                        if (obsolete.Count > 0)
                        {
                            foreach (FenviVan.MelvaTix.Elements.Beams.BeamPurlin c in obsolete)
                            {
                                this.RemoveChildElement(c, false);
                            }
                        }
                    }
                    else
                    {
                        foreach (FenviVan.MelvaTix.Elements.Beams.BeamPurlin c in purlins)
                        {
                            if (!c.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical))
                            {
                                this.RemoveChildElement(c, false);
                            }
                        }
                    }
                }
                else
                {
                    foreach (BaseObject c in purlins)
                    {
                        this.RemoveChildElement(c as AECElement, false);
                    }
                }
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex);
            }
        }
        #endregion

        /// <summary>
        /// dachöffnungen wurden in den crease integriert. daher muss bei einem datenbankobjekt
        /// jedesmal die range initialisiert werden.
        /// </summary>
        internal void ClearRoofWindows()
        {
            // Only empties the existing window list; a null list is left as it is.
            try
            {
                var windows = this.CreaseProperties.Data.RoofWindowList;
                if (windows != null) windows.Clear();
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// bei versetzung initialisieren
        /// </summary>
        internal void ClearRoofPanels()
        {
            try
            {
                // Empties the panel list in place; a null list is left as it is.
                var panels = this.CreaseProperties.Data.RoofPanels;
                if (panels != null) panels.Clear();
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
		/// nur für gratdachflächen
		/// </summary>
		private bool RemoveRedundantPoints(CyRoofSurface surface)
		{
			// Removes from the surface every point that is near-equal (within 0.0001) to a later
			// point, and every point lying on the segment between its neighbours. Both checks use
			// the original point order and wrap around the ends. Removal happens only after the
			// loop, so a neighbour that is itself redundant still counts as a neighbour. For
			// example, in (0,0),(1,0),(2,0),(2,2),(0,2) the point (1,0) is removed. It returns
			// false after logging if anything throws.
			try
			{			
				var redundant = new List<CyRoofEdge>();
				// A point counts as redundant when it is near-equal within 0.0001 to a later point
				// in the list; otherwise the collinear test below decides.
				for(int i = 0 ; i < surface.PointCount ; i++)
				{
					var edge = surface.Points[i] as CyRoofEdge;
                    CyRoofEdge previous, next;

					// auf gleich testen
					for(int k = i + 1 ; k < surface.PointCount; k++)
					{
						var other = surface.Points[k] as CyRoofEdge;
						if(edge.NearEqual(other, 0.0001))
						{
							redundant.Add(edge); break;
						}
					}

					// darf nicht schon doppelt sein
					if(redundant.IndexOf(edge) < 0)
					{
						previous = null;
						if(i == 0) previous = surface.Points[surface.PointCount - 1] as CyRoofEdge;
						else       previous = surface.Points[i - 1] as CyRoofEdge;
                    
						next = null;
						if(i == surface.PointCount - 1) next = surface.Points[0] as CyRoofEdge;
						else      next = surface.Points[i + 1] as CyRoofEdge;
					
						if(Vector3.OnLineSegment(edge, previous, next, 0.0001)) redundant.Add(edge);
					}
                }

				foreach(var point in redundant) surface.Points.Remove(point);
				return true;
			}
			catch(Exception ex)
			{
                Logging.Log(this, ex);
				return false;
			}		
		}

        /// <summary>
        /// Builds the surface elements with BaseRoofSurface as the child type that is searched for
        /// and reused.
        /// </summary>
        internal virtual void CreateRoofSurfaces()
        {
            this.CreateRoofSurfaces(typeof(BaseRoofSurface));
        }

        /// <summary>
        /// Factory for a new surface element wrapping the given surface, with surface properties
        /// built for BaseRoofSurface and 0.
        /// </summary>
        internal virtual BaseRoofSurface CreateRoofSurface(CyRoofSurface surface)
        {
            return new BaseRoofSurface(this.Document,
                new RoofSurfaceProperties(typeof(BaseRoofSurface), 
                0), surface);
        }

        /// <summary>
        /// Factory for a rafter with a given placement and length.
        /// </summary>
        internal virtual B CreateRafter(Document doc, Matrix34 matrix, double length, FenviVan.MelvaTix.Elements.Beams.BaseNcBeamProperties props)
        {
            return new B(doc, matrix, length, props);
        }

        /// <summary>
        /// Factory for a rafter built only from properties; MapRaysToRafters reaches it through
        /// CreateRafter when a ray has no rafter to reuse.
        /// </summary>
        internal virtual B CreateRafter(Document doc, FenviVan.MelvaTix.Elements.Beams.BaseNcBeamProperties props)
        {
            return new B(doc, props);
        }

		/// <summary>
		/// positions the roof surfaces
		/// </summary>
		internal void CreateRoofSurfaces(System.Type surfaceType)
		{
		    // Only surface children without the geometrical manual flag are reused or removed;
		    // manually changed surfaces are never touched here. surfaceType only decides which
		    // children are searched for, while new elements come from CreateRoofSurface or
		    // InsertRoofSurfacesOnVerge.
		    try
		    { 
                var surfaceElements = FenviVan.MelvaTix.Elements.Common.ComponentBaseUtils.FindChildrenOnlyNotGeometricManuel(this, surfaceType, false);
		        var count = 0;

		        // On a verge a single surface element without a surface stays, so count is 1 and
		        // every further reusable element is removed below.
		        if (this.CreaseProperties.Data.IsVerge)
                {
                    this.InsertRoofSurfacesOnVerge(surfaceElements);
                    count = 1;
                }
                else
                {                
                    var surfaces = this.GetSurfacePolys();
                    if (surfaces != null)
                    {
                        // Element t takes surface t, and missing elements are created. For
                        // example, 3 surfaces and 5 elements update elements 0 to 2 and remove 3
                        // and 4, while 3 surfaces and 2 elements update both and add one new
                        // element.
                        for (int t = 0; t < surfaces.Count; t++)
                        {
                            if (t < surfaceElements.Count)
                            {
                                var surfaceElement = surfaceElements[t] as BaseRoofSurface;
                                surfaceElement.RoofSurface = surfaces[t] as CyRoofSurface;
                                surfaceElement.ConstructSolidGeometry();
                            }
                            else
                            {
                                var newSurface = this.CreateRoofSurface(surfaces[t] as CyRoofSurface);
                                this.AddChildElement(newSurface, false);
                                newSurface.ConstructSolidGeometry();
                            }
                        }
                    }

                    // A null list counts as no surfaces, so all surface elements are removed.
                    count = surfaces != null ? surfaces.Count : 0;
                }
			    
                for(int i = count; i < surfaceElements.Count; i++)
                {
                    this.RemoveChildElement(surfaceElements[i] as AECElement, false);
                }
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex);
            }		
		}

        /// <summary>
        /// Returns the surfaces this crease is covered by. With a double roof and a bottom
        /// reference they come from that bottom crease, with null surfaces skipped. Otherwise, or
        /// if that bottom reference is missing after a trace warning, they come from the crease's
        /// own data. Any exception also falls back to the crease's own surfaces.
        /// </summary>
        internal virtual Poly3List GetSurfacePolys()
        {
            try
            {
                D crease = this.CreaseProperties.Data;
                
                if (crease.WithDoubleRoof)
                {
                    if (crease.DoubleRoofCreaseReferenceBottom != null)
                    {
                        CyRoofCreaseBase bottom = crease.DoubleRoofCreaseReferenceBottom;
                        Poly3List surfaces = new Poly3List();

                        for(int count = bottom.GetSurfaceCount(), i = 0; i < count; i++)
                        {
                            var surface = bottom.GetSurface(i);
                            if (surface != null)
                                surfaces.Add(surface);
                        }

                        return surfaces;
                    }                   
                    else System.Diagnostics.Trace.WriteLine ("warning, the double crease has got no surfaces");
                }

                return this.CreaseProperties.Data.GetSurfaces();
            }
            catch
            {
                return this.CreaseProperties.Data.GetSurfaces();
            }
        }

        /// <summary>
        /// inserts roofsurfaceelements when the crease is arranged on the verge
        /// </summary>
        /// <param name="existsSurfaceElements">exists this object's previously?</param>
        protected void InsertRoofSurfacesOnVerge(BaseObjectCollList existsSurfaceElements)
        {
            // On a verge exactly one surface element without a surface is wanted: one is created
            // if none can be reused, otherwise the first one has its surface set to null and is
            // rebuilt.
            try
            {
                if (existsSurfaceElements.Count < 1)
                {
                    var surface = new BaseRoofSurface(this.Document, new RoofSurfaceProperties(typeof(BaseRoofSurface), 
                        0), null);
                    this.AddChildElement(surface, false);
                    surface.ConstructSolidGeometry();
                }
                else
                {
                    var surface = existsSurfaceElements[0] as BaseRoofSurface;
                    surface.RoofSurface = null;
                    surface.ConstructSolidGeometry();
                }
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        internal void CreateCladding()
        {
            try
            {
                // Insulation and gratter support creases return before any batten is touched, so
                // their existing batten children stay.
                var crease = this.CreaseProperties.Data;

                // type 1 and 2 are insulation on the roof and gratter suport
                if (crease.Typ == eCreaseTyp.Insulation 
                    || crease.Typ == eCreaseTyp.GratterSupport) return;

                var keep = 0;
                var battens = this.FindChildren(typeof(K), false);
                var surfaces = this.FindChildren(typeof(BaseRoofSurface), false);

                // One batten element covers the whole crease. It is wanted only when battens are
                // switched on, the crease is no verge, and there is at least one surface child. In
                // that case the first batten child is rebuilt, or a new one is created with the
                // lathing size from the crease, and keep becomes 1.
                if (crease.Battens != null && crease.Battens.CreateBattens && !crease.IsVerge && surfaces.Count > 0)
                {
                    if (battens.Count < 1)
                    {
                        var props = new FenviVan.MelvaTix.Elements.Beams.BaseNcBeamProperties(typeof(K), 
                            FenviVan.MelvaTix.Elements.Beams.eNcBeamTypes.RoofBattens, true);
                        props.Width = crease.Battens.LathWidth;
                        props.Height = crease.Battens.LathHeight;
                        props.Name = FenviVan.MelvaTix.ResourceHelper.GetString("strBeamBattens");

                        var batten = new K(this.Document, props);
                        this.AddChildElement(batten, false);
                        batten.ConstructSolidGeometry();
                        keep = 1;
                    }
                    else
                    {
                        (battens[0] as K).ConstructSolidGeometry();
                        keep = 1;
                    }
                }

                // Removes from the end down to keep. With 3 batten children and battens wanted,
                // indices 2 and 1 go; when battens are not wanted, keep stays 0 and all of them
                // go.
                for (int i = battens.Count - 1; i >= keep; i--)
                {
                    this.RemoveChildElement(battens[i] as AECElement, false);
                }
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Clips the rafter axes to a surface. For a hall construction with holes, the axes are
        /// clipped against a clone of the surface with its holes cleared, so they run through
        /// openings. Otherwise they are clipped against the surface with its holes.
        /// </summary>
        internal virtual RayXYZArray RafterAxisClipping(RayXYZArray axes, CyRoofSurface surface)
        {            
            if (this.ParentRoofShape != null && this.ParentRoofShape.ShapeProps.IsHallConstruction == true
                   && surface.Holes != null && surface.Holes.Count > 0)
            {
                var surfSinglePolyHole = AECRoofSurface.SurfacePolyCloneFrom(surface,new Matrix34());
                surfSinglePolyHole.Holes.Clear();
                return AxisClipping.ClippAxisList(axes, surfSinglePolyHole);
            }
            else return AxisClipping.ClippAxisList(axes, surface);
        }
        
        /// <summary>
        /// maps the ray list to the rafters
        /// </summary>
        /// <param name="rays">ray list to map to rafters</param>
        /// <param name="rafters">original rafter collection </param>
        private void MapRaysToRafters(RayXYZArray rays, BaseObjectCollList rafters)
        {
            // Hands each ray to a rafter. The first still unused rafter in the copied list whose
            // parent equals the parent of the ray's beam is reused: it takes the beam's properties
            // when it is a different beam and gets a fresh NcTree whose bough is the ray's node.
            // When none is found, a new rafter is built from the beam properties and node and
            // added under that beam's parent. Unused rafters are not removed here.
            var origunalCollectionRafterClone = new BaseObjectCollList(rafters);
            
            for (int i = 0; i < rays.Count; i++)
            {
                var item = rays.Item(i).Tag as ab.RafterBeamInfo;
                
                B foundEqualRafter = null;
                try 
                {
                    foreach(BaseObject rafterBase in origunalCollectionRafterClone)
                    {
                        var rafter = rafterBase as B;
                        // Any exception while comparing parents, such as a missing beam or parent,
                        // ends the search with no match, so a new rafter is created for this ray.
                        if (item.parentBeam.Parent.Equals(rafter.Parent))
                        {
                            foundEqualRafter = rafter;
                            break;
                        }                    
                    }
                }
                catch
                {
                    foundEqualRafter = null;
                }
                
                // found equal rafter
                if (foundEqualRafter != null)       
                {
                    var rafter = foundEqualRafter;
                    // The info is pointed at the reused rafter, so later readers of the ray see
                    // the beam that now carries it.
                    if (rafter != item.parentBeam)
                    {
                        rafter.BeamProperties.CopyValuesFrom(item.parentBeam.BeamProperties); 
                    
                        NcTree nc = new NcTree();
                        rafter.Bough = nc.Root.InsertBough(item.ncNode);
                        item.parentBeam = rafter;
                    }
                    else 
                    {
                        NcTree nc = new NcTree();
                        rafter.Bough = nc.Root.InsertBough(item.ncNode);
                    }
                    
                    // Taking the rafter out of the copy keeps it from being given to a second ray.
                    origunalCollectionRafterClone.Remove(rafter);                  
                }
                else // nothing was found ==> create a new one
                {
                    var bp = new FenviVan.MelvaTix.Elements.Beams.BaseNcBeamProperties(item.parentBeam.BeamProperties, item.ncNode);
                    var rafter = this.CreateRafter(this.Document, bp);
                    ((BaseObject)rafter).Document = this.Document;
                    (item.parentBeam.Parent as AECElement).AddChildElement(rafter, false);
                }
            }            
        }
        /// <summary>
        /// Trimmer properties come from BeamTrimmerJoint, using the trimmer's parent element and
        /// its location.
        /// </summary>
        internal FenviVan.MelvaTix.Elements.Beams.BaseNcBeamProperties GetTrimmerProperties(ab.TrimmerInfo trimmer)
        {
            return FenviVan.MelvaTix.Elements.Beams.BeamTrimmerJoint.GetBaseCreationNcBeamProperties(trimmer.ParentAECElement, trimmer.location);
        }

        /// <summary>
        /// sets the tiepiece and christmas tree for the cuts automatically
        /// </summary>
        private void SetTiePieces(RayXYZArray rays, BaseObjectCollList trimmers)
        {
            // Creating and placing the trimmer beams along the trimmer rays is left to
            // RoofStaticalStructure, which gets this crease, the rays and the reusable trimmers.
            FenviVan.MelvaTix.IxreTia.RoofStaticalStructure.CreateTrimmerBeam(this, rays, trimmers);
        }

        #region accessor

        public BaseRoofShape ParentRoofShape
        {
            get
            { 
                // Looked up again on every access; null when the crease is not under a
                // BaseRoofShape.
                return this.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
            }
        }

        /// <summary>
        /// returns a list with all the BeamRafters, which are generated manually or where the
        /// manual bit was set but the points are not the same than the raylist
        /// </summary>
        /// <returns>the manual rafters list</returns>
        public BaseObjectCollList GetDoubleRaftersManuel(double dTol)
        {
            // Returns null without a roof shape. Otherwise it looks, among all geometrically
            // manual rafters at any depth, for those whose direction ray has a jointed axis on the
            // crease lying on it within dTol, and returns their beams. A ray already paired has
            // its Tag cleared, so it is skipped when its partner comes up later in the loop.
            if (this.ParentRoofShape == null) return null;
            BaseObjectCollList originalChildren = this.FindChildren(typeof(FenviVan.MelvaTix.Elements.Beams.BeamRafter), true);

            BaseObjectCollList manualRafterBeamList = new BaseObjectCollList();
            foreach (var originalChildrenItem in originalChildren)
            {
                var rafter = originalChildrenItem as FenviVan.MelvaTix.Elements.Beams.BeamRafter;
                if (rafter.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical)) manualRafterBeamList.Add(rafter);
            }

            var sc = new FenviVan.MelvaTix.IxreTia.RoofStaticalStructure(this.ParentRoofShape);
            var manualRaylist = sc.GetBeamDirectionRays(this, manualRafterBeamList);

            BaseObjectCollList baseRafterListOut = new BaseObjectCollList();
            foreach (RayXYZ manualRay in manualRaylist.Rays)
            {
                if (manualRay.Tag != null)
                {
                    var newRay = sc.FindJointedAxisOnCrease(manualRay, manualRaylist, dTol);
                    if ((newRay != null) && (newRay.Tag != null) && RayXYZ.LineAboutLine(newRay, manualRay, dTol))  // found some manual there
                    {
                        var parent = manualRay.Tag as ab.RafterBeamInfo;
                        if (parent != null && parent.parentBeam != null) baseRafterListOut.Add(parent.parentBeam);
                        manualRay.Tag = null;           // locks the ray that it will not get calculated twice.         
                    }
                }
            }

            return baseRafterListOut;
        }

        internal virtual BaseObjectCollList FindRafters(bool deep, System.Type excludedType)
        {
            // Rafters are searched with J passed as the excluded type, so the rafters of a double
            // roof crease are kept out of this crease's list.
            return base.FindChildren(typeof(FenviVan.MelvaTix.Elements.Beams.BeamRafter), deep, excludedType);
        }        

        /// <summary>
        /// die sparren werden in den crease eingepasst.
        /// </summary>
        internal void CreateRafters()
        {
            // The axes are reset before the calculation. Rafters are split into manual and
            // automatic ones, and both lists go to RoofStaticalStructure, which returns the
            // terminated axes and fills trimmerRays. Only automatic rafters are mapped to rays or
            // removed, so manual ones are never changed here.
            this.rafterRays = new RayXYZArray();
            var rafters = this.FindRafters(true, typeof(J));

            // create the manual rafter array for the calculation
            BaseObjectCollList manualRafterBeamList = new BaseObjectCollList();
            BaseObjectCollList rafterBeamList = new BaseObjectCollList();
            foreach (BaseObject originalChildrenItem in rafters)
            {
                var rafter = originalChildrenItem as B;
                if (rafter.IsManuel(FenviVan.MelvaTix.Elements.Common.ComponentManuelFlags.geometrical)) manualRafterBeamList.Add(rafter);
                else                                         rafterBeamList.Add(rafter);
            }
            
            BaseObjectCollList childrenTrimmer = FenviVan.MelvaTix.Elements.Common.ComponentBaseUtils.FindChildrenOnlyNotGeometricManuel(this, typeof(FenviVan.MelvaTix.Elements.Beams.BeamTrimmerJoint), true);
            BaseObjectCollList newTrimmers = new BaseObjectCollList();
            foreach (BaseObject obj in childrenTrimmer)
            {
                var beam = obj as FenviVan.MelvaTix.Elements.Beams.BeamTrimmerJoint;
                
                // Tie piece trimmers are left out; only other trimmers without the geometrical
                // manual flag are reused or removed below.
                if (!beam.IsTiePieceTrimmer) newTrimmers.Add(beam);
            }

            var sc = new FenviVan.MelvaTix.IxreTia.RoofStaticalStructure(this.FindParent(typeof(BaseRoofShape)) as AECRoofElement);
            var trimmerRays = new RayXYZArray();
            var rays = sc.CreateTerminatedAxes(this, rafterBeamList, manualRafterBeamList, newTrimmers , trimmerRays);
                        
            if (rays != null) this.MapRaysToRafters(rays, rafterBeamList);
            else rays = new RayXYZArray();
            this.rafterRays = rays;

            // Surplus automatic rafters are removed by position, not by whether MapRaysToRafters
            // used them. For example, 5 rafters and 3 rays remove the rafters at indices 3 and 4.
            for(int i = rays.Count; i < rafterBeamList.Count ; i++)
            {
                var elem = rafterBeamList[i] as AECElement;
                var parent = elem.Parent as AECElement;
                if (parent != null) parent.RemoveChildElement(elem, false);
            }

            if (trimmerRays != null) this.SetTiePieces(trimmerRays, newTrimmers);
            else trimmerRays = new RayXYZArray();

            // Same rule for trimmers: those beyond the number of trimmer rays are removed from
            // their parents.
            for (int i = trimmerRays.Count; i < newTrimmers.Count; i++)
            {
                var elem = newTrimmers[i] as AECElement;
                var parent = elem.Parent as AECElement;
                if (parent != null) parent.RemoveChildElement(elem, false);
            }
        }

        /// <summary>
        /// aufdachung generieren.
        /// </summary>
        internal void Trimmen()
        {
            // Rebuilds every BaseBeamArea at any depth below the crease.
            foreach (BaseObject bo in this.FindChildren(typeof(FenviVan.MelvaTix.Elements.Beams.BaseBeamArea), true))
            {
                (bo as FenviVan.MelvaTix.Elements.Beams.BaseBeamArea).ConstructSolidGeometry();
            }
        }

        internal void ConstructCouplingPurlinAreas()
        {
            // Each area is rebuilt first and then gets the cladding surface at its index. Any
            // exception from getting or assigning that surface is swallowed, and the area then
            // keeps its previous CladdingSurface.
            int index = 0;
            foreach (BaseObject bo in this.FindChildren(typeof(FenviVan.MelvaTix.Elements.Beams.BeamCouplingPurlinArea), true))
            {
                var area = bo as FenviVan.MelvaTix.Elements.Beams.BeamCouplingPurlinArea;
                area.ConstructSolidGeometry();
                try { area.CladdingSurface = this.roofSurfaceList[index++] as CyRoofSurface; }
                catch { }
            }
        }

        /// <summary>
        /// geometrie des crease an die elemente senden
        /// </summary>
        internal void ConstructCladdingAreas()
        {
            // Each cladding area is rebuilt before its sheets copy their parent rafter and
            // divider; sheets with dormer foot properties are left out of the copy.
            foreach (BaseObject bo in this.FindChildren(typeof(FenviVan.MelvaTix.Elements.Roof.Cladding.SheetCladdingAreaElement), true))
            {
                var area = bo as FenviVan.MelvaTix.Elements.Roof.Cladding.SheetCladdingAreaElement;
                area.ConstructSolidGeometry();
                                
                foreach (IAECElement child in area.Children)
                {
                    var sheet = child as FenviVan.MelvaTix.Elements.Roof.Cladding.SheetBaseElement;
                    if (sheet != null && sheet.HasDormerFootSheetProperties == false)
                    {
                        sheet.CopyParentRafterToChild();
                        sheet.CopyOriginalParentDividerToChild();
                    }
                }
            }
        }

        internal virtual BaseObjectCollList FindRoofSurfaces(bool deep)
        {
            return base.FindChildren(typeof(BaseRoofSurface), deep);
        }

        /// <summary>
        /// die paneel-informationen werden dem crease entnommen.
        /// </summary>
        internal void UpdateSurfaceLists()
        {
            // Both lists are replaced, not emptied, so lists handed out earlier, such as those a
            // clone shares, keep their old contents. This step needs inverseGlobalMatrix, so
            // UpdateCreaseMatrix has to run before it.
            transformedSurfaces = new Poly3List();
            roofSurfaces = new Poly3List();
            foreach (BaseObject bo in this.FindRoofSurfaces(true))
            {
                BaseRoofSurface element = (BaseRoofSurface)bo;
                if (element.RoofSurface != null)
                {
                    Poly3 srf = element.GetRoofSurface(this.inverseGlobalMatrix);
                    // An element is skipped when it has no surface or its crease-coordinate
                    // surface comes back null, and both lists grow together, so their indices stay
                    // paired.
                    if (srf != null) { this.transformedSurfaces.Add(srf); this.roofSurfaces.Add(element.RoofSurface); }
                }
            }
        }

        /// <summary>
        /// die flächen werden von global auf lokal zu updaten erstellt
        /// </summary>
        internal void UpdateCreaseMatrix()
        {
            // Called at the start of ConstructSolidGeometry and UpdateBaseObject; if
            // GetGlobalMatrix fails, globalMatrix becomes null.
            this.globalMatrix = this.GetGlobalMatrix();
            this.inverseGlobalMatrix = Matrix34.Invert(this.globalMatrix);
        }
        #endregion // accessor

        /// <summary>
        /// Edges are read from the direct surface children as they are now, unlike GetEdgeRays,
        /// which reads the cached roofSurfaces list.
        /// </summary>
        public RayXYZArray GetEdges(bool withHoles)
        {
            RayXYZArray array = new RayXYZArray();
            foreach (BaseObject bo in this.FindChildren(typeof(BaseRoofSurface), false))
            {
                BaseRoofSurface element = (BaseRoofSurface)bo;
                if (element.RoofSurface != null)
                {
                    var rs = element.RoofSurface.GetEdges(withHoles);
                    if (rs != null) array.AddRange(rs);
                }
            }
            return array;
        }
        
        internal RayXYZArray GetEdgeRays(bool withHoles)
        {
            RayXYZArray array = new RayXYZArray();
            // Uses the list last filled by UpdateSurfaceLists, so it lags behind surface changes
            // until that runs again.
            foreach (CyRoofSurface surface in this.roofSurfaces)
            {
                var rs = surface.GetEdges(withHoles);
                if (rs != null) array.AddRange(rs);
            }
            return array;
        }

        public BaseObjectCollList GetSurfaceElements()
        {
            return this.FindChildren(typeof(BaseRoofSurface), false);
        }
        public override void ConstructSolidGeometry()
        {
            try
            {
                // The matrix has to be updated before the surface lists, because the lists are
                // transformed with its inverse; both have to be current before the children and
                // the section width below read them.
                base.ClearSolidGeometry();
                this.UpdateCreaseMatrix();
                this.UpdateSurfaceLists();

                var children = new BaseObjectCollList();
                
                var tileSeperates = this.FindChildren(typeof(BaseRoofTileSeperate), false);
                children.AddRange(tileSeperates);

                var draggs = base.FindChildren(typeof(BaseRoofDragg), false);
                children.AddRange(draggs);

                var openings = base.FindChildren(typeof(RoofOpening), false);
                children.AddRange(openings);

                // On a verge the tile separators, draggs and openings are removed; otherwise each
                // of them is rebuilt.
                if (this.CreaseProperties.Data.IsVerge)
                {
                    foreach (var item in children)
                    {
                        var element = (AECElement)item;
                        this.RemoveChildElement(element, false);
                    }
                }
                else
                {
                    foreach (var item in children)
                    {
                        var element = (AECElement)item;
                        element.ConstructSolidGeometry();
                    }
                }

                var section = this.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;

                if (section != null)
                {
                    var sectionData = section.SectionProperties.Data;
                    if (sectionData.AutoSectionWidth && sectionData.OppoSection != null)
                    {
                        // Origin and x point come from the global matrix, so UpdateCreaseMatrix must
                        // run before this step; the order at the top of this method is needed for
                        // that.
                        var origin = this.globalMatrix.MultPointUV(0, 0, 0);
                        var xPoint = this.globalMatrix.MultPointUV(1, 0, 0);
                        var axis = new Line2(origin, xPoint);
                        // _dist starts at double.MinValue, so the scan runs and _dist ends as the
                        // largest XY distance of any surface point from the crease x axis. For
                        // example, points 0 and 4.2 away from the axis give a section width of
                        // 4.2. Without points, the width is left unchanged.
                        double _dist = double.MinValue;

                        if (_dist < 0.01)
                        {
                            foreach (var surface in this.roofSurfaces)
                            {
                                foreach (var point in ((CyRoofSurface)surface).Points)
                                {
                                    var cre = (CyRoofEdge)point;
                                    var d = axis.GetDistanceTo(new Vector2(cre.x, cre.y));
                                    _dist = Math.Max(_dist, d);
                                }
                            }
                        }

                        if (_dist > 0.01)
                            this.CreaseProperties.Data.SectionWidth = _dist;
                    }
                }

                // With free timber work the purlins are placed before the battens and the rafters
                // after them; otherwise only the battens are built.
                var shape = this.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                if (shape != null && shape.ShapeProps.IsFreeTimberWork)
                {
                    this.CreatePurlins();
                    this.CreateCladding();                    
                    this.CreateRafters();
                }
                else this.CreateCladding();
            }
            catch(Exception ex)
            {
                Logging.Log(this,ex);
            }
        }

        protected override void OnBaseObjectNotification(BaseObjectEventArgs eventArgs)
        {
            // Only passes the notification to the base.
            base.OnBaseObjectNotification(eventArgs);
        }

        public override void RebuildTree(AECElement sender, object data)
        {
            try
            {
                // Acts only inside a roof shape and only when data is a BaseBeamArea, which then
                // rebuilds its own tree; sender is not used.
                if (this.FindParent(typeof(BaseRoofShape)) is BaseRoofShape)
                {
                    var beam = data as FenviVan.MelvaTix.Elements.Beams.BaseBeamArea;
                    if (beam != null) beam.RebuildTree(null, null);
                }
            }
            catch(Exception ex)
            {
                Logging.Log(this, "RebuildTree", ex, LoggingType.Debug);
            }
        }

        /// <summary>
        /// returns the roof surface element containing the given position.
        /// </summary>
        /// <param name="pos">the test position</param>
        /// <returns></returns>
        public BaseRoofSurface IsPosInside(Vector3 pos)
        {
            // Returns the first direct surface child, in child order, whose surface contains pos;
            // surface children without a surface are skipped.
            foreach(BaseObject bo in this.FindChildren(typeof(BaseRoofSurface), false))
            {
                var s = bo as BaseRoofSurface;
                if(s.RoofSurface != null 
                    && s.RoofSurface.IsPointInside(pos, true, true))
                {
                    return s;
                }
            }

            return null;
        }

        #region drag points
        /// <summary>
        /// Rotates the point order so that start comes first; nothing changes when start is not
        /// found or is already first. The coordinates are copied back into the existing point
        /// objects, so the same Vector3 instances stay in the list. For example, A,B,C,D with start
        /// C becomes C,D,A,B.
        /// </summary>
        private static void RotatePolyStart(Poly3 poly, Vector3 start)
        {
            var index = poly.Points.IndexOf(start); if (index < 1) return;
            var tmp = new Poly3();

            for (int i = index; i < poly.Points.Count; i++) tmp.Points.Add(poly.Points[i].Clone() as Vector3);
            for (int i = 0; i < index; i++) tmp.Points.Add(poly.Points[i].Clone() as Vector3);
            for (int i = 0; i < poly.Points.Count; i++) poly.Points[i].CopyValuesFrom(tmp.Points[i] as Vector3);
        }
        /// <summary>
        /// Collects the eaves outline of the draggs. Their contours are joined, and everything at
        /// or above the eaves line y = -Overhang is cut away. Each remaining piece starts at its
        /// leftmost point on that line, and the pieces are put in order of that start x. Their
        /// points are returned one after another. For example, Overhang 0.5 puts the eaves line at
        /// y = -0.5.
        /// </summary>
        private Vector3List GetEavesDragPoints()
        {
            var points = new Vector3List();
            var polys = new Poly3List();
            var draggs = this.FindChildren(typeof(BaseRoofDragg), false);

            if (draggs.Count < 1) return points;
            foreach (BaseObject bo in draggs)
            {
                var contour = BaseRoofDragg.GetContourPoly(((BaseRoofDragg)bo).DraggProps, this, false);
                if (contour != null) polys.Add(new Poly3(contour));
            }

            // A union is only needed when there is more than one contour; a single contour is used
            // as it is.
            if(polys.Count > 1) polys = Poly3W.Union(polys);
            var bigValue = 10000.0;
            var eavesY = -this.CreaseProperties.Data.Overhang;
            // This rectangle covers x from -10000 to 10000 and y from the eaves line to 10000;
            // subtracting it leaves only the parts of the contours below the eaves line.
            var clipPoly = new Poly3();
            clipPoly.Points.Add(new Vector3(-bigValue, eavesY, 0));
            clipPoly.Points.Add(new Vector3(-bigValue, bigValue, 0));
            clipPoly.Points.Add(new Vector3(bigValue, bigValue, 0));
            clipPoly.Points.Add(new Vector3(bigValue, eavesY, 0));
            
            var clipList = new Poly3List();
            clipList.Add(clipPoly);

            var pieces = new Poly3List();
            foreach (var poly in polys)
            {
                var difference = Poly3W.Difference(poly, clipList);
                foreach (var part in difference)
                    if (part.Points.Count > 2) pieces.Add(part);
            }

            if (pieces.Count < 1) return points;            
            foreach (var piece in pieces)
            {
                var minX = 1.0e+99;
                Vector3 start = null;

                foreach (var point in piece.Points)
                {
                    if (Math.Abs(point.y - eavesY) < 1e-05
                        && point.x < minX)
                    {
                        minX = point.x;
                        start = point;
                    }
                }

                // If any piece has no point on the eaves line within 1e-05, the method returns
                // here; no points have been collected yet at this stage, so the result is empty.
                if (start == null) return points;
                BaseRoofCrease.RotatePolyStart(piece, start);
            }
                        
            if (pieces.Count > 1)
            {
                var keys = new Vector2[pieces.Count];
                // Each key holds a piece's start x and carries the piece in its Tag, so the sort
                // moves pieces by moving keys.
                for (var i = 0; i < keys.Length; i++) keys[i] = new Vector2(pieces[i].Points[0].x, 0, pieces[i]);
                var temp = new Vector2();
                object obj = null;
                int n = pieces.Count;
                // Shell sort on the start x, with the gap halved each pass and the Tag swapped
                // along with the values. For example, start x values 4, 1, 2 end up in the order
                // 1, 2, 4.
                for (int gap = n / 2; gap > 0; gap /= 2)
                {
                    for (int i = gap; i < n; i++)
                    {
                        for (int j = i - gap; j >= 0 && keys[j].x > keys[j + gap].x; j -= gap)
                        {
                            int k = j + gap;
                            obj = keys[j].Tag;
                            temp.CopyValuesFrom(keys[j]);
                            keys[j].CopyValuesFrom(keys[k]);
                            keys[k].CopyValuesFrom(temp);
                            keys[j].Tag = keys[k].Tag;
                            keys[k].Tag = obj;
                        }
                    }
                }

                pieces = new Poly3List();
                for (var i = 0; i < n; i++) pieces.Add(keys[i].Tag as Poly3);
            }

            foreach (var piece in pieces)
            {
                foreach (var point in piece.Points)
                {
                    points.Add(point);
                }
            }
            
            return points;
        }

        /// <summary>
        /// Copies this crease's state into the given crease. For a verge nothing is done. Otherwise
        /// it sets the cut point height, recomputes the overhang of every dragg, and sets the eaves
        /// drag points, or null when there are 2 or fewer. It then adds a cleaned clockwise hole
        /// for each opening.
        /// </summary>
        internal void UpdateReference(CyRoofCreaseBase roofCrease)
        {
            var crease = this.CreaseProperties.Data;
            if (!crease.IsVerge)
            {
                roofCrease.Height = crease.GetCutPointHeight;

                foreach (BaseObject b0 in base.FindChildren(typeof(BaseRoofDragg), false))
                {
                    var bdrg = b0 as BaseRoofDragg;
                    BaseRoofDragg.ComputeOverhang(crease, bdrg.DraggProps, FenviVan.MelvaTix.Elements.Roof.eChangeType.Overhang);
                }

                // The drag points are collected after the overhangs were recomputed above, so the
                // contours are taken with the current overhang.
                Vector3List dragPoints = GetEavesDragPoints();
                if (dragPoints.Count > 2)
                {
                    roofCrease.EavesDragPoints = new Vector3List();

                    foreach (Vector3 v in dragPoints)
                    {
                        // The y value is negated on the way over. For example, the eaves point (3,
                        // -0.8) becomes the drag point (3, 0.8).
                        var dragPoint = new CyRoofDragPoint(v.x, -v.y, 0, eCyRoofDragPointType.None);
                        roofCrease.EavesDragPoints.Add(dragPoint);
                    }
                }
                else roofCrease.EavesDragPoints = null;

                foreach (BaseObject bo in this.FindChildren(typeof(RoofOpening), false))
                {
                    var ro = bo as RoofOpening;
                    // Duplicate and unneeded points are removed before the point count is checked.
                    // An opening whose contour fails, or keeps 2 or fewer points, adds no hole,
                    // and the remaining openings still run.
                    try
                    {
                        var hole = new Poly2(ro.OpeningProps.ConturPolygon, Torvolio.CyMath.Util.AxisType.XY);
                        hole.RemoveDuplicates();
                        hole.RemoveUnnecessaryPoints();
                        hole.Winding = Torvolio.CyMath.Util.WindingRule.Clockwise;
                        if (hole.Points.Count > 2) roofCrease.AddRoofHole(hole);
                    }
                    catch { }
                }
            }
        }
        #endregion // drag points

        /// <summary>
        /// returns the crease's global matrix. Here the roof
        /// level is added
        /// </summary>
        /// <returns></returns>
        public Matrix34 GetGlobalMatrix()
        {
            // Returns the crease matrix from the crease data combined with a z translation by the
            // roof level. Without a roof parent the thrown exception is logged at debug level and
            // null comes back; null also comes back when the crease data give no matrix.
            try
            {
                var roof = this.FindParent(typeof(AECRoofElement)) as AECRoofElement;
                if (roof == null)
                    throw new Exception("the crease dont have a parent roof");

                var local = this.CreaseProperties.Data.GetMatrix();
                if (local == null) return null;

                return local * Matrix34.Translation(0, 0, roof.GetLevelZ());
            }
            catch(Exception ex)
            {
                Logging.Log(this, "GetGlobalMatrix", ex, LoggingType.Debug);
                return null;
            }
        }

        /// <summary>
        /// removes all child libbases for this roof crease
        /// </summary>
        public void RemoveRoofSurfaceElements()
        {
            // Each surface child is removed both from the tree and from the document.
            try
            {
                foreach(BaseObject bo in this.FindChildren(typeof(BaseRoofSurface), false))
                {
                    var rs = bo as BaseRoofSurface;
                    this.RemoveChildElement(rs, false);
                    this.Document.Remove(rs);
                }
            }
            catch(Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// Copies creaseData into this crease's own data, then makes the J children agree. With a
        /// double roof, a J is created from this crease's properties object when none exists, or
        /// the first J takes the new values when its data differ. Without a double roof, every J
        /// child is removed. It returns false after logging if anything throws.
        /// </summary>
        public bool ChangeCreaseStructure(D creaseData)
        {            
            try
            {
                // the reference is global....changing properties will forward to this crease
                RoofCreaseProperties props = this.CreaseProperties;                                
                props.Data.CopyValuesFrom(creaseData);

                var doubleRafters = this.FindChildren(typeof(J), false);

                if (creaseData.WithDoubleRoof)
                {
                    if (doubleRafters.Count == 0) // double rafters does not exist yet
                    {
                        // The new J gets this crease's own properties object passed in.
                        var doubleRaftersToInsert = new J(this.Document,props);
                        this.AddChildElement(doubleRaftersToInsert,false);                                                                        
                    }
                    else 
                    {                                                              
                        var doubleRaftersFirst = doubleRafters[0] as J;
                        
                        if (!props.Data.Equals(doubleRaftersFirst.CreaseProperties.Data))
                            doubleRaftersFirst.CreaseProperties.Data.CopyValuesFrom(creaseData);
                    }
                }
                else 
                {
                    foreach(var dR in doubleRafters)
                    {
                        var doubleRaftersFirst = dR as AECElement;                        
                        this.RemoveChildElement(doubleRaftersFirst,false);
                    }
                }
                return true;
            }
            catch(Exception ex)
            {
                Logging.Log(this,ex);
                return false;
            }
        }

        /// <summary>
        /// Returns the list object itself, so callers see later changes to it.
        /// </summary>
        public Poly3List TempGlobalTopCladdingSurfaceList => this.topCladdingSurfaces;

        // properties
        public RoofCreaseProperties CreaseProperties
        {
            // Looked up by type in objectProps on every access; the as cast gives null when no
            // RoofCreaseProperties is stored.
            get { return (this.objectProps.GetTypedObject(typeof(RoofCreaseProperties)) as RoofCreaseProperties); }
        }
        public BaseRoofSection ParentSectionElement
        {
            get
            {
                return this.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
            }
        }
        internal J DoubleRoofCrease
        {
            get
            {
                // The first J child when there is one; any further J children are ignored here.
                var r = this.FindChildren(typeof(J), false);
                if (r.Count > 0) return r[0] as J;
                return null;
            }
        }
        
        /// <summary>
        /// Adds one line per rafter at any depth, running along its box from local x = 0 to the box
        /// length at y = 0 and half the box height, with the rafter in its Tag. For example, a box
        /// of size (4.0, 0.08, 0.2) gives a line from (0, 0, 0.1) to (4.0, 0, 0.1) in box
        /// coordinates.
        /// </summary>
        internal void GetAufholzVertical(Line3List c)
        {
            var e = this.FindChildren(typeof(B), true);
            Matrix34 m = null; Vector3 s = null;

            foreach (BaseObject b in e)
            {
                IBarNcBaseElement rp = (IBarNcBaseElement)b;
                if (rp.GetBoxParameter(out m, out s))
                {
                    var p1 = m.MultPoint(new Vector3(0, 0, s.z * 0.5));
                    var p2 = m.MultPoint(new Vector3(s.x, 0, s.z * 0.5));
                    Line3 l = new Line3(p1, p2);
                    l.Tag = rp;
                    c.Add(l);
                }
            }
        }

        /// <summary>
        /// The batten solids carry their axes in crease coordinates; these are taken into world
        /// coordinates with the global matrix, and solids are built first when a batten has none.
        /// </summary>
        internal void GetAufholzPlumb(Line3List c)
        {
            var cl = this.FindChildren(typeof(K), false);
            var m = this.GetGlobalMatrix();
            foreach (BaseObject bo in cl)
            {
                var batten = (K)bo;
                if (batten.Solids.Count < 1) batten.ConstructSolidGeometry();

                foreach (Solid s in batten.Solids)
                {
                    var ray = s.Tag as RayXYZ;
                    if (ray != null)
                    {
                        var l = new Line3(m.MultPoint(ray.Org), m.MultPoint(ray.End));
                        c.Add(l);
                    }
                }
            }
        }
        /// <summary>
        /// Same line rule as GetAufholzVertical, applied to coupling purlins at any depth.
        /// </summary>
        internal void GetAufholzHorizontal(Line3List c)
        {
            // holt die kp-purlins falls vorhanden.
            var e = this.FindChildren(typeof(FenviVan.MelvaTix.Elements.Beams.BeamCouplingPurlin), true);
            Matrix34 m = null; Vector3 s = null;
            foreach (BaseObject b in e)
            {
                IBarNcBaseElement rp = (IBarNcBaseElement)b;
                if (rp.GetBoxParameter(out m, out s))
                {
                    var p1 = m.MultPoint(new Vector3(0, 0, s.z * 0.5));
                    var p2 = m.MultPoint(new Vector3(s.x, 0, s.z * 0.5));
                    Line3 l = new Line3(p1, p2);
                    l.Tag = rp;
                    c.Add(l);
                }
            }
        }

        /// <summary>
        /// Collects lines from every coupling purlin area at any depth outside dormer shapes. Lines
        /// from apn whose Tag holds a non-empty ray list are replaced by those rays; other lines
        /// are transformed themselves and added. All of them, and the extra rays, are taken through
        /// the matrix m that apn returns.
        /// </summary>
        internal void GetAufholzVertical2(Line3List c)
        {
            var dd = this.FindChildren(typeof(FenviVan.MelvaTix.Elements.Beams.BeamCouplingPurlinArea), true, typeof(BaseDormerShape));
            Matrix34 m = null, kc = null;
            Line3List lines = null;
            RayXYZArray rays = null;

            foreach (BaseObject bo in dd)
            {
                var a = bo as FenviVan.MelvaTix.Elements.Beams.BeamCouplingPurlinArea;
                var k = a.DivideProperties.Divider; // nicht klonen!!!!
                
                a.apn(k,this, out m,out kc, out lines, out rays);                
                if (lines != null)
                {
                    var n = new Matrix4(m);
                    foreach (var p in lines)
                    {
                        var ra = p.Tag as RayXYZArray;
                        if (ra != null && ra.Count > 0)
                        {
                            foreach (RayXYZ r in ra.Rays)
                            {
                                // The ray origin is cloned before the line is built and
                                // transformed, so the area's own rays keep their coordinates.
                                var line = new Line3(r.Org.Clone() as Vector3, r.End);
                                line.Transform(n);
                                c.Add(line);  
                            }
                        }
                        else
                        { 
                            // Here the line object from apn is itself transformed and then added.
                            p.Transform(n);
                            c.Add (p);
                        }
                    }
                }

                if (rays != null)
                {
                    var n = new Matrix4(m);
                    foreach (RayXYZ p in rays.Rays)
                    {
                        var line = new Line3(p.Org.Clone() as Vector3, p.End);
                        line.Transform(n);
                        c.Add(line);
                    }
                }
            }
        }

        /// <summary>
        /// Each trapezoidal element at any depth adds its own lines.
        /// </summary>
        internal void GetAufholzLathing(Line3List c)
        {
            var cc = this.FindChildren(typeof(FenviVan.MelvaTix.Elements.Beams.TrapezoidaleElement), true);
            foreach (BaseObject bo in cc)
            {
                var s = (FenviVan.MelvaTix.Elements.Beams.TrapezoidaleElement)bo;
                s.CollectLines(c);
            }
        }

        /// <summary>
        /// Each standing seam element at any depth adds its own lines.
        /// </summary>
        internal void GetAufholzStandingSeamLathing(Line3List c)
        {
            var cc = this.FindChildren(typeof(FenviVan.MelvaTix.Elements.Beams.StandingSeamElement), true);
            foreach (BaseObject bo in cc)
            {
                var s = (FenviVan.MelvaTix.Elements.Beams.StandingSeamElement)bo;
                s.CollectLines(c);
            }
        }

        /// <summary>
        /// Each corrugated sheet element at any depth adds its own lines.
        /// </summary>
        internal void CollectCorrugatedSheetLines(Line3List c)
        {
            var cc = this.FindChildren(typeof(FenviVan.MelvaTix.Elements.Beams.CorrugatedSheetElement), true);
            foreach (BaseObject bo in cc)
            {
                var s = (FenviVan.MelvaTix.Elements.Beams.CorrugatedSheetElement)bo;
                s.CollectLines(c);
            }
        }

        /// <summary>
        /// Returns the name from the first direct wind zone child that gives a non-null one for u,
        /// or an empty string when none does.
        /// </summary>
        internal string GetWindZoneUnderPos(Vector2 u)
        {
            var zones = this.FindChildren(typeof(RoofWindZoneElement), false);
            foreach (BaseObject bo in zones)
            {
                var zone = bo as RoofWindZoneElement;
                var r = zone.GetZoneName(u);
                if (r != null) return r;
            }

            return "";
        }
        #region axes, matrices and surface lists of the crease

        /// <summary>
        /// rafter axes of the crease (set by the roof structure, read when the rafters are placed)
        /// </summary>
        internal RayXYZArray RafterAxes
        {
            get { return this.rafterRays; }
            set { this.rafterRays = value; }
        }

        /// <summary>
        /// purlin axes of the crease (set by the roof structure, read when the purlins are placed)
        /// </summary>
        internal RayXYZArray PurlinAxes
        {
            get { return this.purlinRays; }
            set { this.purlinRays = value; }
        }

        /// <summary>
        /// the roof surfaces in crease coordinates (x along the eaves, y up the slope), same order
        /// as ParentSurfaces (world coordinates)
        /// </summary>
        internal Poly3List RoofSurfaces => this.transformedSurfaces;

        /// <summary>
        /// the roof surfaces in crease coordinates, which the rafter axes are clipped by before they are taken
        /// into the world
        /// </summary>
        internal Poly3List SurfacePolygons => this.transformedSurfaces;

        /// <summary>
        /// the bottom cladding surfaces of the crease (world coordinates), filled by the roof shape
        /// </summary>
        internal Poly3List CladdingElements => this.roofSurfaceList;

        /// <summary>
        /// takes the cladding surfaces from world into crease coordinates, like RoofSurfaces
        /// </summary>
        internal Matrix34 CladdingMatrix => this.inverseGlobalMatrix;

        /// <summary>
        /// crease to world matrix (roof level included); null until UpdateCreaseMatrix ran
        /// </summary>
        internal Matrix34 CreaseMatrix => this.globalMatrix;

        /// <summary>
        /// world to crease matrix; null until UpdateCreaseMatrix ran
        /// </summary>
        internal Matrix34 MatrixToLocal => this.inverseGlobalMatrix;

        /// <summary>
        /// names the roof structure uses for the same axes, matrices and lists: the crease plane
        /// matrix, the rafter axes, the surfaces in world and in crease coordinates
        /// </summary>
        internal Matrix34 MatrixToGlobal => this.globalMatrix;
        /// <summary>
        /// ParentSectionPlane and SectionAxisXLocalMatrix return the same two matrices as
        /// CreaseMatrix and MatrixToLocal, and cRays is the same array as RafterAxes.
        /// </summary>
        internal Matrix34 ParentSectionPlane => this.globalMatrix;
        internal Matrix34 SectionAxisXLocalMatrix => this.inverseGlobalMatrix;
        internal RayXYZArray cRays => this.rafterRays;
        /// <summary>
        /// ParentSurfaces and LocalSurfaces are the two paired lists filled by UpdateSurfaceLists,
        /// in world and crease coordinates.
        /// </summary>
        internal Poly3List ParentSurfaces => this.roofSurfaces;
        internal Poly3List LocalSurfaces => this.transformedSurfaces;
        internal BaseRoofCrease LinkedCrease => this.DoubleRoofCrease;
        /// <summary>
        /// These two run the matrix and the surface list updates separately; when both are needed,
        /// the matrix has to come first.
        /// </summary>
        internal void UpdateSectionPlanes() { this.UpdateCreaseMatrix(); }
        internal void UpdateRoofPolygonPlanes() { this.UpdateSurfaceLists(); }
        internal BaseObjectCollList GetRoofSurfaceElements(bool deep) => this.FindRoofSurfaces(deep);
        internal RayXYZArray ClipAxesBySurface(RayXYZArray axes, CyRoofSurface surface) => this.RafterAxisClipping(axes, surface);
        internal B NewRafter(Document doc, FenviVan.MelvaTix.Elements.Beams.BaseNcBeamProperties props) => this.CreateRafter(doc, props);

        /// <summary>
        /// buffer of the surfaces in crease coordinates; set to null it is built again by the
        /// next UpdateBaseObject
        /// </summary>
        internal Poly3List surfaceBuffer
        {
            get { return this.transformedSurfaces; }
            set { this.transformedSurfaces = value; }
        }

        /// <summary>
        /// drops the rafter axes, they are calculated again by the roof structure
        /// </summary>
        internal void ClearRafters()
        {
            this.rafterRays = null;
        }

        /// <summary>
        /// drops the purlin axes, they are calculated again by the roof structure
        /// </summary>
        internal void ClearPurlins()
        {
            // After this, CreatePurlins does nothing until PurlinAxes is set again.
            this.purlinRays = null;
        }

        /// <summary>
        /// builds the roof surface elements from the crease data and brings matrices and surface
        /// lists up to date
        /// </summary>
        internal void UpdateBaseObject()
        {
            try
            {
                // The surface elements are created first, so that UpdateSurfaceLists sees them,
                // and the matrix is updated before the lists, which are transformed with its
                // inverse.
                this.CreateRoofSurfaces();
                this.UpdateCreaseMatrix();
                this.UpdateSurfaceLists();
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex);
            }
        }

        /// <summary>
        /// the rafter axes are taken again from the rafters of the crease (each one along its beam,
        /// at mid height of its box, tagged with its beam info)
        /// </summary>
        internal void UpdateProjectRays()
        {
            // Rafters of a double roof crease are left out, as in CreateRafters, and rafters that
            // give no box parameters get no ray. Each ray runs along the box at half height, like
            // the lines of GetAufholzVertical.
            var rays = new RayXYZArray();
            Matrix34 m = null; Vector3 s = null;
            foreach (BaseObject bo in this.FindRafters(true, typeof(J)))
            {
                var rafter = (B)bo;
                if (rafter.GetBoxParameter(out m, out s))
                {
                    var info = new ab.RafterBeamInfo();
                    info.parentBeam = rafter;
                    info.ncNode = rafter.Bough;
                    info.parentCrease = this;
                    rays.Add(new RayXYZ(true, m.MultPoint(new Vector3(0, 0, s.z * 0.5)), m.MultPoint(new Vector3(s.x, 0, s.z * 0.5)), info));
                }
            }
            this.rafterRays = rays;
        }
        #endregion

        #region Graphic properties

        /// <summary>
        /// crease is always hidden in the table of contents
        /// </summary>
        public override bool HideInGroup
        {
            get
            {
                // Always true, whatever the crease data.
                return true;
            }
        }
        #endregion
    }
}
