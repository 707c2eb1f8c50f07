/*
 * Splits each selected beam into pieces where it crosses other beams or 3D guide lines, and holds
 * the inputs and results of that step for a dialog and its 3D preview. SeperateBeams turns
 * selected beams and separating objects into rays. SeperateBeam then collects, sorts and merges
 * the crossing points along each beam axis into spans. CreateSeperatedBough turns each span into a
 * cloned node with saw cuts at both ends, using GetEndPlane so a crossing beam is cut at its faces
 * rather than its axis. Each kept piece is a clone of its beam carrying the new node, stored with
 * its source element in the results list.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;
using Torvolio.Preview;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyNcStruct.CAM;

namespace FenviVan.MelvaTix.Elements.Beams
{
    public class BeamSeperateProperties : AECProperties, ICyDialogPageProvider, ICyDialogPreviewProvider
    {
        private TorvolioPreview preview;
        /// <summary>
        /// Built on first use by CreatePreviewObject or UpdatePreviewObject and also stored as the
        /// preview's Tag.
        /// </summary>
        private BaseBeamSeperate previewObject;

        /// <summary>
        /// Beams to split. SeperateBeams casts every entry to AECNcNodeElement, and the cutting
        /// rays it builds are matched back to these entries by index.
        /// </summary>
        private BaseObjectCollList selectedObjects;
        
        /// <summary>
        /// Results of the last SeperateBeams run. Each run replaces this with a new list first, so
        /// earlier results are dropped even if the run then fails.
        /// </summary>
        private List<SeperatedNcBeam> seperatedBeams;
        
        /// <summary>
        /// Objects that cut: beams give their axis ray tagged with a page, 3D guides give a plain
        /// ray, and any other type is skipped.
        /// </summary>
        private BaseObjectCollList seperatingObjects;
        
        public BeamSeperateProperties()
            : base(typeof(BeamSeperateProperties), 0)
        {
        }
        
        public BeamSeperateProperties(Type baseObjTyp)
            : base(baseObjTyp, 0)
        {
        }
        
        /// <summary>
        /// Both collections are stored by reference, not copied.
        /// </summary>
        public BeamSeperateProperties(BaseObjectCollList selectedObjects, BaseObjectCollList seperatingObjects)
            : base(typeof(BeamSeperateProperties), 0)
        {
            this.selectedObjects = selectedObjects;
            this.seperatingObjects = seperatingObjects;
        }

        /// <summary>
        /// The selected collection is cloned but the separating collection is shared. The results
        /// list is not copied and stays null until SeperateBeams runs or ObjectsBuffer is set.
        /// </summary>
        public BeamSeperateProperties(BeamSeperateProperties source)
            : base(source)
        {
            if (source.selectedObjects != null)
                this.selectedObjects = source.selectedObjects.Clone() as BaseObjectCollList;
            if (source.seperatingObjects != null)
                this.seperatingObjects = source.seperatingObjects;
        }

        /// <summary>
        /// Only the base class reads the stream, so all fields of this class start out null.
        /// </summary>
        protected BeamSeperateProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Finds the cutting plane for one end of a span: the face of the crossing beam that lies
        /// toward the piece. Returns null when that end has no crossing beam, and the caller then
        /// cuts square to the span.
        /// </summary>
        private PlanePN GetEndPlane(bool isStart, NcPage page, CutSpan span)
        {
            try
            {
                // Local Z axis of the beam being cut, used to find which face of the crossing beam
                // points toward it.
                Vector3 vector3 = page.matrix.MultNormalNotNormalize(new Vector3(0.0, 0.0, 1.0));
                RayXYZ rayXyz = (RayXYZ)null;
                // crossRay is null for the points SeperateBeam adds at the beam's own start and
                // end.
                rayXyz = isStart ? span.sp1.crossRay : span.sp2.crossRay;
                if (rayXyz == null)
                    return (PlanePN)null;
                // Guide-line rays carry no NcPage tag, so they give no face plane.
                NcPage tag1 = rayXyz.Tag as NcPage;
                if (tag1 == null)
                    return (PlanePN)null;
                // Candidate reference pages on four sides of the crossing beam.
                NcPage[] ncPageArray = new NcPage[4]
                {
            new NcPage(tag1.Parent, eRefPageTyp.END),
            new NcPage(tag1.Parent, eRefPageTyp.RIGHT),
            new NcPage(tag1.Parent, eRefPageTyp.LEFT),
            new NcPage(tag1.Parent, eRefPageTyp.START)
                };
                // The page whose -Z axis best matches the cutting beam's +Z wins, since |1 - dot|
                // is 0 when the two point the same way.
                double bestDeviation = 1E+99;
                NcPage ncPage = (NcPage)null;
                for (int index = 0; index < 4; ++index)
                {
                    Vector3 vector = ncPageArray[index].matrix.MultNormalNotNormalize(new Vector3(0.0, 0.0, -1.0));
                    double deviation = Math.Abs(1.0 - Vector3.DotProduct(vector3, vector));
                    if (deviation < bestDeviation)
                    {
                        ncPage = ncPageArray[index];
                        bestDeviation = deviation;
                    }
                }
                // The two XZ planes at y = 0 and y = sizeY of the chosen page bound the crossing
                // beam on both sides of the cutting axis.
                PlanePN planeXz1 = ncPage.GetPlaneXZ(0.0);
                PlanePN planeXz2 = ncPage.GetPlaneXZ(ncPage.sizeY);
                RayXYZ pageRay = page.GetRay(0.0, 0.0);
                Vector3 p1 = pageRay.InterSection(planeXz1);
                Vector3 p2 = pageRay.InterSection(planeXz2);
                double lambdaPlumb1 = RayXYZ.GetLambdaPlumb(pageRay, p1);
                double lambdaPlumb2 = RayXYZ.GetLambdaPlumb(pageRay, p2);
                PlanePN planePn = (PlanePN)null;
                // A span's start takes the plane farther along the axis and its end the nearer
                // one, so the piece stops short of the crossing beam. With faces at 940 and 1060,
                // a start gets 1060 and an end gets 940.
                if (isStart)
                    planePn = lambdaPlumb1 > lambdaPlumb2 ? planeXz1 : planeXz2;
                else
                    planePn = lambdaPlumb1 < lambdaPlumb2 ? planeXz1 : planeXz2;
                return planePn;
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log((object)null, ex.StackTrace, LoggingType.Error);
                return (PlanePN)null;
            }
        }
        
        /// <summary>
        /// Builds the node for one span, or returns null when the span collapses. It trims the span
        /// to the crossing-beam faces from GetEndPlane, then clones the beam node and places a saw
        /// cut at each end.
        /// </summary>
        private NcNode CreateSeperatedBough(RayXYZ ray, CutSpan span)
        {
            try
            {
                PlanePN pp1 = this.GetEndPlane(true, ray.Tag as NcPage, span);
                PlanePN pp2 = this.GetEndPlane(false, ray.Tag as NcPage, span);
                // Defaults used when an end has no face plane: the axis start or end.
                Vector3 p1 = new Vector3(ray.Org);
                Vector3 p2 = new Vector3(ray.End);
                if (pp1 != null)
                    p1 = ray.InterSection(pp1);

                if (pp2 != null)
                    p2 = ray.InterSection(pp2);

                // Positions are measured along the span itself, from its first to its second cut
                // point.
                RayXYZ rayXyz = new RayXYZ(true, span.sp1.interPt, span.sp2.interPt);

                double startLambda = RayXYZ.GetLambdaPlumb(rayXyz, p1);
                double endLambda = RayXYZ.GetLambdaPlumb(rayXyz, p2);
                // The trimmed start lies past the trimmed end, as when two crossings are so close
                // that their faces overlap, so there is no piece.
                if (startLambda > endLambda)
                {
                    return (NcNode)null;
                }
                else
                {
                    // Pieces shorter than 0.01 along the span are dropped.
                    if (endLambda - startLambda < 0.01)
                    {
                        return (NcNode)null;
                    }
                    else
                    {
                        NcPage tag = ray.Tag as NcPage;
                        // The axis page's parent is the beam's own node; the clone keeps the
                        // original untouched.
                        NcNode ncNode = tag.Parent.Clone(null) as NcNode;
                        ncNode.ComputeMovementsAndParameter();
                        // Ends without a face plane, such as beam ends and guide-line crossings,
                        // are cut square to the span at its cut point.
                        if (pp1 == null)
                            pp1 = new PlanePN(rayXyz.Org, Vector3.Normalize(rayXyz.Dir));
                        if (pp2 == null)
                            pp2 = new PlanePN(rayXyz.End, Vector3.Normalize(rayXyz.Dir));
                        CncSaws.CNC_PlaceSaw(ncNode, ray.Org, pp1, (PlanePN)null, 0.0, false);
                        CncSaws.CNC_PlaceSaw(ncNode, ray.End, pp2, (PlanePN)null, 0.0, false);
                        return ncNode;
                    }
                }
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log((object)null, ex.StackTrace, LoggingType.Error);
                return (NcNode)null;
            }
        }

        /// <summary>
        /// Splits one beam along its axis ray at every separating ray that crosses it. Each
        /// resulting piece is added to seperatedBeams as a clone of the element.
        /// </summary>
        private void SeperateBeam(AECNcNodeElement element, RayXYZ ray, ArrayList seperatingRays)
        {
            try
            {
                double tolerance = 0.0001;
                NcPage tag = ray.Tag as NcPage;
                // Two lines offset by half of sizeY to either side of the axis, the beam's side
                // edges.
                RayXYZ ray1 = tag.GetRay(-0.5 * tag.sizeY, 0.0);
                RayXYZ ray2 = tag.GetRay(0.5 * tag.sizeY, 0.0);
                ArrayList cutPoints = new ArrayList();
                foreach (RayXYZ sectionTwoLines in seperatingRays)
                {
                    Vector3 vector3_1 = RayXYZ.InterSectionTwoLines(ray1, sectionTwoLines, 1E+99);
                    Vector3 vector3_2 = RayXYZ.InterSectionTwoLines(ray2, sectionTwoLines, 1E+99);
                    // A separating ray counts when at least one side edge gives an intersection;
                    // the cut point itself is then taken on the axis.
                    if (!(vector3_1 == (Vector3)null) || !(vector3_2 == (Vector3)null))
                    {
                        Vector3 interSection = RayXYZ.InterSectionTwoRays(ray, sectionTwoLines);

                        if (interSection != (Vector3)null)
                        {
                            double cutLambda = RayXYZ.GetLambdaPlumb(ray, interSection);
                            // cutLambda is the position along the axis and is the sort key below.
                            cutPoints.Add(new cutPlaneInfo(interSection, sectionTwoLines, cutLambda));
                        }
                    }
                }
                if (cutPoints.Count < 1)
                    return;
                int length = cutPoints.Count;
                // Shell sort by lambda with gaps halved each pass; for 5 points the gaps are 2 and
                // then 1.
                for (int count = length / 2; count > 0; count /= 2)
                {
                    for (int index1 = count; index1 < length; ++index1)
                    {
                        for (int index2 = index1 - count; index2 >= 0 && (((cutPlaneInfo)cutPoints[index2]).lambda > ((cutPlaneInfo)cutPoints[index2 + count]).lambda); index2 -= count)
                        {
                            cutPlaneInfo a1 = cutPoints[index2] as cutPlaneInfo;
                            cutPlaneInfo b1 = cutPoints[index2 + count] as cutPlaneInfo;
                            // Swaps by copying contents, so each list slot keeps the same object
                            // and only the data moves.
                            cutPlaneInfo temp = new cutPlaneInfo(a1);
                            a1.copyFrom(b1);
                            b1.copyFrom(temp);
                        }
                    }
                }
                // Cut points are kept in ascending lambda order. Each one is compared with the
                // previous kept point by the running index, and a point is added only if its lambda is
                // above that point's lambda plus 0.0001. Of two points closer than that, a crossing
                // beam's point replaces a guide line's, so the piece ends keep the beam's face cut.
                ArrayList mergedCutPoints = new ArrayList();
                mergedCutPoints.Add(cutPoints[0]);
                int index = 0;
                for (int count = 1; count < cutPoints.Count; ++count)
                {
                    cutPlaneInfo p1 = cutPoints[index] as cutPlaneInfo;
                    cutPlaneInfo p2 = cutPoints[count] as cutPlaneInfo;
                    if (p2.lambda > p1.lambda + 0.0001)
                    {
                        mergedCutPoints.Add(p2);
                        index = count;
                    }
                    else if (!(p1.crossRay.Tag is NcPage) && p2.crossRay.Tag is NcPage)
                    {
                        mergedCutPoints[mergedCutPoints.Count - 1] = p2;
                        index = count;
                    }
                }
                cutPoints.Clear();
                // Adds the beam start at lambda 0 unless the first cut already lies there within
                // tolerance.
                if (((cutPlaneInfo)mergedCutPoints[0]).lambda > tolerance)
                    cutPoints.Add(new cutPlaneInfo(ray.Org, (RayXYZ)null, 0.0));
                foreach (cutPlaneInfo point in mergedCutPoints)
                    cutPoints.Add(point);
                int lastIndex = cutPoints.Count - 1;
                // Adds the end point at lambda equal to the axis length unless the last cut
                // already lies at the end, within tolerance.
                if (((cutPlaneInfo)cutPoints[lastIndex]).lambda < ray.Dir.Length - tolerance)
                    cutPoints.Add(new cutPlaneInfo(ray.End, (RayXYZ)null, ray.Dir.Length));
                // Consecutive points form spans. On a 4000 axis with cuts at 1000 and 2500, the
                // points 0, 1000, 2500 and 4000 give three spans.
                ArrayList spans = new ArrayList();
                for (int index1 = 0; index1 < cutPoints.Count - 1; ++index1)
                    spans.Add(new CutSpan(cutPoints[index1] as cutPlaneInfo, cutPoints[index1 + 1] as cutPlaneInfo));
                foreach (CutSpan b1 in spans)
                {
                    NcNode Bough = this.CreateSeperatedBough(ray, b1);
                    if (Bough != null)
                    {
                        // Each piece is a full clone of the element with only its node replaced,
                        // and its solid is rebuilt from that node.
                        if (element.Clone() is AECNcNodeElement clone)
                        {
                            clone.NcBeamProperties.Bough = Bough;
                            clone.ConstructSolidGeometry();
                            this.seperatedBeams.Add(new SeperatedNcBeam((AECNcNodeElement)clone, element));
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log((object)null, ex.StackTrace, LoggingType.Error);
            }
        }

        
        /// <summary>
        /// Entry point that fills seperatedBeams. Any exception, such as a selected object that is
        /// not an AECNcNodeElement, is logged and ends the run with whatever pieces were added so
        /// far.
        /// </summary>
        public void SeperateBeams()
        {
            this.seperatedBeams = new List<SeperatedNcBeam>();
            try
            {
                ArrayList cuttingRays = new ArrayList();
                ArrayList seperatingRays = new ArrayList();
                foreach (IBaseObject obj in this.selectedObjects)
                {
                    // An UNKNOWN page gives the node's axis ray; the page is kept in Tag so later
                    // steps can reach the node and its size.
                    NcPage pg = new NcPage(((AECNcNodeElement)obj).Bough, eRefPageTyp.UNKNOWN);
                    RayXYZ rayXyz = pg.GetRay(0.0, 0.0);
                    rayXyz.Tag = pg;
                    cuttingRays.Add(rayXyz);
                }
                foreach (IBaseObject vbJ in this.seperatingObjects)
                {
                    BaseObject baseObject = (BaseObject)vbJ;
                    AECNcNodeElement aecNcNodeElement;
                    if ((aecNcNodeElement = baseObject as AECNcNodeElement) != null)
                    {
                        NcPage pg = new NcPage(aecNcNodeElement.Bough, eRefPageTyp.UNKNOWN);
                        RayXYZ rayXyz = pg.GetRay(0.0, 0.0);
                        rayXyz.Tag = pg;
                        seperatingRays.Add(rayXyz);
                    }
                    else
                    {
                        Torvolio.CyCore.Guides.BGuide3D bguide3D;
                        if ((bguide3D = baseObject as Torvolio.CyCore.Guides.BGuide3D) != null)
                        {
                            RayXYZ rayXyz = new RayXYZ(true, bguide3D.P1, bguide3D.P2);
                            // A bounded guide is extended by 1000 past each end so crossings just
                            // beyond its endpoints still count.
                            if (!bguide3D.Endless)
                            {
                                Vector3 vector1 = Vector3.Normalize(rayXyz.Dir);
                                Vector3 p1 = rayXyz.Org - vector1 * 1000.0;
                                Vector3 p2 = rayXyz.End + vector1 * 1000.0;
                                rayXyz = new RayXYZ(true, p1, p2);
                            }
                            seperatingRays.Add(rayXyz);
                        }
                    }
                }
                // cuttingRays was filled in the order of selectedObjects, so the same index pairs
                // a beam with its ray.
                for (int index = 0; index < cuttingRays.Count; ++index)
                    this.SeperateBeam((AECNcNodeElement)this.selectedObjects[index], (RayXYZ)cuttingRays[index], seperatingRays);
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log((object)null, ex.StackTrace, LoggingType.Error);
            }
        }
        
        /// <summary>
        /// Copies the results into a new list that holds the same entries, and shares the
        /// separating collection by reference.
        /// </summary>
        private static void CopyData(BeamSeperateProperties destination, BeamSeperateProperties source)
        {
            destination.seperatedBeams = new List<SeperatedNcBeam>((IEnumerable<SeperatedNcBeam>)source.seperatedBeams);
            destination.seperatingObjects = source.seperatingObjects;
        }

        /// <summary>
        /// Copies nothing when the target is this instance. Base values are copied before the
        /// fields of this class.
        /// </summary>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");
            if (destination == this)
                return;
            BeamSeperateProperties a = ((BeamSeperateProperties)destination);
            if (a == (BeamSeperateProperties)null)
                throw new BaseArgumentException("Parameter has not type 'RoofDraggingProperties'.", "destination");
            base.CopyValuesTo(destination);
            CopyData(a, this);
        }
        
        /// <summary>
        /// Mirror of CopyValuesTo: base values first, then this class's fields from the source.
        /// </summary>
        public override void CopyValuesFrom(CyDialogData source)
        {
            if (source == null)
                throw new BaseArgumentNullException("source");
            if (source == this)
                return;
            BeamSeperateProperties source1 = source as BeamSeperateProperties;
            if (source1 == (BeamSeperateProperties)null)
                throw new BaseArgumentException("Parameter has not type 'RoofDraggingProperties'.", "source");
            base.CopyValuesFrom(source);
            CopyData(this, source1);
        }

        /// <summary>
        /// Fires the adding and then the added event with the same arguments so listeners can add
        /// pages; this class adds none itself.
        /// </summary>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
            this.FireAddingDialogPages(e);
            this.FireAddedDialogPages(e);
            return true;
        }

        public TorvolioPreview Preview3D
        {
            get
            {
                return this.preview;
            }
            set
            {
                this.preview = value;
            }
        }
        
        public object PreviewObject
        {
            get
            {
                return (object)this.previewObject;
            }
        }

        /// <summary>
        /// Does nothing without a preview. Otherwise it creates the preview object once, then
        /// replaces the whole scene with a fresh visualization.
        /// </summary>
        public void CreatePreviewObject()
        {
            if (this.preview == null)
                return;
            if (this.previewObject == null)
            {
                this.previewObject = new BaseBeamSeperate(this);
                this.preview.Tag = (object)this.previewObject;
            }
            this.preview.Scene.ClearScene();
            this.preview.Scene.AddObject(this.previewObject.CreateVisualizationObject());
            this.preview.ShowAll();
        }

        /// <summary>
        /// Like CreatePreviewObject, but data is applied only to an existing preview object, since
        /// a new one is built from this instance. It uses Refresh instead of ShowAll.
        /// </summary>
        public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
        {
            try
            {
                if (this.preview == null)
                    return;
                if (this.previewObject == null)
                {
                    this.previewObject = new BaseBeamSeperate(this);
                    this.preview.Tag = (object)this.previewObject;
                }
                else
                    this.previewObject.ApplyDataToObject((CyDialogData)this, eventArgs);
                this.preview.Scene.ClearScene();
                this.preview.Scene.AddObject(this.previewObject.CreateVisualizationObject());
                this.preview.Refresh();
            }
            catch (Exception ex)
            {
                // Errors while updating the preview are swallowed, so a failed update leaves the
                // previous scene or an empty one.
                ex.ToString();
            }
        }

        /// <summary>
        /// Same as SeperateBeams.
        /// </summary>
        public void CutBeams() { this.SeperateBeams(); }

        private void OnSelectedObjectPicked(object sender, IObjectPickedEventArgs e) { }

        private void OnSeperatingObjectPicked(object sender, IObjectPickedEventArgs e) { }

        public BaseObjectCollList Objects
        {
            get { return this.selectedObjects; }
            set { this.selectedObjects = value; }
        }

        public List<SeperatedNcBeam> ObjectsBuffer
        {
            get { return this.seperatedBeams; }
            set { this.seperatedBeams = value; }
        }

        /// <summary>
        /// Builds a new collection of only the split pieces on every read, leaving out their source
        /// elements.
        /// </summary>
        public BaseObjectCollList ObjectsBufferColl
        {
            get 
            {
                BaseObjectCollList bufferColl = new BaseObjectCollList();
                foreach (SeperatedNcBeam o in this.seperatedBeams) bufferColl.Add(o.theNewElement);
                return bufferColl;
            }
        }

        public BaseObjectCollList SeperatingObjs
        {
            get { return this.seperatingObjects; }
            set { this.seperatingObjects = value; }
        }
        
        /// <summary>
        /// Goes through the copy constructor, so the clone shares the separating objects and has no
        /// results list.
        /// </summary>
        public override object Clone() { return (object)new BeamSeperateProperties(this); }
    }
}
