/*
 * Creates hip, valley and valley-board beams along roof-surface edges and builds their NC
 * geometry. Construct_PrimaryRoofSide walks every roof surface and creates a beam for each
 * suitable edge that has no component yet, filtered by the optional ray arrays.
 * Construct_DormerRoofSide takes existing BeamAngleValley elements, matches each to a roof edge,
 * then assigns nodes, places edge cuts, lifts them to roof level and builds solids in separate
 * passes. CyRoofEdgeInfo.NcComponent is the shared marker: an edge that already holds a component
 * is skipped, so clearing it resets what gets built. The remaining helpers reuse or create trimmer
 * joints, make beam nodes, test rays against 2D polygons and copy trimmer sizes onto a node.
 */
using System;
using ab;
using FenviVan.MelvaTix.Elements.Beams;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.Elements.Roof;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;


namespace FenviVan.MelvaTix.IxreTia
{
    public partial class RoofStaticalStructure 
    {
		/// <summary>
		/// Four passes over the elements, each finishing for every element before the next starts:
		/// size and match to an edge, attach an NC node, place edge cuts, then transform and build
		/// the solid. Each of the last three passes advances the progress dialog once per matched
		/// element, so three matched elements add 9.
		/// </summary>
		private void Construct_DormerRoofSide(BaseObjectCollList aECElements, CyProgressDialog progressDialog, 
			BaseObjectCollList EaveElements, RayXYZArray RV_ERA, RayXYZArray RV_RV)
		{
			// FindRoofEdge fills this through its ref argument, and it is then passed to
			// RemoveEaveRafter so the matched eave ray leaves RV_ERA.
			RayXYZ ray = null;
			BaseObjectCollList partolist=new BaseObjectCollList();
			foreach (IBaseObject element in aECElements)
			{
				// A non-BeamAngleValley element throws here, and this method has no catch.
				BeamAngleValley aECElement = (BeamAngleValley)element;
				// The size follows the roof's hip/valley rafter setting, with y as height and x as
				// width, the same mapping CreateNcPanne uses.
				aECElement.BeamProperties.Height = roof.RoofProps.SizeHipValleyRafter.y;
				aECElement.BeamProperties.Width = roof.RoofProps.SizeHipValleyRafter.x;

					CyRoofEdge edge=this.FindRoofEdge(aECElement.EdgeCoords, RV_RV, null, ref ray);
					if (edge != null)
					{
						// The edge is parked on the first edge point so the second pass can
						// recover it before Tag is set.
						aECElement.EdgeCoords.p1.Tag = edge;

						partolist.Add(aECElement);

						if (EaveElements != null)
						{
							EaveElements.Add(aECElement);
						}
						// Removed rays no longer match in FindInRayXYZArray, so a later
						// Construct_PrimaryRoofSide given the same RV_ERA creates no second beam
						// on that edge or its neighbour.
						RemoveEaveRafter(RV_ERA, ray, edge);
					}
					else
					{
                        // Unmatched elements are flagged and kept out of partolist, so none of the
                        // later passes touches them.
                        aECElement.SetManuel(ComponentManuelFlags.geometrical);
					}
			}

			foreach (IBaseObject element in partolist)
			{
				BeamAngleValley aECElement = (BeamAngleValley)element;
				CyRoofEdge edge = aECElement.EdgeCoords.p1.Tag as CyRoofEdge;
                if (!aECElement.IsManuel(ComponentManuelFlags.geometrical))
				{
					// If no node comes back, Bough and Tag keep their earlier values and the edge
					// gets no component.
					NcNode ncNode = aECElement.GetNcNode(edge);
					if (ncNode != null)
					{
						aECElement.Bough = ncNode;
						aECElement.Tag = edge;
						edge.Info.NcComponent = ncNode;
					}
				}
				else
				{
					// Manual elements keep their own bough, which is registered on the edge so the
					// edge counts as served.
					aECElement.Tag = edge;
					edge.Info.NcComponent = aECElement.Bough;
				}
				if(progressDialog!=null)
					progressDialog.OverallValue++;
			}

			foreach (IBaseObject element in partolist)
			{
				BeamAngleValley aECElement = (BeamAngleValley)element;
				CyRoofEdge edge = aECElement.Tag as CyRoofEdge;
				// A non-manual element whose node lookup failed may carry no edge in Tag, so the
				// null check skips its cuts.
				if (edge != null && !aECElement.IsManuel(ComponentManuelFlags.geometrical))
				{
					PlaceEdgeCuts(edge, aECElement);
				}
				if(progressDialog!=null)
					progressDialog.OverallValue++;
			}
			foreach (IBaseObject element in partolist)
			{
				BeamAngleValley aECElement = (BeamAngleValley)element;
				if (!aECElement.IsManuel(ComponentManuelFlags.geometrical))
				{
					// The bough is lifted by composing its matrix with a Z translation of the roof
					// level. With a level of 3.0 it rises 3.0. Manual elements keep their
					// placement.
					aECElement.Bough.TransformCoordinates(true,((NcBaseObj)aECElement.Bough).Matrix
						*Matrix34.Translation(0.0,0.0,(double)roof.GetLevelZ()));
				}
				aECElement.ConstructSolidGeometry();
				if(progressDialog!=null)
					progressDialog.OverallValue++;
			}
		}

        /// <summary>
        /// With a null ERA this does nothing. Otherwise it drops the given ray and the first ray
        /// tagged with the edge's neighbour, so neither twin of a shared edge is built again.
        /// </summary>
        private static void RemoveEaveRafter(RayXYZArray ERA, RayXYZ ray, CyRoofEdge edge)
        {
            if (ERA != null)
            {
                ERA.Rays.Remove(ray);

                if (edge.Info.NeighbourEdge != null)
                {
                    RayXYZ oppRay = null;
                    foreach (RayXYZ item in ERA.Rays)
                    {
                        if (item.Tag == edge.Info.NeighbourEdge)
                        {
                            oppRay = item;
                            break;
                        }
                    }
                    if (oppRay != null)
                    {
                        ERA.Rays.Remove(oppRay);
                    }
                }
            }
        }

		/// <summary>
		/// Rebuilds the primary side with no filters, then builds the angle and valley beams with
		/// null arguments.
		/// </summary>
		internal void Construct_Curve_DormerRoofSide(CyProgressDialog progressDialog)
		{
			this.Construct_PrimaryRoofSide();
			this.BuildAngleAndValleyBeams(progressDialog, null, null, null);
		}

		/// <summary>
		/// With all three arguments null, every edge's component is cleared, every ray passes both
		/// filters and no created elements are collected.
		/// </summary>
		internal void Construct_PrimaryRoofSide()
		{
			this.Construct_PrimaryRoofSide(null, null, null);
		}

		/// <summary>
		/// A null array acts as "no filter" and matches every ray. Otherwise a ray matches when
		/// both origin and direction agree within 1e-05.
		/// </summary>
		private static bool FindInRayXYZArray(RayXYZ Ray, RayXYZArray Array)
		{
			if (Array == null)
			{
				return true;                
			}

			foreach (RayXYZ item in Array.Rays)
			{
				if (item.Org.NearEqual(Ray.Org, 1e-05)
					&& item.Dir.NearEqual(Ray.Dir, 1e-05))
				{
					return true;
				}
			}

			return false;
		}

        /// <summary>
        /// Matches the edge running from this corner point to the next one. Both the origin and the
        /// end must agree within 1e-05.
        /// </summary>
        private static bool FindInRayXYZArray(CyRoofEdge roofEdge, RayXYZArray Array)
        {
            if (Array == null)
            {
                return true;
            }

            foreach (RayXYZ item in Array.Rays)
            {
                if (item.Org.NearEqual(roofEdge, 1e-05) && item.End.NearEqual(roofEdge.NextEdge, 1e-05))
                {
                    return true;
                }
            }

            return false;
        }


        /// <summary>
        /// Three passes over the roof's surfaces: an optional reset of edge components, valley
        /// boards on curved surfaces, then beams on every surface. Any exception is logged and
        /// swallowed, so beams created before it stay in place.
        /// </summary>
        internal void Construct_PrimaryRoofSide(RayXYZArray RV_ERA, RayXYZArray RV_RV, 
			BaseObjectCollList EaveElements)
		{
			try
			{
                // Each property set comes from the registered defaults, or falls back to a freshly
                // constructed instance.
                BeamAngleProperties BAP = (BeamAngleProperties)Application.BaseProps.FindBaseProperties(typeof(BeamAngleValley), 0, typeof(BeamAngleProperties));
                if (BAP == null)
                {
                    BAP = new BeamAngleProperties(typeof(BeamAngleValley), true);
                }
                BeamValleyProperties BVP = (BeamValleyProperties)Application.BaseProps.FindBaseProperties(typeof(BeamAngleValley), 0, typeof(BeamValleyProperties));
                if (BVP == null)
                {
                    BVP = new BeamValleyProperties(typeof(BeamAngleValley), true);
                }
                BeamValleyBoardProperties BVBP = (BeamValleyBoardProperties)Application.BaseProps.FindBaseProperties(typeof(BeamValleyBoard), 0, typeof(BeamValleyBoardProperties));
                if (BVBP == null)
                {
                    BVBP = new BeamValleyBoardProperties(typeof(BeamValleyBoard), true);
                }
                BaseObjectCollList DRSList = this.roof.FindChildren(typeof(BaseRoofSurface), true);
				// The reset happens only when no eave filter is given. With a filter, edges that
				// already hold components keep them and are skipped below.
				if (RV_ERA == null)
				{
					foreach (IBaseObject element in DRSList)
					{
						BaseRoofSurface RoofSurface = (BaseRoofSurface)element;
						if (RoofSurface.RoofSurface != null)
						{
							foreach (RayXYZ ray in RoofSurface.RoofSurface.GetEdges(true).Rays)
							{
								CyRoofEdge edge2 = ray.Tag as CyRoofEdge;
								edge2.Info.NcComponent = null;
							}
						}
					}
				}
				foreach (IBaseObject element in DRSList)
				{
					BaseRoofSurface RoofSurface = (BaseRoofSurface)element;

					CyRoofSurface lidSurface = RoofSurface.RoofSurface as CyRoofSurface;
					if (lidSurface != null && lidSurface.IsCurved)
					{
						foreach (Vector3 vector3 in lidSurface.Points)
						{
							CyRoofEdge edge = (CyRoofEdge)vector3;

							CyRoofEdgeInfo info = edge.Info;
							// Only curved surfaces and only TypeID 9 edges without a component are
							// handled here, before the general pass.
							if (info != null && info.NcComponent == null && info.TypeID == 9)
							{
								if (FindInRayXYZArray(edge, RV_RV))
								{
									// Activating this edge and deactivating its neighbour stops
									// the switch in the last pass from acting on the twin edge.
									info.IsActive = true;
									if (info.NeighbourEdge != null)
									{
										info.NeighbourEdge.Info.IsActive = false;
									}
									AECElement element2 = CreateNcBeamValley(BVBP, RoofSurface, edge);
									if (EaveElements != null && element2 != null)
									{
										EaveElements.Add(element2);
									}
								}
							}
						}
					}
				}
				foreach (IBaseObject element in DRSList)
				{
					BaseRoofSurface RoofSurface = (BaseRoofSurface)element;

					if (RoofSurface.RoofSurface != null)
					{
						foreach (RayXYZ ray in RoofSurface.RoofSurface.GetEdges(true).Rays)
						{
							CyRoofEdge edge2 = ray.Tag as CyRoofEdge;
							CyRoofEdgeInfo info = edge2.Info;
							// Inactive edges and edges already served skip the switch.
							if (info.IsActive && info.NcComponent == null)
							{
								// TypeID 5 and 9 create nothing here, 6 and 7 get angle-rafter
								// properties, and 8 gets valley properties in CreateNcPanne.
								switch (info.TypeID)
								{
									case 5:
									case 9:
										{
											break;
										}
									case 6:
									case 7:
										{
											if (FindInRayXYZArray(ray, RV_ERA))
											{
												AECElement aECElement = this.CreateNcPanne(BAP, BVP, RoofSurface, edge2, info);
												if (EaveElements != null && aECElement != null)
												{
													EaveElements.Add(aECElement);
												}
											}
											break;
										}
									case 8:
										{
											// A TypeID 8 edge gets a beam only if neither
											// adjoining surface is curved.
											if (FindInRayXYZArray(ray, RV_ERA) && ((!info.ParentSurface.IsCurved) && (!info.NeighbourSurface.IsCurved)))
											{
												AECElement aECElement = this.CreateNcPanne(BAP, BVP, RoofSurface, edge2, info);
												if (EaveElements != null && aECElement != null)
												{
													EaveElements.Add(aECElement);
												}
											}
											break;
										}
								}
							}
							// This check runs even for inactive edges. Any TypeID 9 edge still
							// without a component that matches RV_RV gets a valley board here.
							if (info.NcComponent == null)
							{
								if (info.TypeID == 9 && FindInRayXYZArray(edge2, RV_RV))
								{
									AECElement aECElement = this.CreateNcBeamValley(BVBP, RoofSurface, edge2);
									if (EaveElements != null && aECElement != null)
									{
										EaveElements.Add(aECElement);
									}
								}
							}
						}
					}
				}
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc);
			}

		}

		/// <summary>
		/// Clones the defaults so the shared property objects stay unchanged, sizes and names the
		/// beam, and hangs the edge's node, lifted to roof level, in a new NC tree. The beam is
		/// added to its surface's roof section even when no node was produced.
		/// </summary>
		private BeamAngleValley CreateNcPanne(BeamAngleProperties BAP, BeamValleyProperties BVP, 
			BaseRoofSurface BRS, CyRoofEdge edge, CyRoofEdgeInfo Info)
		{
			BeamAngleValleyProperties BAVP = null;
			// Only TypeID 8 takes valley properties. Every other type gets angle properties, and
			// IsValley then chooses the name.
			if (Info.TypeID == 8)
			{
				BAVP = BVP.Clone() as BeamValleyProperties;
			}
			else
			{
				BAVP = BAP.Clone() as BeamAngleProperties;
			}
			BAVP.BotGroove = false;
			BAVP.GroundMove = true;
			BAVP.DeepMove = false;
			BAVP.Width = roof.RoofProps.SizeHipValleyRafter.x;
			BAVP.Height = roof.RoofProps.SizeHipValleyRafter.y;
			if (!BAVP.IsValley)
			{
				BAVP.Bough.Name = ResourceHelper.GetString("strAngleRafter");
			}
			else
			{
				BAVP.Bough.Name = ResourceHelper.GetString("strValleyRafter");
			}

			BeamAngleValley BeamObject = new BeamAngleValley(this.roof.Document,BAVP);

            if (this.roof != null)
            {
                BeamObject.CopyMaterialFrom((AECMaterial)this.roof.RoofProps.Materials[7]);
            }

			NcNode node = BeamObject.GetNcNode(edge);
			if (node != null)
			{
				NcTree tree = new NcTree();
				BeamObject.Bough = tree.Root.InsertBough(node);
				// Here the roof level is applied as a movement on the bough, whereas
				// Construct_DormerRoofSide transforms coordinates directly.
				BeamObject.Bough.Movements.Add(
					new NcMovementTranslation(new Vector3(0.0,0.0,(double)this.roof.GetLevelZ())));
			}
            (BRS.FindParent(typeof(BaseRoofSection)) as BaseRoofSection).AddChildElement(BeamObject, false);
			return BeamObject;
		}

		/// <summary>
		/// Builds a valley board on a cloned property set with material slot 7 and a lifted node.
		/// It stores the node on the edge and on every edge returned by BeamValleyBoard.arr, so
		/// later passes treat all of them as served.
		/// </summary>
		private BeamValleyBoard CreateNcBeamValley(BeamValleyBoardProperties Prop,
			BaseRoofSurface RoofSurface, CyRoofEdge edge)
		{
			BeamValleyBoardProperties VBP = Prop.Clone() as BeamValleyBoardProperties;
			BeamValleyBoard BeamObject = new BeamValleyBoard(roof.Document, VBP);

            if (this.roof != null)
            {
                BeamObject.CopyMaterialFrom((AECMaterial)this.roof.RoofProps.Materials[7]);
            }

			VBP.Bough.Name = ResourceHelper.GetString("strValleyBoard");
			NcNode NcNode = BeamObject.GetNcNode(edge);
			if (NcNode != null)
			{
				NcTree nctree = new NcTree();
				BeamObject.Bough = nctree.Root.InsertBough(NcNode);
                BeamObject.Bough.Movements.Add(
                    new NcMovementTranslation(new Vector3(0.0, 0.0, (double)roof.GetLevelZ())));
                Vector3List vectors = BeamValleyBoard.arr(edge, RoofSurface.RoofSurface);
				if (vectors != null)
				{
					for (int index = 0; index < vectors.Count; index++)
					{
						CyRoofEdge roofEdge = vectors[index] as CyRoofEdge;
						if (roofEdge != null)
						{
							roofEdge.Info.NcComponent = NcNode;
						}
					}
				}
				edge.Info.NcComponent = NcNode;
			}
            (RoofSurface.FindParent(typeof(BaseRoofSection)) as BaseRoofSection).AddChildElement(BeamObject, false);
			return BeamObject;
		}

        /// <summary>
        /// Each ray's TrimmerInfo either revives an existing trimmer, which gets a new reference, a
        /// new bough and a rebuilt solid, or yields a new trimmer added as a child of aECElement.
        /// </summary>
        internal static void CreateTrimmerBeam(AECElement aECElement, RayXYZArray RV_RVVTB, ref BaseObjectCollList TrimmerBeamList)
        {
            for (int index = 0; index < RV_RVVTB.Count; index++)
            {
                ab.TrimmerInfo joistEndData = RV_RVVTB.Item(index).Tag as ab.TrimmerInfo;
                if (joistEndData.existTrimmerEle != null)
                {
                    BeamTrimmerJoint beamTrimmerJoin = joistEndData.existTrimmerEle;
                    beamTrimmerJoin.AssignReferenceToReplacement(joistEndData.ParentAECElement);
                    NcTree ncTree = new NcTree();
                    beamTrimmerJoin.Bough = ncTree.Root.InsertBough(joistEndData.ncNode);
                    beamTrimmerJoin.ConstructSolidGeometry();
                    // Reused trimmers leave the list, so what remains in it afterwards is the
                    // trimmers that no ray claimed.
                    TrimmerBeamList.Remove(joistEndData.existTrimmerEle);
                }
                else
                {
                    BaseNcBeamProperties BNBP = new BaseNcBeamProperties(BeamTrimmerJoint.GetBaseCreationNcBeamProperties(aECElement, joistEndData.location), joistEndData.ncNode);
                    BeamTrimmerJoint BTJ = new BeamTrimmerJoint(aECElement.Document, BNBP);
                    BTJ.Document = aECElement.Document;
                    BTJ.ConstructSolidGeometry();
                    BTJ.AssignReferenceToReplacement(joistEndData.ParentAECElement);
                    aECElement.AddChildElement(BTJ, false);
                }
            }
        }

        /// <summary>
        /// Reuse is by position: with 3 rays and 2 boards, boards 0 and 1 are rebuilt and a third
        /// trimmer is created. Boards beyond the ray count are left untouched.
        /// </summary>
        internal static void CreateTrimmerBeam(AECElement aECElement, RayXYZArray Trimmed_Matched_ClippedRays, BaseObjectCollList trimmerBoardList)
        {
            for (int index = 0; index < Trimmed_Matched_ClippedRays.Count; index++)
            {
                ab.TrimmerInfo joistEndData = (Trimmed_Matched_ClippedRays.Item(index).Tag as ab.TrimmerInfo);
                if (index < trimmerBoardList.Count)
                {
                    BeamTrimmerJoint trimmer = trimmerBoardList[index] as BeamTrimmerJoint;
                    trimmer.AssignReferenceToReplacement(joistEndData.ParentAECElement);
                    NcTree ncTree = new NcTree();
                    trimmer.Bough = ncTree.Root.InsertBough(joistEndData.ncNode);
                    trimmer.ConstructSolidGeometry();
                }
                else
                {
                    BaseNcBeamProperties beamNodeProps = new BaseNcBeamProperties(BeamTrimmerJoint.GetBaseCreationNcBeamProperties(aECElement, joistEndData.location), joistEndData.ncNode);
                    BeamTrimmerJoint trimmer = new BeamTrimmerJoint(aECElement.Document, beamNodeProps);
                    trimmer.Document = aECElement.Document;
                    trimmer.ConstructSolidGeometry();
                    trimmer.AssignReferenceToReplacement(joistEndData.ParentAECElement);
                    aECElement.AddChildElement(trimmer, false);
                }
            }
        }

        /// <summary>
        /// Returns null for a missing ray or one whose direction is 0.1 long or shorter. With a
        /// direction length of 0.05, for example, no node is made.
        /// </summary>
        private NcNode MakeNcNode(string name, NcNode parentNode, RayXYZ ray, Vector2 size, int typ)
        {
            if (ray == null)
            {
                return null;
            }
            if (ray.Dir.Length <= 0.1)
            {
                return null;
            }
            NcNode node = parentNode.CreateBeamNode(false, name, ray, eAxisPosture.Vertical, size.x, size.y, this.roof.MatRafter);
            if (node != null)
            {
                node.Typ = typ;
                node.Tag = ray;
                // Node and ray are linked both ways, so either can be reached from the other.
                ray.Org.Tag = node;
                return node;
            }
            return null;
        }

		/// <summary>
		/// The ray is reduced to a 2D line between its end points. It counts as clipped if any
		/// polygon yields at least one clipped segment.
		/// </summary>
		private bool PolyLineClip(RayXYZ ray, Poly2List Curves)
		{
			Line2 line = new Line2(new Vector2(ray.Org), new Vector2(ray.End));
			foreach (Poly2 poly in Curves)
			{
				Line2List clippedLines = poly.CreateClippedLines(line, true);
				if (clippedLines != null && clippedLines.Count > 0)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// The ray survives only if every polygon contains at least one of its end points. An empty
		/// list returns the ray unchanged.
		/// </summary>
		private RayXYZ RayClip(RayXYZ ray, Poly2List Curves)
		{
			if (ray == null)
			{
				return null;
			}
			Vector2 Org = new Vector2(ray.Org);
			Vector2 End = new Vector2(ray.End);
			foreach (Poly2 poly in Curves)
			{
				if (!poly.IsPointInside(Org) && !poly.IsPointInside(End))
				{
					return null;
				}
			}
			return ray;
		}

        /// <summary>
        /// Finds the first trimmer referencing this element whose Position attribute equals the
        /// node's, copies its width and height into WY and HZ, and stops. Exceptions are discarded
        /// silently.
        /// </summary>
        private void ClipConcretePoly(AECElement roof,BaseObjectCollList concretePolygonList, NcNode startNode)
		{
            try
            {
                if (startNode == null)
                {
                    return;
                }
                foreach (IBaseObject baseObjOwn in concretePolygonList)
                {
                    BeamTrimmerJoint concretePolygon = (BeamTrimmerJoint)baseObjOwn;

                    bool flag = concretePolygon.HasReferenceToReplacement(roof);
                    if (flag)
                    {
                        NcAttribute attribute = concretePolygon.Bough.Attributes.Find("Position");
                        NcAttribute attribute2 = startNode.Attributes.Find("Position");
                        if (attribute != null && attribute2 != null && attribute.mVal == attribute2.mVal)
                        {
                            startNode.SetParaDouble("WY", concretePolygon.BeamProperties.Width);
                            startNode.SetParaDouble("HZ", concretePolygon.BeamProperties.Height);
                            return;
                        }
                    }
                }
            }
            catch
            {
            }
		}

	}
}
