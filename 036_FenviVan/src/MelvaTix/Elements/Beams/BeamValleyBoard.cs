/*
 * Builds a valley board, a beam laid along a roof valley edge, and produces its CNC beam node.
 * ComputePlacingParameter must run first: it stores the edge with its lower end first, plus the
 * crease matrices of the parent surface (arm) and the neighbour surface (arn). GetNcNode then
 * builds the node in one of two ways: a straight board through aro and arp when both surfaces are
 * planar, or a curved board through arr and ars when only the parent surface is curved.
 * CreateAndInsert drives this from a tool. It shows the properties dialog, records an undo entry
 * for the roof shape, attaches the node as a bough under the roof section, and rebuilds and
 * reinserts the roof shape. Only the edge and planeNormal are serialized or copied, so arm and arn
 * exist only on an instance that has had ComputePlacingParameter called.
 */
using Torvolio.CaltaRa.Elements;
using Torvolio.CyCore;
using Torvolio.CyCore.Tools;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.CAM;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using FenviVan.MelvaTix.IxreTia;
using FenviVan.MelvaTix;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.Tools;
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using System.Windows.Forms;

namespace FenviVan.MelvaTix.Elements.Beams
{
	[Serializable]
	public class BeamValleyBoard : AECNcNodeElement
	{
		/// <summary>
		/// Crease matrix of the edge's parent surface. It is null until ComputePlacingParameter
		/// sets it, and aro reads its origin and Z axis to build the parent-surface plane.
		/// </summary>
		private Torvolio.CyMath.Matrix34 arm = null;

		/// <summary>
		/// Crease matrix of the neighbour surface. aro and ars do all their local geometry in this
		/// frame, so it must be set by ComputePlacingParameter before they run.
		/// </summary>
		private Torvolio.CyMath.Matrix34 arn = null;

		/// <summary>
		/// Backing field for EdgeCoords. ComputePlacingParameter stores it so that p2 is never
		/// lower than p1.
		/// </summary>
		private Line3 arl = new Line3();

		/// <summary>
		/// Z axis of the neighbour crease matrix, transformed as a normal and not normalized.
		/// TransformCoordinates keeps it in step with the edge.
		/// </summary>
		public Vector3 planeNormal = new Vector3();

		public override Line3 EdgeCoords
		{
			get
			{
				return this.arl;
			}
			set
			{
				this.arl = value;
			}
		}

		public override eBeamDrawingType BeamDrawingType
		{
			get
			{
				return eBeamDrawingType.eBeamValleyBoard;
			}
		}

		/// <summary>
		/// The as-cast yields null if the stored object has another type; the dimension getters
		/// below would then throw.
		/// </summary>
		public BeamValleyBoardProperties BeamProperties
		{
			get
			{
				return this.objectProps.GetTypedObject(typeof(BeamValleyBoardProperties)) as BeamValleyBoardProperties;
			}
		}

		public override double CrossSectionHeight
		{
			get
			{
				return this.BeamProperties.Height;
			}
		}

		public override double CrossSectionWidth
		{
			get
			{
				return this.BeamProperties.Width;
			}
		}

		public override Transform3D TextureTransform
		{
			get
			{
				return this.BeamProperties.TextureTransform;
			}
		}

		/// <summary>
		/// Walks from the parent beam area to its surface, section and roof shape. If any link is
		/// missing, the shape stays null, and null compared with true gives true, so the board is
		/// excluded.
		/// </summary>
		public override bool Exclude
		{
            get
            {
                BaseRoofShape baseRoofShape = null;
                BaseBeamArea baseBeamArea = base.Parent as BaseBeamArea;
                if (baseBeamArea != null)
                {
                    BaseRoofSurface baseRoofSurface = baseBeamArea.Parent as BaseRoofSurface;
                    if (baseRoofSurface != null)
                    {
                        BaseRoofSection parentSectionElement = baseRoofSurface.ParentSectionElement;
                        if (parentSectionElement != null)
                        {
                            baseRoofShape = parentSectionElement.ParentRoofShape;
                        }
                    }
                }
                // Exclude if shape does not have FreeTimberWork enabled
                return baseRoofShape?.ShapeProps.IsFreeTimberWork != true;
            }
		}

		public BeamValleyBoard(Document doc, BeamValleyBoardProperties properties)  : base(doc, properties, true)
		{
		}

		/// <summary>
		/// Only the edge and normal are cloned; arm and arn stay null on the copy until
		/// ComputePlacingParameter is called on it.
		/// </summary>
		public BeamValleyBoard(BeamValleyBoard src) : base(src)
		{
			this.EdgeCoords = (src.EdgeCoords.Clone() as Line3);
			this.planeNormal = (src.planeNormal.Clone() as Vector3);
		}

		/// <summary>
		/// The keys "edge" and "planeNormal" must match the ones written by GetObjectData.
		/// </summary>
		public BeamValleyBoard(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			this.EdgeCoords = (info.GetValue("edge", typeof(Line3)) as Line3);
			this.planeNormal = (info.GetValue("planeNormal", typeof(Vector3)) as Vector3);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("edge", this.EdgeCoords);
			info.AddValue("planeNormal", this.planeNormal);
		}

		/// <summary>
		/// Clone gets a fresh guid because it is a new element; CloneUndo below keeps the guid so
		/// an undo snapshot refers to the same element.
		/// </summary>
		public override object Clone()
		{
			BeamValleyBoard beamValleyBoard = new BeamValleyBoard(this);
			beamValleyBoard.objectGuid = Guid.NewGuid();
			return beamValleyBoard;
		}

		public override object CloneUndo()
		{
			return new BeamValleyBoard(this);
		}

		public override string GetTypeName(Torvolio.CyGUI.Base.TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case Torvolio.CyGUI.Base.TypeNameCase.ePlural:
					return ResourceHelper.GetString("strBeamValleyBoards");
				default:
					return ResourceHelper.GetString("strBeamValleyBoard");
			}
		}

		/// <summary>
		/// Under a roof shape, except for a standalone new element, the board serves as its own
		/// undo, update and update-data delegate. Rebuilds go to the roof shape, and no
		/// transformed-tree delegate is set. Without a roof shape the base setup is used.
		/// </summary>
		public override void InitDelegates(TreeMutationReason reason)
		{
			BaseRoofShape baseRoofShape = base.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
			if (baseRoofShape != null)
			{
				if (reason == TreeMutationReason.eStandAloneNew)
				{
					base.InitDelegates(reason);
					return;
				}
				base.Tree.SetUndoEntryDelegate = this;
				base.Tree.SetUpdateDelegates = this;
                base.Tree.SetRebuildDelegates = baseRoofShape;
				base.Tree.SetTransformedTreeDelegate = null;
				base.Tree.SetGetUpdateDataDelegate = this;
			}
			else
			{
				base.InitDelegates(reason);
			}
		}

		/// <summary>
		/// Rebuild requests are redirected to the nearest BaseRoofShape ancestor, so the whole roof
		/// regenerates rather than this board alone.
		/// </summary>
		public override object GetRebuildElement(object sender, TreeMutationReason reason)
		{
			AECElement aECElement = base.FindParent(typeof(BaseRoofShape)) as AECElement;
			if (aECElement != null)
			{
				return aECElement;
			}
			return base.GetRebuildElement(sender, reason);
		}

		/// <summary>
		/// Computes the world placement matrix of a straight board in the neighbour crease frame.
		/// Output b is the parent-surface plane through arm's origin with arm's Z axis as normal.
		/// Output a is a reference point for the saw cut. Any exception is logged and null is
		/// returned, and the outputs may then still be null.
		/// </summary>
		internal Torvolio.CyMath.Matrix34 aro(out Vector3 a, out PlanePN b)
		{
            a = null;
            b = null;
            try
            {
                double edgeLength = this.BeamProperties.Height;
                double sectionWidth = this.BeamProperties.Width;
                double timberEdition = this.BeamProperties.EditionHeight;
                double fTranslateY = 0.0;
                double fTranslateZ = 0.0;
                double angle = Math.PI / 2.0;
                // Makes ce the lower end. For example, if p1 has z 3 and p2 has z 1, dir.z is -2,
                // so the ends swap and ce becomes p2.
                Vector3 ce = this.EdgeCoords.p1;
                Vector3 org = this.EdgeCoords.p2;
                Vector3 dir = org - ce;
                if (dir.z < 0.0)
                {
                    ce = this.EdgeCoords.p2;
                    org = this.EdgeCoords.p1;
                    dir = org - ce;
                }

                // Side test: the cross product of the edge direction and the neighbour normal. A
                // positive z flips the board: it is rotated by -90° instead of +90°, and
                // fTranslateZ becomes -Width.
                Vector3 vector = Vector3.CrossProduct(dir, this.arn.MultNormalNotNormalize(Torvolio.CyMath.Vector3.unitZ));
                if (vector.z > 0.0)
                {
                    fTranslateY = 0.0;
                    fTranslateZ = -sectionWidth;
                    angle = angle * -1.0;
                }

                double fLength = dir.Length;
                // invert maps world points into the neighbour frame. vector2 is the local lower
                // end, vector3 the local edge vector, and angle2 its direction in plan.
                Torvolio.CyMath.Matrix34 invert = Torvolio.CyMath.Matrix34.Invert(this.arn);
                Vector3 vector2 = invert.MultPoint(ce);
                Vector3 vector3 = invert.MultPoint(org) - vector2;
                double angle2 = Torvolio.CyMath.Util.Atan2(vector3.y, vector3.x);
                b = new PlanePN(this.arm.Origin, this.arm.MultNormalNotNormalize(new Vector3(0, 0, 1)));
                PlanePN planePN2 = b * invert;
                // Without CutAlong, the reference height is raised by the section width. For
                // example, EditionHeight 0.02 and Width 0.03 give 0.05.
                if (!this.BeamProperties.CutAlong)
                {
                    timberEdition += sectionWidth;
                }

                // A ray along local X at that height is cut with the parent plane to give vector4.
                // A ray from vector4 along the edge is then cut with the vertical plane through
                // the first ray's origin, normal to the edge's plan direction, giving vector5, the
                // plan start point of the board.
                RayXYZ rayXYZ = new RayXYZ(false, new Vector3(vector2.x, vector2.y, timberEdition), new Vector3(1.0, 0.0, 0.0));
                Vector3 vector4 = rayXYZ.InterSection(planePN2);
                Vector3 normal = Torvolio.CyMath.Vector3.Normalize(new Vector3(vector3.x, vector3.y, 0.0));
                PlanePN planePN3 = new PlanePN(new Vector3(rayXYZ.Org), normal);
                Vector3 vector5 = new RayXYZ(false, vector4, Torvolio.CyMath.Vector3.Normalize(vector3)).InterSection(planePN3);
                Vector3 point = new Vector3(vector2.x, vector2.y, 0.0);
                Torvolio.CyMath.Vector3.PiercingVertialWidthPlane(point + new Vector3(-vector3.y, vector3.x, 0.0), planePN2.Point, planePN2.Normal);
                // Factors, in order: rotation about X by ±90°, a zero Y shift, rotation about Z by
                // angle2, translation to vector5 in plan at height EditionHeight + Width +
                // fTranslateZ (which is just EditionHeight when flipped), then the neighbour
                // frame. This height uses the raw EditionHeight, not the CutAlong-adjusted value.
                Torvolio.CyMath.Matrix34 result = Torvolio.CyMath.Matrix34.RotationX(angle) * Torvolio.CyMath.Matrix34.Translation(0.0, fTranslateY, 0.0) * Torvolio.CyMath.Matrix34.RotationZ(Torvolio.CyMath.Util.Cos(-angle2), Torvolio.CyMath.Util.Sin(-angle2)) * Torvolio.CyMath.Matrix34.Translation(vector5.x, vector5.y, this.BeamProperties.EditionHeight + sectionWidth + fTranslateZ) * this.arn;
                // The reference point is the board origin when not flipped, and half a width along
                // local Y when flipped, since -fTranslateZ·0.5 = Width/2.
                a = result.MultPoint(new Torvolio.CyMath.Vector3(0.0, -fTranslateZ * 0.5, 0.0));
                return result;
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.eFatal);
                return null;
            }
		}

		/// <summary>
		/// Builds a straight board node in a fresh NcTree from aro's matrix, the edge length and
		/// the section. It copies the bough attributes and sets type code 10021. Only with CutAlong
		/// does it add the valley saw cut, using aro's point and parent plane. It returns null if
		/// aro fails.
		/// </summary>
		internal NcNode arp()
		{
            try
            {
                Vector3 refVector = null;
                PlanePN planePN = null;
                Torvolio.CyMath.Matrix34 matrix = this.aro(out refVector, out planePN);
                if (matrix != null)
                {
                    BeamValleyBoardProperties beamProperties = this.BeamProperties;
                    NcTree ncTree = new NcTree();
                    double length = this.EdgeCoords.Length;
                    NcNode ncNode = ncTree.Root.CreateBeamNode(true, beamProperties.Name, matrix, eAxisPosture.eUPosture, length, beamProperties.Width, beamProperties.Height, 0);
                    if (ncNode != null)
                    {
                        ncNode.Attributes.CopyValuesFrom(beamProperties.Bough.Attributes);
                        ncNode.Typ = 10021;
                        if (beamProperties.CutAlong)
                        {
                            CncSaws.CNC_PlaceSawValleyHipRidge(ncNode, refVector, planePN, null);
                        }
                    }
                    return ncNode;
                }
                return null;
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.eFatal);
                return null;
            }
		}

		/// <summary>
		/// True only for edge info with TypeID 8 or 9; null info gives false.
		/// </summary>
		private static bool arq(CyRoofEdgeInfo a)
		{
			return a != null && (a.TypeID == 8 || a.TypeID == 9);
		}

		/// <summary>
		/// Returns null when neither adjacent surface is curved. Otherwise it gathers the run of
		/// consecutive edges of b around edge a whose info passes arq, in edge order, then appends
		/// the last edge's end point. If a itself fails arq, nothing is gathered backward and the
		/// search continues from the next edge.
		/// </summary>
		internal static Vector3List arr(CyRoofEdge a, CyRoofSurface b)
		{
            try
            {
                if (!a.Info.ParentSurface.IsCurved && !a.Info.NeighbourSurface.IsCurved)
                {
                    return null;
                }

                Vector3List vector3List = new Vector3List();
                Vector3List edgeList = b.GetEdgeList(false);
                int index = edgeList.IndexOf(a);
                if (index < 0)
                {
                    throw new Exception("cant find edge index");
                }
                Vector3List vector3List2 = new Vector3List();
                int index2 = index;
                // Walks backward from a itself; index2 ends at the first edge of the run. Example:
                // six edges, a at 4, and arq false only for edge 1: this collects 4, 3, 2, and
                // index2 becomes 2.
                for (int i = index; i >= 0; i--)
                {
                    CyRoofEdge cyRoofEdge = edgeList[i] as CyRoofEdge;
                    if (!BeamValleyBoard.arq(cyRoofEdge.Info))
                    {
                        break;
                    }
                    vector3List2.Add(cyRoofEdge);
                    index2 = i;
                }
                for (int j = vector3List2.Count - 1; j >= 0; j--)
                {
                    vector3List.Add(vector3List2[j]);
                }
                int k;
                // Continues forward from the edge after a. In the same example it adds 5, then
                // reaches the end, so the next loop wraps to add 0 and stops at 1. The result is
                // 2, 3, 4, 5, 0 plus the end point of edge 0.
                for (k = index + 1; k < b.Points.Count; k++)
                {
                    CyRoofEdge cyRoofEdge2 = edgeList[k] as CyRoofEdge;
                    if (!BeamValleyBoard.arq(cyRoofEdge2.Info))
                    {
                        break;
                    }
                    vector3List.Add(cyRoofEdge2);
                }
                if (k >= b.Points.Count)
                {
                    k = 0;
                    while (k < index2)
                    {
                        CyRoofEdge cyRoofEdge3 = edgeList[k] as CyRoofEdge;
                        if (!BeamValleyBoard.arq(cyRoofEdge3.Info))
                        {
                            break;
                        }
                        vector3List.Add(cyRoofEdge3);
                        k++;
                    }
                }
                // If no edge was gathered, this index is -1; the exception is caught and null is
                // returned.
                CyRoofEdge cyRoofEdge4 = vector3List[vector3List.Count - 1] as CyRoofEdge;
                vector3List.Add(cyRoofEdge4.P2);
                return vector3List;
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.eFatal);
                return null;
            }
		}

		/// <summary>
		/// Builds a curved board. It retypes the chain's edges to 9 and uses the neighbour frame
		/// raised by EditionHeight. Each chain point is projected along the parent crease sweep
		/// vector onto that plane, displaced by Width. The beam follows the projected polyline,
		/// with its axis running from the first to the last projected point, flattened to z 0.
		/// </summary>
		private NcNode ars(CyRoofEdge a, CyRoofSurface b, CyRoofSurface c)
		{
            try
            {
                BeamValleyBoardProperties beamProperties = (this.BeamProperties);
                Vector3List vector3List = BeamValleyBoard.arr(a, b);
                CyRoofEdge cyRoofEdge = vector3List[0] as CyRoofEdge;
                foreach (Vector3 current in vector3List)
                {
                    CyRoofEdge cyRoofEdge2 = (CyRoofEdge)current;
                    if (cyRoofEdge2.Info.NeighbourSurface != null)
                    {
                        CyRoofSurface neighbourSurface = cyRoofEdge2.Info.NeighbourSurface;
                        break;
                    }
                }
                foreach (Vector3 current2 in vector3List)
                {
                    // Edges of type 8 in the chain become 9; this changes the roof edge data
                    // shared with the rest of the roof.
                    CyRoofEdge cyRoofEdge3 = (CyRoofEdge)current2;
                    if (BeamValleyBoard.arq(cyRoofEdge3.Info))
                    {
                        cyRoofEdge3.Info.TypeID = 9;
                    }
                }
                Torvolio.CyMath.Matrix34 matrix = Torvolio.CyMath.Matrix34.Translation(0.0, 0.0, beamProperties.EditionHeight) * this.arn;
                Torvolio.CyMath.Matrix34 matrix2 = Torvolio.CyMath.Matrix34.Invert(matrix);
                PlanePN planePN = new PlanePN(matrix.Origin, matrix.MultNormalNotNormalize(new Vector3(0, 0, 1)));
                new Vector2(beamProperties.Width, beamProperties.Height);
                Vector3 sweepVector = b.Crease.SweepVector;
                matrix2.MultNormalNotNormalize(sweepVector);
                RayXYZArray rayXYZArray = new RayXYZArray();
                foreach (Vector3 current3 in vector3List)
                {
                    rayXYZArray.Add(new RayXYZ(false, current3, sweepVector));
                }
                planePN.InParallelDisplace(beamProperties.Width);
                vector3List = new Vector3List();
                foreach (RayXYZ current4 in rayXYZArray.Rays)
                {
                    vector3List.Add(current4.InterSection(planePN));
                }
                Vector3 vector = matrix2.MultPoint(vector3List[0]);
                Vector3 vector2 = matrix2.MultPoint(vector3List[vector3List.Count - 1]);
                vector.z = (vector2.z = 0.0);
                matrix = Torvolio.CyMath.Matrix34.FromTwoPoints(vector, vector2) * matrix;
                Vector3 source = vector2 - vector;
                // A projected span under 0.1 units yields no node.
                if (source.Length < 0.1)
                {
                    return null;
                }
                vector = rayXYZArray.Item(0).Org;
                vector2 = rayXYZArray.Item(rayXYZArray.Count - 1).Org;
                // The tags link node, ray and edge: the node holds a ray between the first and
                // last unprojected chain points. That ray holds the first chain edge, and the ray
                // origin points back to the node.
                NcNode ncNode = new NcTree().Root.CreateBeamNode(true, ResourceHelper.GetString("strCurvedValleyBoard"), matrix, source.Length, vector3List, eAxisPosture.eBottomMiddle, beamProperties.Width, beamProperties.Height, 0);
                RayXYZ rayXYZ = new RayXYZ(true, vector, vector2);
                rayXYZ.Tag = (cyRoofEdge);
                ncNode.Tag = (rayXYZ);
                ncNode.Attributes.CopyValuesFrom(beamProperties.Bough.Attributes);
                ncNode.Typ = 10024;
                rayXYZ.Org.Tag = (ncNode);
                return ncNode;
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.eFatal);
                return null;
            }
		}

        /// <summary>
        /// Retorna una referencia al nodo CNC para este elemento
        /// </summary>
		public NcNode GetNcNode(CyRoofEdge edge)
		{
            try
            {
                var info      = edge.Info;
                if (!info.ParentSurface.IsCurved && !info.NeighbourSurface.IsCurved)
                {
                    if (this.ComputePlacingParameter(edge))
                    {
                        return this.arp();
                    }
                }
                else if (info.ParentSurface.IsCurved && !info.NeighbourSurface.IsCurved && this.ComputePlacingParameter(edge))
                {
                    return this.ars(edge, info.ParentSurface, null);
                }
                return null;
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.eFatal);
                return null;
            }
		}

		/// <summary>
		/// Without a roof shape ancestor this does nothing. Otherwise it removes the roof shape's
		/// tree, rebuilds its solid geometry and reinserts it into the given foil.
		/// </summary>
		public void DocumentInsert(Document doc, BFoil foil)
		{
            BaseRoofShape baseRoofShape = base.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
            if (baseRoofShape == null)
            {
                return;
            }
            bool disableAllViewMans = BatiUtils.GetDisableAllViewMans(doc);
            baseRoofShape.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
            baseRoofShape.ConstructSolidGeometryEx(true, true);
            baseRoofShape.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foil, true);
            // View managers are enabled again only when BatiUtils.GetDisableAllViewMans returned
            // true before the rebuild.
            if (disableAllViewMans)
            {
                doc.EnableAllViewMans(true);
            }
		}

		/// <summary>
		/// The edge object is its own start point, with P2 as its end. It returns false only when
		/// an exception is caught, for example when a surface or crease is missing.
		/// </summary>
		public bool ComputePlacingParameter(CyRoofEdge edge)
		{
            try
            {
                Vector3 p = new Vector3(edge);
                Vector3 p2 = new Vector3(edge.P2);
                RayXYZ rayXYZ = new RayXYZ(true, p, p2);
                if (rayXYZ.Dir.z > 0.0)
                {
                    this.EdgeCoords = (new Line3(rayXYZ.Org, rayXYZ.End));
                }
                else
                {
                    this.EdgeCoords = (new Line3(rayXYZ.End, rayXYZ.Org));
                }
                this.arm = edge.Info.ParentSurface.Crease.ComputeMatrix();
                this.arn = edge.Info.NeighbourSurface.Crease.ComputeMatrix();
                this.planeNormal = (this.arn.MultNormalNotNormalize(new Vector3(0, 0, 1)));
                return true;
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.eFatal);
                return false;
            }
		}

		/// <summary>
		/// Uses only the first edge of the list. It clones the properties, builds a board and
		/// computes its placement.
		/// </summary>
		public static void CreateAndInsert(ToolMulti3D theTool, BeamValleyBoardProperties properties, List<CyRoofEdge> edgeList)
		{
            try
            {
                Document document = theTool.Document;
                BFoil foilRef = theTool.FoilRef;
                string undoTextRef = theTool.UndoTextRef;
                BeamValleyBoardProperties beamValleyBoardProperties = properties.Clone() as BeamValleyBoardProperties;
                if (beamValleyBoardProperties == null)
                {
                    return;
                }
                beamValleyBoardProperties.Bough.Name = ResourceHelper.GetString("strValleyBoard");
                CyRoofEdge cyRoofEdge = edgeList[0];
                BaseRoofSurface baseRoofSurface = cyRoofEdge.Info.ParentSurface.Tag as BaseRoofSurface;
                baseRoofSurface.FindParent(typeof(BaseRoofShape));
                BeamValleyBoard beamValleyBoard = new BeamValleyBoard(document, beamValleyBoardProperties);
                if (beamValleyBoard != null)
                {
                    beamValleyBoard.ComputePlacingParameter(cyRoofEdge);
                }
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.eFatal);
            }
		}

		/// <summary>
		/// Clones the properties so the dialog edits a copy; the caller's properties are updated
		/// only after a successful insertion.
		/// </summary>
		public static void CreateAndInsert(ToolMulti3D theTool, BeamValleyBoardProperties properties, CyRoofEdge edge)
		{
            Document document = theTool.Document;
            bool disableAllViewMans = false;
            try
            {
                BFoil foilRef = theTool.FoilRef;
                string undoTextRef = theTool.UndoTextRef;
                BeamValleyBoardProperties beamValleyBoardProperties = properties.Clone() as BeamValleyBoardProperties;
                if (beamValleyBoardProperties == null)
                {
                    return;
                }
                CyRoofEdge cyRoofEdge = edge;
                // Only one beam may lie under an edge; if a pitch-faced edge is already found, the
                // user is told and nothing is inserted.
                if (RoofStaticalStructure.GetPitchFacedEdge(cyRoofEdge) != null)
                {
                    MessageBox.Show(ResourceHelper.GetString("strAlreadyBeamUnderEdge"), ResourceHelper.GetString("strInsertAngleValley"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }
                BaseRoofSurface baseRoofSurface = theTool.CurrRoofSurface.Tag as BaseRoofSurface;
                BaseRoofCrease baseRoofCrease = baseRoofSurface.FindParent(typeof(BaseRoofCrease)) as BaseRoofCrease;
                var creaseData = baseRoofCrease.CreaseProperties.Data;
                BaseRoofShape baseRoofShape = baseRoofCrease.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                if (baseRoofShape == null)
                {
                    return;
                }
                beamValleyBoardProperties.Bough.Name = ResourceHelper.GetString("strValleyBoard");
                BeamValleyBoard beamValleyBoard = new BeamValleyBoard(document, beamValleyBoardProperties);
                if (baseRoofShape != null)
                {
                    // The board takes its material from entry 7 of the roof properties' material
                    // list.
                    beamValleyBoard.CopyMaterialFrom((Torvolio.CaltaRa.Materials.AECMaterial)((AECProperties)baseRoofShape.RoofProps).Materials[7]);
                }
                if (beamValleyBoard != null && DialogResult.OK == beamValleyBoard.ShowDialog(Torvolio.CyCore.Application.MDIParent as System.Windows.Forms.IWin32Window))
                {
                    beamValleyBoard = new BeamValleyBoard(document, beamValleyBoardProperties);
                    NcNode ncNode = beamValleyBoard.GetNcNode(cyRoofEdge);
                    if (ncNode != null)
                    {
                        baseRoofShape = baseRoofCrease.FindParent(typeof(BaseRoofShape)) as BaseRoofShape;
                        // The roof shape is added to the undo entry before its tree is removed and
                        // changed.
                        TreeUndoEntry treeUndoEntry = new TreeUndoEntry(document, UndoManager.UndoType.eTransformed, undoTextRef);
                        treeUndoEntry.AddUndoElement(baseRoofShape);
                        treeUndoEntry.CloseEntry();
                        disableAllViewMans = BatiUtils.GetDisableAllViewMans(document);
                        baseRoofShape.RemoveTreeFromDocument(TreeArgs.defaultTreeArgs);
                        NcTree ncTree = new NcTree();
                        beamValleyBoard.Bough = ncTree.Root.InsertBough(ncNode);
                        // The bough is moved up by the roof shape's level Z.
                        beamValleyBoard.Bough.Movements.Add(new NcMovementTranslation(new Torvolio.CyMath.Vector3(0.0, 0.0, baseRoofShape.GetLevelZ())));
                        BaseRoofSection baseRoofSection = baseRoofCrease.FindParent(typeof(BaseRoofSection)) as BaseRoofSection;
                        baseRoofSection.AddChildElement(beamValleyBoard, false);
                        // The user's answer on timber details is passed to the solid geometry
                        // rebuild.
                        bool bOk = RoofUtils.AskTimberDetailsRestrict(baseRoofShape);
                        baseRoofShape.ConstructSolidGeometryEx(true, bOk, true);
                        baseRoofShape.InsertTreeToDocument(TreeArgs.defaultTreeArgs, foilRef, true);
                        // Writes the inserted board's properties back, so the next insertion
                        // starts from these values.
                        properties.CopyValuesFrom(beamValleyBoard.BeamProperties);
                    }
                }
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.eFatal);
            }
            finally
            {
                // This runs on both success and exception.
                if (disableAllViewMans)
                {
                    document.EnableAllViewMans(true);
                }
            }
		}

		/// <summary>
		/// Only the edge and normal follow the transform, and the normal is transformed as a
		/// normal. arm and arn are recomputed by ComputePlacingParameter rather than transformed.
		/// </summary>
		public override void TransformCoordinates(Torvolio.CyMath.Matrix4 relTrans)
		{
			base.TransformCoordinates(relTrans);
            try
            {
                this.arl.Transform(relTrans);
                this.planeNormal.TransformNormal(relTrans);
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.eFatal);
            }
		}

		/// <summary>
		/// On a rebuild event, the whole roof is replaced in the document when the board has a roof
		/// shape ancestor; otherwise only its own solid geometry is rebuilt. The base handler runs
		/// afterward in both cases.
		/// </summary>
		public override void UpdateModified(BaseObjectEventArgs eventArgs)
		{
            try
            {
                BaseRoofShape baseRoofShape = null;
                if (eventArgs.Description == BaseObjectEventDescription.eRebuild)
                {
                    baseRoofShape = (base.FindParent(typeof(BaseRoofShape)) as BaseRoofShape);
                    if (baseRoofShape != null)
                    {
                        baseRoofShape.ReplaceRoofInDocument(false, null);
                    }
                    else
                    {
                        this.ConstructSolidGeometry();
                    }
                }
                base.UpdateModified(eventArgs);
            }
            catch (Exception ex)
            {
                Torvolio.PrilaZo.Logging.Log(null, ex.StackTrace, LoggingType.eFatal);
            }
		}
	}
}
