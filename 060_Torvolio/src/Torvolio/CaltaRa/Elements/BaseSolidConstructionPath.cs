/*
 * Builds solids along one or more paths stored in PathConstructionProperties, and ties each solid
 * to the path segment it came from. ConstructSolidGeometry splits every path line into segments,
 * and ConstructSolids sweeps the face profile so that each edge yields one solid.
 * GetVisualizationObject then copies each solid node's GUID onto the matching PathSegment.
 * ChangeHighlightState uses that GUID to find the highlighted segment, makes it CurrentSegment and
 * draws a length measure for it. A click on that measure edits the length and rebuilds the
 * geometry. Move and Rotate also transform the stored segment lines, so those lines follow the
 * element.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Collections;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CySolid;
using Torvolio.CySolid.Collections;
using Torvolio.CyVisu.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyVisu.Public;
using Torvolio.CyVisu;
using Torvolio.CyCore.Grids;
using System.Runtime.InteropServices;
using Torvolio.CaltaRa.Elements.PathConstruction;
using Torvolio.CyCore.Measurement;
using Torvolio.CyCore.Graphics3D;

namespace Torvolio.CaltaRa.Elements
{
   /// <summary>
   /// solid based auss comstruction path 
   /// </summary>
   [Serializable]
   public class BaseSolidConstructionPath : AECElement, IHighlightSubNodeProvider, IMeasure3DProvider
   {
      protected ISceneNode highLightNode; // the on highlighted scene node, null, if none 
      /// <summary>
      /// Cleared in OnReconstructSolidGeometry once the rebuild ends, even when it throws.
      /// </summary>
      protected bool reconstructing;

      /// <summary>
      /// init constructor
      /// </summary>
      /// <param name="doc"></param>
      /// <param name="props"></param>
      public BaseSolidConstructionPath(Document doc, BasePropertiesCollList props)
       : base(doc)
      {
         // The element stores clones of the passed properties, not the caller's instances.
         foreach (BaseProperties  prop  in  props)
                     Properties.Add (prop.Clone() as BaseProperties);

                  // The material steps run in order: visu materials are cloned or instantiated,
                  // their indices are reset, and only then are they mapped into this element's
                  // visualizationMaterials.
                  PathConstructionProperties pcp = PathConstructionProps;

                  // reform visual material dependencies after cloning
                  pcp.Materials.CloneOrInstantiateVisuMaterials();
                  pcp.Materials.ResetVisuMaterialIndices();
                  pcp.Materials.UpdateVisuMaterials(visualizationMaterials);
      }
      /// <summary>
      /// copy constructor
      /// </summary>
      /// <param name="source"></param>
      public BaseSolidConstructionPath(AECElement source) : base(source) { }
      /// <summary>
      /// deserialization constructor
      /// </summary>
      /// <param name="info"></param>
      /// <param name="context"></param>
      public BaseSolidConstructionPath(SerializationInfo info, StreamingContext context) : base(info, context) { }

      public override object CloneUndo() { return new BaseSolidConstructionPath(this); }
      public override object Clone()
      {
         return new BaseSolidConstructionPath(this) { objectGuid = Guid.NewGuid() };
      }

      /// <summary>
      /// Drops the current visualization and solids, then rebuilds SegmentedPath with one segmented
      /// Poly3 per line of Path, split by SegmentLength.
      /// </summary>
      public override void ConstructSolidGeometry()
      {
         DisposeVisualizationObject(false);
         ClearSolidGeometry();
         solidFacePolys.Clear();
         PathConstructionProperties props = PathConstructionProps;
         props.SegmentedPath.Clear();
         foreach (Line3 line in props.Path)
            props.SegmentedPath.Add(ViewMap3D.CreateSegments(null, line, Document, props.SegmentLength, null, false, null , true, true, true));

         // for full dynamic rotation purpose during edit on face or direction
         if (props.CurrentSegment != null)
            props.SegmentedPath[props.CurrentSegment.PathIndex].RemoveDuplicates();

         // Passing true for changeSegments has no effect in the base ConstructSolids, which does
         // not read that parameter.
         ConstructSolids(props.SegmentedPath, true);
      }

      /// <summary>
      /// basic solid constructor part, allows, overriding for special cases
      /// </summary>
      protected virtual void ConstructSolids(Poly3List paths, bool changeSegments)
      {
         // Each edge gets a section plane through its two points and a point of its 0.2 parallel
         // taken at the same heights, so the plane follows the edge's slope.
         PathConstructionProperties props = PathConstructionProps;
         foreach (Poly3 path in paths)
         {
            BaseList<Plane> sectionPlanes = new BaseList<Plane>();
            for (int ii = 0; ii < path.Points.Count - 1; ii++)
            {
               Line3 l = new Line3(path.Points[ii], path.Points[ii + 1]);
               Line3 l2 = l.CreateParallel(0.2);
               l2.p1.z = l.p1.z;
               l2.p2.z = l.p2.z;
               sectionPlanes.Add(new Plane(l.p1, l.p2, l2.p2));
            }

            Poly3 path2 = new Poly3(path);
            BaseList<Plane> sectionPlanes2 = new BaseList<Plane>(sectionPlanes);

            // Scales the profile copy up by 0.1% (factor 1.001), so that the trailing sweep fully
            // covers the shared end.
            double minus = 0.001;
            Profile2 profile2 = new Profile2(props.Face);
            profile2.Scale(1+minus, 1+minus);
            Poly2 laid2 = new Poly2(profile2.GetPoly2());
            // Each pass sweeps the face along the remaining path, then drops the first point and
            // plane and sweeps the enlarged profile along what is left. The stored solid is the
            // first sweep minus the second. For four points, pass 0 keeps edge 0 and pass 1 keeps
            // edge 1. Solids therefore line up with edges in path order, which
            // GetVisualizationObject relies on.
            for( int ii = 0; ii < path.EdgeCount; ii++ )
            {
               Line3 minusAddLine = path.GetEdge(ii).CreateParallel3D(0.2);
               minusAddLine.Extend(0, 1);
               minusAddLine.Extend(minusAddLine.Length - 1, 0);
               Solid s2 = new Solid();
               s2.Sweep(props.Face.GetPoly2(), path2, sectionPlanes2, 0, 0, 0, 0);
               // Both sweeps are raised by half of (Height + 0.001).
               s2.Translate(0, 0, (minus + props.Height) / 2);

               path2.Points.RemoveAt(0);
               sectionPlanes2.RemoveAt(0);
               
               Solid s1 = new Solid();
               s1.Sweep(profile2.GetPoly2(), path2, sectionPlanes2, 0, 0, 0, 0);
               s1.Translate(0, 0, (minus + props.Height) / 2);

               SolidCollList ssss = new SolidCollList() { s1, s2 };

               Solid.Difference(s1, s2);

               Solid ss = Solid.Difference(s2, s1);

               solids.Add(ss);
            }
         }
      }

      /// <summary>
      /// Returns a copy of the line raised by Height + 0.1 + (p1.z - p2.z). For example, Height
      /// 0.5, p1.z 1.0 and p2.z 0.8 raise it by 0.8. The up flag only flips the sign of add.
      /// </summary>
      Line3 CreateProfileExtendLine(Line3 line, bool up, double add = 0)
      {
         if (up) add *= -1;
         Line3 profileExtendLine = new Line3(line);
         profileExtendLine.Translate(0, 0, PathConstructionProps.Height + 0.1 + line.p1.z - line.p2.z);
         Line3 line2 = line.CreateParallel(add + PathConstructionProps.Width / (up ? -2 : 2));
         line2.p1.z = line.p1.z;
         line2.p2.z = line.p2.z;
         return profileExtendLine;
      }


      public PathConstructionProperties PathConstructionProps
      {
         get { return Properties.GetTypedObject(typeof(PathConstructionProperties), true) as PathConstructionProperties; }
      }

      public override void GetObjectData(SerializationInfo info, StreamingContext context)
      {
         base.GetObjectData(info, context);         
      }

      /// <summary>
      /// Base handling runs first, and the geometry is then rebuilt.
      /// </summary>
      public override void OnReconstructSolidGeometry()
      {
         base.OnReconstructSolidGeometry();
         try
         {
            ConstructSolidGeometry();
         }
         finally
         {
            reconstructing = false;
         }
      }
      /// <summary>
      /// The material references are refreshed first, then the face is recreated, so the rebuilt
      /// solids use the new face and the new material indices.
      /// </summary>
      protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
      {
         base.OnAppliedData(eventArgs);

         // update visu materials references (with new indices from clone/new)
         PathConstructionProps.Materials.UpdateVisuMaterials(visualizationMaterials);

         PathConstructionProps.CreateFace(true);

         ConstructSolidGeometry();
      }
      /// <summary>
      /// Scale, Transform and AssignProperties are refused outright; other modifications are
      /// decided by the base class.
      /// </summary>
      public override bool IsMutableBy(Modifications modification)
      {
         switch (modification)
         {
            case Modifications.Scale:
            case Modifications.Transform:
            case Modifications.AssignProperties:
               return false;
         }

         return base.IsMutableBy(modification);
      }
      public override bool IsSelected
      {
         get
         {
            return base.IsSelected;
         }
         set
         {
            // Deselecting the element also clears its highlight.
            if (!value)
               IsHighlighted = false;

            base.IsSelected = value;
         }
      }
      /// <summary>
      /// scene node of highlighted line
      /// </summary>
      public virtual ISceneNode HighLightNode
      {
         get { return highLightNode; }
         // Replacing the node turns the old node's highlight off. The new node's Highlighted flag
         // is not set here.
         set
         {
            if (highLightNode != value)
            {
               if (highLightNode != null)
                  highLightNode.Highlighted = false;
            }

            highLightNode = value;
         }
      }
      public ISceneNode SelectedNode
      {
         get; set;
      }

      /// <summary>
      /// Any measure owned by this element is hidden first. The segment is found through the
      /// highlighted node's GUID, which GetVisualizationObject copied onto the segments. Turning
      /// the highlight off clears CurrentSegment.
      /// </summary>
      public void ChangeHighlightState(bool highlighted, ViewMap3D viewMap)
      {
         if (Measures.Measure3DObject != null && Measures.Measure3DObject.ParentProvider == this)
            Measures.Measure3DObject.HideMeasureObject();

         PathConstructionProperties props = PathConstructionProps;
         PathSegment segment = props.FindSegment(highLightNode.GUID);
         PathConstructionProps.CurrentSegment = highlighted ? segment : null;

         if (highlighted && segment != null)
         {
            // line parallel to last edge with height
            Line3 line3 = PathConstructionProps.SegmentedPath[props.CurrentSegment.PathIndex].GetEdge(props.CurrentSegment.Index);
            line3 =  CreateProfileExtendLine(line3, false, 0.2);

            // For flat segments, the measure line is levelled at its higher end. For example, with
            // p1.z 1.0 and p2.z 1.5, p1.z becomes 1.5 and the whole line moves up 0.5 to 2.0. When
            // p1 is the higher end, p1.z is simply set to p2.z.
            if (props.FlatSegmentWidth)
            {
               if (line3.p1.z < line3.p2.z)
               {
                  double ttt = line3.p2.z - line3.p1.z;
                  line3.p1.z = line3.p2.z;
                  line3.Translate(0, 0, ttt);
               }
               else line3.p1.z = line3.p2.z;
            }


            // A flat segment passes a vertical angle of 0.
            Measures.Measure3DObject?.Draw3DMeasureObject(line3, this, props.CurrentSegment.HoriAngle, props.FlatSegmentWidth ? 0 : props.CurrentSegment.VertAngle, viewMap);
         }
      }
      // dummy
      public void Draw3DMeasureObject(Line3 line, ISceneNode parentVisuObject, double horiAngle, double vertAngle)
      {

      }

      /// <summary>
      /// The group is built only when no visualization object is cached; later calls return the
      /// cached group.
      /// </summary>
      public override ISceneNode GetVisualizationObject()
      {
         if (visualizationObject == null)
         {
            IGroupNode group = SceneManager.CreateGroupNode();
            group.GUID = ObjectGuid;
            PathConstructionProperties pathProps = PathConstructionProps;
            for (int ii = 0; ii < solids.Count; ii++)
            {
               ISceneNode s_3 = solids[ii].VisualizationObject(VisualizationMaterials);
               // Each solid node's GUID goes to the segment at the same position, in path and edge
               // order.
               int segIndex = 0;
               foreach (var ss2 in pathProps.Segments)
               {
                  foreach (var ss in ss2)
                  {
                     if (segIndex++ == ii)
                        ss.Guid = s_3.GUID;
                  }
               }
               group.AddChild(s_3);
            }

            visualizationObject = group;

            group.Selectable = true;
            // LockDispose is set on the group after all solid nodes have been added.
            group.LockDispose = true;

         }
        
         return visualizationObject;
      }

      public Line3 MeasureLine
      {
         get 
         {
            PathConstructionProperties props = PathConstructionProps;
            // Gives the line of the segment currently being edited.
            return props?.CurrentSegment.SegmentLine;
         }
      }

      public virtual void OnMeasure3DClicked(MeasurePosition measurePos)
      {
         PathConstructionProperties props = PathConstructionProps;
         // The geometry is rebuilt, between removal from the view and reinsertion, only when
         // EditLength reports a change.
         if (props.EditLength(measurePos))
         {
            Document.ViewManRemove(this, true);
            ConstructSolidGeometry();
            Document.ViewManInsert(this, true);
         }
      }

      /// <summary>
      /// helper func for cut handling, returns polygon for intersecting solid and also the polygon used for geometry modification egg. end cut at pipes
      /// </summary>
      /// <param name="props"></param>
      /// <param name="centerLine"></param>
      /// <param name="nextSegLine"></param>
      /// <param name="endCutPoly"></param>
      /// <returns></returns>
      protected Poly3 GetCutInfoPoly(PathConstructionProperties props, Line3 centerLine, Line3 nextSegLine, out Poly3 endCutPoly)
      {
         endCutPoly = null;

         // This writes into the caller's nextSegLine, whereas centerLine is copied before its z is
         // changed.
         nextSegLine.p1.z = nextSegLine.p2.z; // for script generation
         Torvolio.CyMath.Geo2D.Line2 line2 = new Torvolio.CyMath.Geo2D.Line2(nextSegLine);
         Torvolio.CyMath.Geo2D.Line2 nextLineLeft = line2.CreateParallel(props.Width / 2);
         Torvolio.CyMath.Geo2D.Line2 nextLineRight = line2.CreateParallel(-props.Width / 2);

         Line3 centerLine3 = new Line3(centerLine);
         centerLine3.p1.z = centerLine3.p2.z - 0.5;
         Torvolio.CyMath.Geo2D.Line2 line = new Torvolio.CyMath.Geo2D.Line2(centerLine3);
         Torvolio.CyMath.Geo2D.Line2 orgLineLeft = line.CreateParallel(props.Width / 2);
         Torvolio.CyMath.Geo2D.Line2 orgLineRight = line.CreateParallel(-props.Width / 2);

         IntersectionResult ir1 = orgLineLeft.Intersection(nextLineLeft);
         IntersectionResult ir2 = orgLineRight.Intersection(nextLineRight);
         if (ir1.IsIntersecting && ir2.IsIntersecting)
         {
            endCutPoly = new Poly3();
            // The cut line joins the two corner intersections and is lengthened by 0.1 at each
            // end.
            Line3 cutLine = new Line3(new Vector3(ir1.Intersection2), new Vector3(ir2.Intersection2));
            cutLine.Extend(0.1, 0.1);
            Line3 holeLine = new Line3(cutLine);
            // endCutPoly spans from the cut line to a copy shifted 100 units along the center
            // line's direction.
            holeLine.Translate(100 * new Vector3(centerLine.GetDirection()));

            endCutPoly.Points.Add(new Vector3(cutLine.p1));
            endCutPoly.Points.Add(new Vector3(cutLine.p2));
            // This further extension comes after the endCutPoly points have been taken, so it
            // affects only the returned polygon.
            cutLine.Extend(2, 2);
            endCutPoly.Points.Add(holeLine.p2);
            endCutPoly.Points.Add(holeLine.p1);
            endCutPoly.Closed = true;
            endCutPoly.Winding = Util.WindingRule.Clockwise;

            Line3 hotLine = new Line3(cutLine);
            // The returned quad runs from the cut line to a copy moved 3 units against the next
            // segment's left-offset direction.
            hotLine.Translate(-3 * new Vector3(nextLineLeft.GetDirection()));

            return new Poly3() { Points = { cutLine.p1, cutLine.p2, hotLine.p2, hotLine.p1 }, Closed = true, Winding = Util.WindingRule.Clockwise };
         }
         return null;
      }

      public override void OnPastedObject(CopyObjectsEventArgs eventArgs)
      {
         // A pasted copy rebuilds its geometry from its own properties.
         ConstructSolidGeometry();
      }
      public override void Move(Vector3 translation, bool createUndoEntry)
      {
		 base.Move(translation, createUndoEntry);
         PathConstructionProperties props = Properties.GetTypedObject(typeof(PathConstructionProperties), true) as PathConstructionProperties;
		 if( props != null )
			foreach (BaseList<PathSegment> ll in props.Segments)
			   foreach (PathSegment ss in ll)
			   {
                  // Both segment lines are translated so that they stay in step with the moved
                  // element, which keeps measures and highlighting aligned.
                  ss.SegmentLine.Translate(translation);
                  ss.FlattenLine.Translate(translation);
               }
      }
      public override void Rotate(Vector3 center, Vector3 axis, double angle, bool createUndoEntry)
      {
         base.Rotate(center, axis, angle, createUndoEntry);
         PathConstructionProperties props = Properties.GetTypedObject(typeof(PathConstructionProperties), true) as PathConstructionProperties;
         if (props != null)
            foreach (BaseList<PathSegment> ll in props.Segments)
               foreach (PathSegment ss in ll )
               {
                  // The segment lines are rotated with the same center, axis and angle as the
                  // element.
                  ss.SegmentLine.Rotate(center, axis, angle);
                  ss.FlattenLine.Rotate(center, axis, angle);
               }
      }
   }

}
