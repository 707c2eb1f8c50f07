/*
 * Report data holding a collection of roof shapes, from which CreateRoofSurfaceList derives
 * cladding, living and outside surfaces for every roof and every dormer found under it.
 * GetRoofSurface returns the roof faces directly for cladding, and for the other two types sends
 * each face through CreateLivingAreaArea or CreateOuterSurfacesArea. Those methods flatten a face
 * to x and y, clip it against the storey or dormer outline with Poly2Clipper, raise the pieces
 * back onto the face plane, and clip the face's holes into each piece. The results go only to
 * RoofSurfaceListPreviewDlg when a preview is asked for. DrawIt and DrawElements fit 2D polygons
 * into a bitmap, and CopyValuesTo, Clone and AddDialogPages connect the object to the dialog and
 * export framework.
 */
namespace FenviVan.MelvaTix.IxreTia
{
	using System;
	using System.Collections;
	using System.Drawing;
	using System.Runtime.Serialization;
	using System.Windows.Forms;

	using Torvolio.CyCore;
	using Torvolio.CyCore.Collections;
	using Torvolio.CyCore.Export;
	using Torvolio.CyCore.Serialization;
	using Torvolio.CyGUI.Base;
	using Torvolio.CyMath;
	using Torvolio.CyMath.Collections;
	using Torvolio.CyMath.Geo2D;
	using Torvolio.CyMath.Geo3D;
	using Torvolio.CyRoof;
	using Torvolio.PrilaZo;
	using Torvolio.CaltaRa;
	using Torvolio.CaltaRa.Elements;
	using Torvolio.CaltaRa.Elements.Roof;

	using CyCore = Torvolio.CyCore;
	using CyMath = Torvolio.CyMath;

	using FenviVan.MelvaTix.Elements.Roof;
	using ResourceHelper = FenviVan.MelvaTix.ResourceHelper;

	/// <summary>
	/// The deserialization constructor reads nothing itself, so after it runs both collections hold
	/// the empty lists from their initializers unless base code fills them.
	/// </summary>
	[Serializable]
	public class RoofSurfaceListData : CyCore.Export.ReportData
	{
		private CyCore.Collections.BaseObjectCollList roofCollection = new CyCore.Collections.BaseObjectCollList();
		private CyCore.Collections.BaseObjectCollList storyCollection = new CyCore.Collections.BaseObjectCollList();
		
		public RoofSurfaceListData()
		{
		}

		/// <summary>
		/// The copy shares the source's roofCollection reference rather than copying it, and
		/// storyCollection stays a new empty list.
		/// </summary>
		public RoofSurfaceListData(RoofSurfaceListData source)
		{
			if (null==source)
				throw new BaseArgumentNullException("source", "Trying to initialize a 'TimberListData' object using a null reference.");

			this.roofCollection = source.roofCollection;
		}

		/// <summary>
		/// Deserializer.
		/// </summary>
		protected RoofSurfaceListData(SerializationInfo info, StreamingContext context): base(info, context)
		{	    	
		}

		/// <summary>
		/// Returns true once every roof has been processed, and false after logging when any step
		/// throws. The result list is local, so with preview set to false the surfaces are computed
		/// but used nowhere else.
		/// </summary>
		public bool CreateRoofSurfaceList(bool preview)
		{
			try
			{
				ArrayList storysWithRoofSurfaces = new ArrayList();

				// Roofs are numbered from 1 in collection order, giving localized names such as
				// "Roof 1" and "Roof 2"; the same name becomes each dormer's parentName.
				int roofNumer = 1;
				foreach (IBaseObject obj in this.roofCollection)
				{
					// Any entry that is not a BaseRoofShape throws InvalidCastException here,
					// which ends the whole run with false.
					FenviVan.MelvaTix.Elements.Roof.BaseRoofShape roofShape = (FenviVan.MelvaTix.Elements.Roof.BaseRoofShape)obj;
					

					// Roofs
					string roofName = ResourceHelper.GetString("strRoof") + " " + roofNumer.ToString();
					StoryWithRoofSurfaces roofs = new StoryWithRoofSurfaces(roofName, (string)roofShape.ParentStory.DialogTitle, false);

					// One storey outline is fetched per roof and reused for all three surface
					// types, and as the fallback outline for that roof's dormers.
					Poly2List outline = roofShape.ParentStory.GetOutlineContours();
					roofs.claddings = GetRoofSurface(roofShape, outline, eFinishRoofSurfaceTyp.claddingArea);
					roofs.livingAreas = GetRoofSurface(roofShape, outline, eFinishRoofSurfaceTyp.livingArea);
					roofs.outerAreas = GetRoofSurface(roofShape, outline, eFinishRoofSurfaceTyp.outsideArea);

					storysWithRoofSurfaces.Add(roofs);

					// Dormers 
					BaseObjectCollList dormerList = roofShape.FindChildren(typeof(FenviVan.MelvaTix.Elements.Roof.BaseDormerShape), true);
					// Dormer numbers restart at 1 for each roof, so roof 2's first dormer is again
					// "Dormer 1" and only parentName tells it apart.
					int dormerNumer = 1;
					foreach (IBaseObject obj2 in dormerList)
					{
						FenviVan.MelvaTix.Elements.Roof.BaseDormerShape dormerShape = (FenviVan.MelvaTix.Elements.Roof.BaseDormerShape)obj2;
						
						// Roofs
						StoryWithRoofSurfaces dormer = new StoryWithRoofSurfaces(ResourceHelper.GetString("strDormer") + " " + dormerNumer.ToString(), (string)dormerShape.ParentStory.DialogTitle, true);

						// A null base polygon leaves the storey outline in place for this dormer.
						CyMath.Collections.Poly2List dormerOutline = outline;
						// When the dormer yields a base polygon, it replaces the storey outline as
						// the clipping boundary for the dormer's surfaces.
						CyMath.Collections.Poly3List outlineDormer = dormerShape.GetBasePolygon(dormerShape.Roof, 0);
						if (null!=outlineDormer) // is it planar
						{
							CyMath.Collections.Poly2List outlineDormer2 = new CyMath.Collections.Poly2List();
							foreach (Poly3 p in outlineDormer)
								outlineDormer2.Add(new Poly2(p, CyMath.Util.AxisType.Z));
							dormerOutline = outlineDormer2;
						}

						dormer.claddings = GetRoofSurface(dormerShape, dormerOutline, eFinishRoofSurfaceTyp.claddingArea);
						dormer.livingAreas = GetRoofSurface(dormerShape, dormerOutline, eFinishRoofSurfaceTyp.livingArea);
						dormer.outerAreas = GetRoofSurface(dormerShape, dormerOutline, eFinishRoofSurfaceTyp.outsideArea);
						dormer.parentName = roofName;

						storysWithRoofSurfaces.Add(dormer);

						dormerNumer++;
					}

					roofNumer++;
				}

				// The using block disposes the dialog as soon as ShowDialog returns.
				if (preview)
				{
					using (RoofSurfaceListPreviewDlg dlg = new RoofSurfaceListPreviewDlg(storysWithRoofSurfaces))
						dlg.ShowDialog();				
				}

				return true;
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return false;
			}
		}


		/// <summary>
		/// Returns an empty list when both inputs are null, for any type other than outside and
		/// living, or when either input is empty. If only one input is null, the outside and living
		/// branches dereference it, and the exception is caught and the empty list returned.
		/// Outside areas clip with the NonZero operation and living areas with Intersection, both
		/// against the whole timbers list.
		/// </summary>
		internal Poly2List CreateTimberlessArea(eFinishRoofSurfaceTyp finishRoofSurfaceTyp, Poly2 poly2, Poly2List timbers)
		{

			Poly2List retVal = new Poly2List();
			if(null==poly2 && null==timbers)
				return retVal;

			try
			{
				if(finishRoofSurfaceTyp==eFinishRoofSurfaceTyp.outsideArea)
				{
					if(poly2.PointCount >0 && timbers.Count>0)
					{
						Poly2List temp = Poly2Clipper.Clip(Poly2Clipper.OperationType.ClipperOpNonZero, new Poly2Ex(poly2), timbers);
						if(null!=temp)
							retVal.AddRange(temp);
					}
  				}
				else if(finishRoofSurfaceTyp==eFinishRoofSurfaceTyp.livingArea)
				{
					if(poly2.PointCount >0 && timbers.Count>0)
					{
						Poly2List temp = Poly2Clipper.Clip(Poly2Clipper.OperationType.ClipperOpIntersection, new Poly2Ex(poly2), timbers);
						if(null!=temp)
							retVal.AddRange(temp);
					}
				}

				return retVal;
			}
			catch(Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
				return retVal;
			}
		}

		/// <summary>
		/// Returns the outside parts of one roof face as CyRoofSurface objects lying on the face
		/// plane, or null if anything throws. The plane runs through the crease matrix origin, with
		/// its normal being the matrix applied to the Z axis.
		/// </summary>
		internal CyMath.Collections.Poly3List CreateOuterSurfacesArea(CyMath.Collections.Poly2List poly2List, CyRoofSurface surface)
		{
			try
			{
				/// puo capitare che anche la superfice stessa permetta di avere piu aree esterne che non contigue, perciò si effettuera una operazione logicha su di un array e non su algistol di array
				CyMath.Collections.Poly3List surfaces = new CyMath.Collections.Poly3List();

				// Build Panel-Plane
				CyMath.Matrix34 matrix = surface.Crease.ComputeMatrix();


				// Normal from world matrix
				CyMath.PlanePN plane = new CyMath.PlanePN(matrix.Origin, matrix.MultNormalNotNormalize(new CyMath.Vector3(0, 0, 1)));
				// The face is flattened by dropping z, so clipping happens in plan view.
				Poly2 outPoly = ConvertPoly3ToPoly2(surface);
				Poly2List tempOuterArea = CreateTimberlessArea(eFinishRoofSurfaceTyp.outsideArea, outPoly, poly2List);
				foreach (Poly2 entryPoly2 in tempOuterArea)
				{
					CyRoofSurface outSurface = new CyRoofSurface();
					foreach (Vector2 position in entryPoly2.Points)
					{
						// Each clipped 2D point is lifted back onto the face plane, so the pieces
						// keep the face's slope.
						Vector3 point = Vector3.PiercingVertialWidthPlane(new Vector3(position), plane.Point, plane.Normal);
						outSurface.Points.Add(new CyRoofEdge(point.x, point.y, point.z, new CyRoofEdgeInfo(surface)));
					}

					//	Add holes
					if(null!=surface.Holes)
					{
						// Holes with fewer than three points are skipped, and a hole that is not a
						// CyRoofSurface throws on the cast and makes the method return null.
						CyMath.Collections.Poly2List condVersHolesList = new CyMath.Collections.Poly2List();
						foreach (Poly3 entryHole in surface.Holes)
						{
							Poly2 polyHole = ConvertPoly3ToPoly2((CyRoofSurface)entryHole);
							if(null!=polyHole && polyHole.Points.Count> 2)
								condVersHolesList.Add(polyHole);
						}

						// The index counts only the holes kept in condVersHolesList and goes up
						// even when clipping returns null. With holes A (two points), B and C, B
						// gets 0 and C gets 1.
						int condVersPoly2Index = 0;
						foreach (Poly2 condVersPoly2 in condVersHolesList)
						{
							// Only the part of a hole that lies inside this piece survives, and a
							// hole split by the piece's edge can yield several parts.
							Poly2List tempCAVersCondCavity = Poly2Clipper.Clip(Poly2Clipper.OperationType.ClipperOpIntersection, entryPoly2, condVersPoly2);

							if(null==tempCAVersCondCavity)
							{
								++condVersPoly2Index;
								continue;
							}
							// Each piece of one clipped hole becomes its own hole polygon.
							foreach(Poly2 poly in tempCAVersCondCavity)
							{
								CyRoofSurface outSurfaceHole = new CyRoofSurface();
								foreach (Vector2 position in poly.Points)
								{
									Vector3 point = Vector3.PiercingVertialWidthPlane(new Vector3(position), plane.Point, plane.Normal);
									outSurfaceHole.Points.Add(new CyRoofEdge(point.x, point.y, point.z, new CyRoofEdgeInfo(surface)));
								}

								// Hole parts with three or fewer points, or an area of 0.0001 or
								// less, are dropped as slivers.
								if(null!=outSurfaceHole && outSurfaceHole.PointCount > 2 && outSurfaceHole.Area>0.0001)
								{
									// The first vertex's Tag records which kept hole this part
									// came from.
									outSurfaceHole[0].Tag = condVersPoly2Index;
									outSurface.AddHole(outSurfaceHole);
								}
							}
							++condVersPoly2Index;
						}
					}
					// The same point-count and area limits decide whether the piece itself is
					// returned.
					if(null!=outSurface && outSurface.PointCount > 2 && outSurface.Area>0.0001)
						surfaces.Add(outSurface);
				}

				return surfaces;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// Same steps as CreateOuterSurfacesArea except that CreateTimberlessArea is called with
		/// livingArea, so it clips by intersection; a change to one method usually belongs in both.
		/// </summary>
		internal CyMath.Collections.Poly3List CreateLivingAreaArea(CyMath.Collections.Poly2List poly2List, CyRoofSurface surface)
		{
			try
			{
				/// puo capitare che anche la superfice stessa permetta di avere piu aree esterne che non contigue, perciò si effettuera una operazione logicha su di un array e non su algistol di array
				CyMath.Collections.Poly3List surfaces = new CyMath.Collections.Poly3List();

				// Build Panel-Plane
				CyMath.Matrix34 matrix = surface.Crease.ComputeMatrix();


				// Normal from world matrix
				CyMath.PlanePN plane = new CyMath.PlanePN(matrix.Origin, matrix.MultNormalNotNormalize(new CyMath.Vector3(0, 0, 1)));
				Poly2 outPoly = ConvertPoly3ToPoly2(surface);
				Poly2List tempLivingArea = CreateTimberlessArea(eFinishRoofSurfaceTyp.livingArea, outPoly, poly2List);
				foreach (Poly2 entryPoly2 in tempLivingArea)
				{
					CyRoofSurface outSurface = new CyRoofSurface();
					foreach (Vector2 position in entryPoly2.Points)
					{
						Vector3 point = Vector3.PiercingVertialWidthPlane(new Vector3(position), plane.Point, plane.Normal);
						outSurface.Points.Add(new CyRoofEdge(point.x, point.y, point.z, new CyRoofEdgeInfo(surface)));
					}

					//	Add holes
					if(null!=surface.Holes)
					{
						CyMath.Collections.Poly2List condVersHolesList = new CyMath.Collections.Poly2List();
						foreach (Poly3 entryHole in surface.Holes)
						{
							Poly2 polyHole = ConvertPoly3ToPoly2((CyRoofSurface)entryHole);
							if(null!=polyHole && polyHole.Points.Count> 2)
								condVersHolesList.Add(polyHole);
						}

						int condVersPoly2Index = 0;
						foreach (Poly2 condVersPoly2 in condVersHolesList)
						{
							Poly2List tempCAVersCondCavity = Poly2Clipper.Clip(Poly2Clipper.OperationType.ClipperOpIntersection, entryPoly2, condVersPoly2);

							if(null==tempCAVersCondCavity)
							{
								++condVersPoly2Index;
								continue;
							}
							foreach(Poly2 poly in tempCAVersCondCavity)
							{
								CyRoofSurface outSurfaceHole = new CyRoofSurface();
								foreach (Vector2 position in poly.Points)
								{
									Vector3 point = Vector3.PiercingVertialWidthPlane(new Vector3(position), plane.Point, plane.Normal);
									outSurfaceHole.Points.Add(new CyRoofEdge(point.x, point.y, point.z, new CyRoofEdgeInfo(surface)));
								}

								if(null!=outSurfaceHole && outSurfaceHole.PointCount > 2 && outSurfaceHole.Area>0.0001)
								{
									outSurfaceHole[0].Tag = condVersPoly2Index;
									outSurface.AddHole(outSurfaceHole);
								}
							}
							++condVersPoly2Index;
						}
					}
					if(null!=outSurface && outSurface.PointCount > 2 && outSurface.Area>0.0001)
						surfaces.Add(outSurface);
				}

				return surfaces;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// The list shape depends on the type. For cladding it holds one entry, the whole face
		/// list, while living and outside hold one Poly3List per face. A roof with 4 faces gives
		/// Count 1 for cladding and 4 for each of the other two. An unknown type or any exception
		/// returns null.
		/// </summary>
		private ArrayList GetRoofSurface(AECRoofElement element, CyMath.Collections.Poly2List outline, eFinishRoofSurfaceTyp type)
		{
			try
			{
				ArrayList returnList = new ArrayList();
				// The faces are cast to CyRoofSurface in the living and outside branches, so a
				// face of another type throws and makes the method return null.
				CyMath.Collections.Poly3List surfaces = element.GetRoofPolygons(element.Roof); // Panel Face

				switch(type)
				{
					case eFinishRoofSurfaceTyp.claddingArea:
					{
						returnList.Add(surfaces);
					}
					break;
					case eFinishRoofSurfaceTyp.livingArea:
					{
						foreach (CyMath.Geo3D.Poly3 poly3 in surfaces)
						{
							CyRoofSurface surface = (CyRoofSurface)poly3;
							CyMath.Collections.Poly3List livingArea = this.CreateLivingAreaArea(outline, surface);

							/// delete not more needed memberts
							DeleteInvalidEntries(livingArea);
							returnList.Add(livingArea);
						}
					}
					break;
					case eFinishRoofSurfaceTyp.outsideArea:
					{
						foreach (CyMath.Geo3D.Poly3 poly3 in surfaces)
						{
							CyRoofSurface surface = (CyRoofSurface)poly3;
							CyMath.Collections.Poly3List outArea = this.CreateOuterSurfacesArea(outline, surface);
							// A null result from CreateOuterSurfacesArea passes through
							// DeleteInvalidEntries unchanged and is added to the list as null.
							DeleteInvalidEntries(outArea);
							returnList.Add(outArea);
						}
					}
					break;
					default:
						return null;
				}

				return returnList;
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// Removes polygons with fewer than three points, collecting them first so the list is not
		/// changed while it is being enumerated; a null list is ignored.
		/// </summary>
		internal static void DeleteInvalidEntries(CyMath.Collections.Poly3List polyList)
		{
			if(null!=polyList)
			{
				CyMath.Collections.Poly3List tempDelete = new CyMath.Collections.Poly3List();

				foreach (Poly3 poly3 in polyList) 
					if(poly3.PointCount<3)
						tempDelete.Add(poly3);

				foreach (Poly3 toDel in tempDelete) 
					polyList.Remove(toDel);
			}
		}

		/// <summary>
		/// Keeps x and y and drops z, so (1, 2, 5) becomes (1, 2); point order and count are kept.
		/// </summary>
		internal static Poly2 ConvertPoly3ToPoly2(CyMath.Geo3D.Poly3 p)
		{
			Poly2 tempPoly2 = new Poly2();
			foreach (Vector3 vector3 in p.Points) 
				tempPoly2.Points.Add(new Vector2(vector3.x, vector3.y));
						
			return tempPoly2;
		}

		/// <summary>
		/// Draws the polygons centered in a sizeX by sizeY bitmap and returns it, or null if
		/// anything throws. The translate and scale steps are applied to the Clone results built
		/// here.
		/// </summary>
		public static Bitmap DrawIt(CyMath.Collections.Poly2List eles, Color clr, int sizeX, int sizeY)
		{
			try
			{
				// Drawing frame
				CyMath.Collections.Poly2List elements = new CyMath.Collections.Poly2List();
				foreach (CyMath.Geo2D.Poly2 entryPoly in eles) 
					elements.Add(entryPoly.Clone() as CyMath.Geo2D.Poly2);

				Bitmap image = new Bitmap(sizeX, sizeY);
				image.MakeTransparent(Color.White);
				Graphics g = Graphics.FromImage(image);
				g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

				CyMath.Geo2D.BBox2 containerBox = elements.GetBBox();
				CyMath.Vector2 containerCenter = containerBox.GetCenter();
				foreach (CyMath.Geo2D.Poly2 p in elements)
					p.Translate(-containerCenter.x, -containerCenter.y);	

				// The smaller of the two ratios is used so the whole box fits. For a 200×100 image
				// and a 10×10 box the ratios are 20 and 10, so the scale is 10 and the drawing
				// spans 100×100. A zero width or height gives an infinite ratio, so the other axis
				// decides.
				double tempParam1 = sizeX/containerBox.Width;
				double tempParam2 = sizeY/containerBox.Height;
				double scaleFactor = tempParam1;
				if(tempParam1 > tempParam2)
					scaleFactor = tempParam2;

				foreach (CyMath.Geo2D.Poly2 pol in elements)
					pol.Scale(scaleFactor, scaleFactor);

				double centerX = (double)sizeX/2.0;
				double centerY = (double)sizeY/2.0;
				foreach (CyMath.Geo2D.Poly2 p in elements)
					p.Translate(centerX, centerY);
			
				DrawElements(g, elements, clr);
				g.Dispose();
				// Rotate180FlipX is a vertical flip, so y values that grow upward in the model
				// also point up in the image.
				image.RotateFlip(RotateFlipType.Rotate180FlipX);
				return image;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
				return null;
			}
		}

		/// <summary>
		/// Vertices are truncated to int pixels, and each polygon needs at least two points because
		/// the second vertex is read. The fill comes from the first vertex's Tag: a Bitmap gives a
		/// texture, otherwise the Tag is used as a Color when alwaysThisColor is Transparent, else
		/// alwaysThisColor is used. Without a Tag the fill is alwaysThisColor, or white if that is
		/// empty. Any exception stops the drawing of the remaining polygons.
		/// </summary>
		public static void DrawElements(Graphics g, CyMath.Collections.Poly2List elements, Color alwaysThisColor)
		{
			try
			{
				foreach (CyMath.Geo2D.Poly2 element in elements)
				{
					Point[] ps = new Point[element.Points.Count];
					int count = 0;
					foreach (CyMath.Vector2 v in element.Points)
					{
						Point p = new Point((int)v.x, (int)v.y);
						ps[count] = p;
						count++;
					}

					if(null != element[0].Tag)
					{
						Bitmap tempBitMap = element[0].Tag as Bitmap;
						if(null!=tempBitMap)
						{
							using (Brush brush = new TextureBrush(tempBitMap)) g.FillPolygon(brush, ps);
						}
						else if(alwaysThisColor==Color.Transparent)
						{
							using (Brush brush = new SolidBrush((Color)element[0].Tag)) g.FillPolygon(brush, ps);	
						}
						else
						{
							using (Brush brush = new SolidBrush(alwaysThisColor)) g.FillPolygon(brush, ps);	
						}
					}
					else
					{
						if(!alwaysThisColor.IsEmpty)
						{
							using (Brush brush = new SolidBrush(alwaysThisColor)) g.FillPolygon(brush, ps);		
						}
						else
						{
							using (Brush brush = new SolidBrush(Color.White)) g.FillPolygon(brush, ps);		
						}
					}

					// The outline uses the second vertex's Tag when it holds a Color, otherwise
					// black.
					if(element[1].Tag is Color)
					{
						using (Pen pen = new Pen((Color)element[1].Tag)) g.DrawPolygon(pen, ps);
					}
					else
					{
						using (Pen pen = new Pen((Color)Color.Black)) g.DrawPolygon(pen, ps);
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.Error);
			}
		}

		public BaseObjectCollList RoofCollection
		{
			get  {return roofCollection;}
			set {roofCollection = value;}
		}

		public BaseObjectCollList StoryCollection
		{
			get  {return storyCollection;}
			set {storyCollection = value;}
		}

		/// <summary>
		/// Throws on null or on a destination of another type, and does nothing when copying onto
		/// itself. Only roofCollection is passed on, by reference, after the base values.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (null == destination)
				throw new BaseArgumentNullException("destination");

			if (destination == this)
				return;

			RoofSurfaceListData kdd = destination as RoofSurfaceListData;
			if (!(destination is RoofSurfaceListData))
				throw new BaseArgumentException("Parameter 'destination' is not of type 'TimberListData'.");

			base.CopyValuesTo(destination);
			kdd.roofCollection = this.roofCollection;
		}	
		
		/// <summary>
		/// Adds an export page and then a preview list page, both bound to this object, under
		/// ParentPageNode when one is set and otherwise at the container root. Returns false only
		/// for null args.
		/// </summary>
		public override bool AddDialogPages(CyDialogPageArgs args)
		{	
			if(null==args)
				return false;

			CyCore.Export.ReportDataPage aPage = new CyCore.Export.ReportDataPage();
			aPage.TreeImage = ResourceHelper.LoadBitmap("imgExport16.png", 16); 
			aPage.ListImage = ResourceHelper.LoadBitmap("imgExport32.png", 32); 
			aPage.SetDataReference(this);
			if(null!=args.ParentPageNode)
				args.ParentPageNode.PageNodes.Add(aPage);
			else
				args.PageContainer.PageNodes.Add(aPage);

			RoofSurfaceListPage page = new RoofSurfaceListPage();
			page.TreeImage = ResourceHelper.LoadBitmap("imgPreviewList16.png", 16); 
			page.ListImage = ResourceHelper.LoadBitmap("imgPreviewList32.png", 32); 
			page.Text = ResourceHelper.GetString("strPreviewList");
			page.SetDataReference(this);

			if(null!=args.ParentPageNode)
				args.ParentPageNode.PageNodes.Add(page);
			else
				args.PageContainer.PageNodes.Add(page);
			
			return true;
		}

		/// <summary>
		/// Clone.
		/// </summary>
		public override object Clone()
		{
			// Goes through the copy constructor, so the clone shares this object's roofCollection.
			return new RoofSurfaceListData(this);
		}
	}
}
