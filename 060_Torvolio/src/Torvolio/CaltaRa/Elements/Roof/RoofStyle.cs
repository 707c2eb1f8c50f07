/*
 * Keeps the settings of a roof style: a base polygon, one RoofSection per polygon edge, and a 3D
 * preview of a BaseRoof built from those settings. The base polygon is reduced and turned into
 * sections. Nearly opposite edges are then re-aligned so their reference edges run exactly
 * opposite, and neighbouring edge ends are snapped onto shared corners. Preview picks map a
 * clicked solid back to its section, select that section's dialog page and change the preview
 * material. Collar beam and purlin templates hold sizes and distances. TemplatePurlin also stores
 * its values as options in a config category, and the ridge variant derives a purlin axis from the
 * two roof planes that meet at an edge.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Diagnostics;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CyVisu.Public;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyNcStruct.Solids;
using Torvolio.CyRoof;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

// Preview:
using Torvolio.CyNcStruct.Lib3D;
using Torvolio.Preview;

namespace Torvolio.CaltaRa.Elements.Roof
{
	#region RoofSyleProperties

	/// <summary>
	/// Dialog data for a roof style; basePolygon and the inherited RoofSections must stay in step,
	/// which CreateRoofSectionsOnBase and OnDeserialization take care of.
	/// </summary>
	[Serializable]
	public class RoofStyleProperties : RoofStyleBaseProperties, ICyDialogPageProvider, ICyDialogPreviewProvider
	{ 
		private Poly3 basePolygon;

		/// <summary>
		/// Builds neither a polygon nor any sections, so basePolygon stays null until values are
		/// copied in or set another way.
		/// </summary>
		public RoofStyleProperties(System.Type baseType) : base(baseType, (int)eDialogCheckFlags.eEmpty)
		{
			this.preferedPageDialog = PageDialogType.eNavigationPane;
		}

		/// <summary>
		/// Default style on a 10 by 8 rectangle centred on the origin at z = 0, which yields four
		/// roof sections.
		/// </summary>
		public RoofStyleProperties() : base(typeof(BaseRoof), (int)eDialogCheckFlags.eEmpty)
		{
			Poly3 rect = new Poly3();
			rect.Closed = true;  
			rect.Points.Add(new Vector3(-5, -4,  0));
			rect.Points.Add(new Vector3( 5, -4,  0));
			rect.Points.Add(new Vector3( 5,  4,  0));
			rect.Points.Add(new Vector3(-5,  4,  0));

			CreateRoofSectionsOnBase(rect);
			this.preferedPageDialog = PageDialogType.eNavigationPane;
		}

		/// <summary>
		/// Source values are copied first and the sections are rebuilt afterwards, so the new
		/// polygon and its sections replace whatever the copy brought along.
		/// </summary>
		public RoofStyleProperties(Poly3 newPolygon, RoofStyleProperties source) : base(typeof(BaseRoof), (int)eDialogCheckFlags.eEmpty)
		{
			CopyValuesFrom(source);

			CreateRoofSectionsOnBase(newPolygon);
			this.preferedPageDialog = PageDialogType.eNavigationPane;
		}

		/// <summary>
		/// The base copy constructor runs first; CopyValuesFrom then adds a cloned base polygon.
		/// </summary>
		public RoofStyleProperties(RoofStyleProperties source) : base(source)
		{
			CopyValuesFrom(source);
		}

		/// <summary>
		/// Only the polygon is read here; the sections are re-justified later in OnDeserialization.
		/// </summary>
		public RoofStyleProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			basePolygon = (Poly3)info.GetValue("BasePolygon", typeof(Poly3));
		}

		// Inherited methods

		public override void CopyValuesTo(CyDialogData destination)
		{
			// A null destination throws, copying onto itself is a no-op, and any other dialog data
			// type returns early without the base values being copied either.
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			if (destination == this)
			{
				return;
			}

			RoofStyleProperties roofProperties = destination as RoofStyleProperties;

			if (roofProperties == null)
			{
				return;
			}

			// Copies into the destination's existing polygon; a destination without a polygon yet
			// gets a new one.
			if (basePolygon != null)
			{
				if (roofProperties.basePolygon == null)
					roofProperties.basePolygon = new Poly3();
				basePolygon.CopyValuesTo(roofProperties.basePolygon);
			}            

			// The polygon is copied before the base values.
			base.CopyValuesTo(destination);
		}

		/// <summary>
		/// Mirrors CopyValuesTo: the polygon is cloned, not shared, and a source without a polygon
		/// leaves this object's polygon untouched.
		/// </summary>
		public override void CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

			if (source == this)
			{
				return;
			}

			RoofStyleProperties roofProperties = source as RoofStyleProperties;

			if (roofProperties == null)
			{
				return;
			}
			
			if (roofProperties.basePolygon != null)
			{
				basePolygon = (Poly3)roofProperties.basePolygon.Clone();
			}

			base.CopyValuesFrom(source);
		}

		#region ICyDialogPageProvider Members

		/// <summary>
		/// Lets event subscribers add the pages; always reports success.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
			base.FireAddingDialogPages(e);

			return true;
		}

		#endregion

		#region ICyDialogPreviewProvider Members

		/// <summary>
		/// Does nothing without a preview control; the roof element is built and rebuilt only once,
		/// later calls just redraw the scene from it.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (Preview3D != null)
			{
				if (PreviewObject == null)
				{
					PreviewObject = new BaseRoof(this, true);
					((AECRoofElement)PreviewObject).Rebuild();

					// The preview's Tag has to hold the roof element, because
					// Preview3D_ObjectPicked only reacts when preview.Tag is an AECRoofElement.
					Preview3D.Tag = PreviewObject;
				}

				Preview3D.Scene.ClearScene();
				Preview3D.Scene.AddObject(((AECRoofElement)PreviewObject).CreateVisualizationObject());
				Preview3D.ShowAll();
			}
		}

		/// <summary>
		/// Unlike CreatePreviewObject, a freshly made element is not rebuilt here; an existing one
		/// gets the changed data through ApplyDataToObject before the scene is rebuilt.
		/// </summary>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (Preview3D != null)
			{
				if (PreviewObject == null)
				{
					PreviewObject = new BaseRoof(this, true);
					Preview3D.Tag = PreviewObject;
				}
				else
				{
					((AECRoofElement)PreviewObject).ApplyDataToObject(this, eventArgs);
				}

				Preview3D.Scene.ClearScene();
				Preview3D.Scene.AddObject(((AECRoofElement)PreviewObject).CreateVisualizationObject());

				Preview3D.Refresh();
			}
		}

		#endregion

		/// <summary>
		/// The key "BasePolygon" must match the one read in the serialization constructor.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("BasePolygon", basePolygon);
		}

		/// <summary>
		/// Deserialized sections are re-aligned the same way as newly created ones.
		/// </summary>
		public override void OnDeserialization (object sender)
		{
			JustifyRoofSections ();
		}

		public override object Clone ()
		{
			RoofStyleProperties clone = new RoofStyleProperties (this);
			return clone;
		}

		/// <summary>
		/// Anything that is not an AECRoofElement is stored as null.
		/// </summary>
		public object PreviewObject
		{
			get
			{
				return _roofElem;
			}
			set
			{
				_roofElem = value as AECRoofElement;
			}
		}

		public Poly3 BasePolygon
		{
			get
			{
				return basePolygon;
			}
		}

		/// <summary>
		/// Walks from the picked scene node to its RoofSection through node tag, solid tag and
		/// section; if any link is missing the pick is ignored, and exceptions are logged, not
		/// thrown.
		/// </summary>
		internal override void Preview3D_ObjectPicked(object sender, Torvolio.Preview.IObjectPickedEventArgs e)
		{
			try
			{
				TorvolioPreview preview = sender as TorvolioPreview;
				if (preview == null)
				{
					return;
				}

				if (e == null || e.SubNode == null)
				{
					return;
				}

				object subObject = e.SubNode.Tag;
				// A node without its own tag falls back to its parent's tag.
				if (subObject == null && e.SubNode.Parent != null)
				{
					subObject = e.SubNode.Parent.Tag;
				}

				if (subObject != null)
				{
					AECRoofElement aecRoofSelectElement = preview.Tag as AECRoofElement;

					if (aecRoofSelectElement != null)
					{
						SolidObj solid = subObject as SolidObj;
						if (solid != null)
						{
							RoofSection section = solid.Tag as RoofSection;
							if (section != null)
							{
								// The section's position in RoofSections also serves as the
								// material index for PreviewSetCurrentMaterial.
								int sectionIndex = RoofSections.IndexOf(section);
								if (sectionIndex >= 0)
								{
									// Sections without a dialog page still get the material
									// change, just no page selection.
									if (RoofSections[sectionIndex].DialogPage != null)
									{
										RoofSections[sectionIndex].DialogPage.PageNode.DialogPageContainer.SelectedPageNode = RoofSections[sectionIndex].DialogPage.PageNode;
									}

									// Change material at BaseRoof:
									aecRoofSelectElement.PreviewSetCurrentMaterial(sectionIndex);
									Preview3D.Redraw();
								}
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(this, ex);
			}
		}

		/// <summary>
		/// Looks only at direct children of parentNode; nodes that are not roof-section solids keep
		/// their transparency.
		/// </summary>
		public virtual void SetRoofSectionTransparent(ISceneNode parentNode, RoofSection clickedSection)
		{
			for (int childIndex = 0; childIndex < parentNode.ChildCount; childIndex++)
			{
				// Raufgehen in lower-level (nur Dach-Abschnitte):
				ISceneNode childNode = parentNode.GetChild(childIndex);
				SolidObj childSolid = childNode.Tag as SolidObj;
				if (childSolid != null)
				{
					RoofSection childSection = childSolid.Tag as RoofSection;
					if (childSection != null)
					{
						// Matching uses Equals, so the clicked section becomes transparent and
						// every other section node is made opaque again.
						if (childSection.Equals(clickedSection))
						{
							// Gefundenen Dach-Abschnitt durchsichtig machen:
							childNode.Transparent = true;
						}
						else
						{
							childNode.Transparent = false;
						}
					}
				}
			}
		}

		/// <summary>
		/// Groups sections whose reference edges run nearly opposite, keeps the longest edge of
		/// each group as the reference, and rotates every other edge in the group about its
		/// midpoint so it runs exactly opposite to that reference. Edge ends that lay within 0.005
		/// of a neighbour's end are then re-intersected with it. Neighbours are found by cyclic
		/// index, so this relies on RoofSections being in polygon order. Any exception is logged
		/// and leaves the sections as far as they were changed.
		/// </summary>
		protected void JustifyRoofSections()
		{
			try
			{
				List<Vector3> sectionDirections = new List<Vector3>();
				bool[] sectionEqual = new bool[RoofSections.Count];

				int valueX = 0; 
				foreach (RoofSection section in RoofSections)
				{
					sectionDirections.Add(Vector3.Normalize(section.ReferenceEdge.p2 - section.ReferenceEdge.p1));
					sectionEqual[valueX] = false;
					valueX++;
				}

				// Edgeref (allowing 0.01 degree deviation):
				double dotRef = 1 - Util.Cos(0.01 * Util.PI / 180);
				// Maximum distance between an edge end and its neighbour's end for the two to
				// count as a shared corner.
				double intersectionDis = 0.005;

				for (int a = 0; a < sectionEqual.Length; a++)
				{
					if (!sectionEqual[a])
					{
						// gleiche/parallele (einander zulaufende) Kanten linken:
						List<int> sectionIndices = new List<int>();
						sectionIndices.Add(a);
						for (int b = 0; b < sectionEqual.Length; b++)
						{
							if (!sectionEqual[b])
							{
								if (a != b)
								{
									// For unit directions this is 0 when the edges are exactly
									// opposite and 2 when they run the same way. Example: dotRef
									// is about 1.52e-8, so a pair matches only if the angle
									// between the directions exceeds about 179.99 degrees.
									double dot = 1 + Vector3.DotProduct(sectionDirections[a], sectionDirections[b]);
									if (dot < dotRef)
									{
										// An exactly opposite edge is marked as handled but left
										// out of the group, since it needs no re-alignment.
										if (Util.Abs(dot) > 1e-14)
										{
											sectionIndices.Add(b);
										}
										// Marking both a and b keeps later outer passes from
										// regrouping b.
										sectionEqual[a] = sectionEqual[b] = true;
									}
								}
							}
						}

						if (sectionIndices.Count >= 2)
						{
							// Picks the longest edge; thanks to the Epsilon8 tolerance, an edge of
							// equal length later in the list wins the tie.
							int testRef = a;
							double testInt = RoofSections[a].ReferenceEdge.Length;
							foreach (int index in sectionIndices)
							{
								if (RoofSections[index].ReferenceEdge.Length > testInt - Util.Epsilon8)
								{
									testInt = RoofSections[index].ReferenceEdge.Length;
									testRef = index;
								}
							}

							foreach (int index in sectionIndices)
							{
								if (index != testRef)
								{
									int i, iPrev, iNext;
									i = index;
									// Previous and next wrap around, so section 0 borders the last
									// section.
									iNext = i + 1;
									if (iNext >= sectionEqual.Length)
									{
										iNext = 0;
									}
									iPrev = i - 1;
									if (iPrev < 0)
									{
										iPrev = sectionEqual.Length - 1;
									}

									Line3 e, ePrev, eNext, eDummy;
									e = RoofSections[i].ReferenceEdge;
									ePrev = RoofSections[iPrev].ReferenceEdge;
									eNext = RoofSections[iNext].ReferenceEdge;

									// eDummy keeps the endpoints from before the rotation; the
									// corner tests below compare those, not the moved ones.
									eDummy = new Line3(e);

									Vector3 eMid = 0.5 * (e.p1 + e.p2);
									double eHalfLength = e.Length / 2;
									Vector3 dir = new Vector3(sectionDirections[testRef]);
									// Group members run opposite to the reference, so the
									// reference direction is flipped to keep the edge's own
									// orientation; the edge keeps its midpoint and length.
									if (Vector3.DotProduct(sectionDirections[testRef], sectionDirections[i]) < -Util.Epsilon6)
									{
										dir *= -1;
									}
									e.p1 = eMid - (dir * eHalfLength);
									e.p2 = eMid + (dir * eHalfLength);

									// Intersection:
									if (eDummy.p2.GetDistanceTo(eNext.p1) < intersectionDis)
									{
										// The rotated edge and the next edge are both moved onto
										// their intersection, so the shared corner stays shared.
										IntersectionResult intersection = e.Intersection(eNext);
										if (intersection.IsIntersecting)
										{
											e.p2.CopyValuesFrom(intersection.Intersection3);
											eNext.p1.CopyValuesFrom(intersection.Intersection3);
										}
									}

									// Same corner repair at the start of the edge against the
									// previous edge's end.
									if (eDummy.p1.GetDistanceTo(ePrev.p2) < intersectionDis)
									{
										IntersectionResult intersection = e.Intersection(ePrev);
										if (intersection.IsIntersecting)
										{
											e.p1.CopyValuesFrom(intersection.Intersection3);
											ePrev.p2.CopyValuesFrom(intersection.Intersection3);
										}
									}
								}
							}
						}
					}
				}
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
			}
		}

		/// <summary>
		/// Replaces all sections. The polygon goes through DeleteAligningPoints, and its first
		/// point is appended again so the edge loop below also covers the closing edge.
		/// </summary>
		private void CreateRoofSectionsOnBase(Poly3 polygon)
		{
			RoofSections.Clear();

			Poly3W wBasis = new Poly3W(polygon);
			basePolygon = new Poly3((Poly3)wBasis.DeleteAligningPoints());
			basePolygon.Points.Add(((Poly3)wBasis).Points[0]);

			// Count - 1 edges because the last point repeats the first. Example: the default
			// rectangle has five points here and gives four edges.
			for (int i = 0; i < basePolygon.Points.Count - 1; i++)
			{
				Line3 side = basePolygon.GetEdge(i);
				// Edges of length 0.0001 or less get no section and are only reported through the
				// trace.
				if (side.Length > 0.0001)
				{
					RoofSections.Add(new RoofSection(side));
				}
				else
				{
					System.Diagnostics.Trace.WriteLine("++++ Polygonkante ist für Dachseite zu kurz!");
				}
			}

			// Sections get justified right after creation, as after deserialization.
			JustifyRoofSections();
		}
	}

	#endregion

	#region roof parts

	/// <summary>
	/// TemplateCollarBeam
	/// </summary>
	[Serializable]
	public class TemplateCollarBeam : ICloneable, ISerializable
	{
    	/// <summary>
    	/// Serialized under the keys "height", "width" and "upHeight"; the serialization
    	/// constructor must read the same keys.
    	/// </summary>
    	protected double height;
     	protected double width;
     	protected double upHeight;

     	public TemplateCollarBeam()
     	{
     		// default height: 0.2m 
			height = 0.2;
			width = 0.1;
			this.upHeight = 2.9;
			//above attic floor
		}

		public TemplateCollarBeam(TemplateCollarBeam src) 
		{
			CopyValuesFrom(src);
		}

		public TemplateCollarBeam(SerializationInfo info, StreamingContext context)
		{
			height = (double)info.GetValue("height", typeof(double));
			width = (double)info.GetValue("width", typeof(double));
			upHeight = (double)info.GetValue("upHeight", typeof(double));
		}

		#region ISerializable Members

		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("height", this.height);
			info.AddValue("width", this.width);
			info.AddValue("upHeight", this.upHeight);
		}

		#endregion

		#region ICloneable Members

		public object Clone()
		{
			TemplateCollarBeam newObj = new TemplateCollarBeam(this);
			return newObj;
		}

		#endregion

     	public double Height { get { return height; } set { height = value; } }
     	public double Width  { get { return width;  } set { width  = value; } }
     	public double UpHeight { get { return upHeight;  } set { upHeight  = value; } }

		/// <summary>
		/// Copies the three values; the object keeps no references to src.
		/// </summary>
		public void CopyValuesFrom(TemplateCollarBeam src) 
		{
			height = src.height;
			width  = src.width;
			upHeight = src.upHeight;
		}
	}

	/// <summary>
	/// TemplatePurlin
	/// </summary>
	[Serializable]
	public class TemplatePurlin : ICloneable, ISerializable, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// parentCrease, tag, catName and matId are not serialized, so a deserialized template has
		/// no parent crease, no tag, the default category name and matId -1.
		/// </summary>
		protected double          angleX;
		protected ePurlinLocationType locationType;
		protected ePurlinBurrType burrType;
		protected ePurlinAlignment alignment;
		protected RoofCrease      parentCrease;  // can be set by RoofCrease
		protected object          tag;
		protected string           catName;
		protected string            name = "unknown";

		protected bool create = true;
		protected Vector2 size = new Vector2(0.12, 0.22);
     	protected double plumbDis = 0.15;
    	protected double suppHeight = 0.5;
    	protected double groundDist = 0.2;

    	/// <summary>
    	/// Stays -1 unless the five-argument constructor sets it; copies carry it along.
    	/// </summary>
    	internal int matId = -1;

		public TemplatePurlin()
		{
		}

		public TemplatePurlin(RoofCrease parent, string name, double suppHeight, double plumbDis, int matID)
		{
			this.parentCrease = parent;
			this.name = name;
			this.suppHeight = suppHeight;
			this.plumbDis = plumbDis;
			this.matId = matID;
		}

		public TemplatePurlin(TemplatePurlin src)
		{
			CopyFields(this, src);
		}

		/// <summary>
		/// Field initializers still run first, so matId is -1 and the fields left out of
		/// serialization keep their defaults.
		/// </summary>
		public TemplatePurlin(SerializationInfo info, StreamingContext context)
		{
			this.create      = (bool)info.GetValue("toCreate", typeof(bool));
			this.angleX      =  (double)info.GetValue("angleX", typeof(double));
			this.burrType    =  (ePurlinBurrType)info.GetValue("burrTyp", typeof(ePurlinBurrType));
			this.plumbDis    = (double)info.GetValue("plumbDis", typeof(double));
			this.size       = (Vector2)info.GetValue("size", typeof(Vector2));
			this.suppHeight = (double)info.GetValue("suppHeight", typeof(double));
			this.locationType=(ePurlinLocationType)info.GetValue("locationTyp", typeof(ePurlinLocationType));
			this.groundDist  =  (double)info.GetValue("groundDist", typeof(double));
			this.name        = (string)info.GetValue("name", typeof(string));
			this.alignment   = (ePurlinAlignment)info.GetValue("alignment", typeof(ePurlinAlignment));
		}

		#region ICyDialogDefaultsProvider Members

		/// <summary>
		/// Reads each option from the subcategory named CatName; a missing or null option falls
		/// back to the same defaults as the field initializers (angleX 0, eVertical, eNothing,
		/// eFixPlumbDistance for the rest). Returns false only when the event carries no category;
		/// a missing subcategory leaves every field unchanged and still returns true.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			bool retVal = true;

			if (category != null)
			{
				CyConfigCategory catTemplatePurlin = category.FindCategory(CatName);
				if (catTemplatePurlin != null)
				{
					CyConfigOption option = catTemplatePurlin.Options["toCreate"];
					if (option != null && option.Value != null)
					{
						this.create = (bool)option.Value;
					}
					else
					{
						create = true;
					}

					option = catTemplatePurlin.Options["sizeX"];
					if (option != null && option.Value != null)
					{
						this.size.x = (double)option.Value;
					}
					else
					{
						this.size.x = 0.12;
					}

					option = catTemplatePurlin.Options["sizeY"];
					if (option != null && option.Value != null)
					{
						this.size.y = (double)option.Value;
					}
					else
					{
						this.size.y = 0.22;
					}

					option = catTemplatePurlin.Options["plumbDis"];
					if (option != null && option.Value != null)
					{
						this.plumbDis = (double)option.Value;
					}
					else
					{
						this.plumbDis = 0.15;
					}

					option = catTemplatePurlin.Options["suppHeight"];
					if (option != null && option.Value != null)
					{
						this.suppHeight = (double)option.Value;
					}
					else
					{
						this.suppHeight = 0.5;
					}

					option = catTemplatePurlin.Options["groundDist"];
					if (option != null && option.Value != null)
					{
						this.groundDist = (double)option.Value;
					}
					else
					{
						this.groundDist = 0.2;
					}

					option = catTemplatePurlin.Options["angleX"];
					if (option != null && option.Value != null)
					{
						this.angleX = (double)option.Value;
					}
					else
					{
						this.angleX = 0;
					}
			 
					option = catTemplatePurlin.Options["locationTyp"];
					if (option != null && option.Value != null)
					{
						this.locationType = (ePurlinLocationType)option.Value;
					}
					else
					{
						this.locationType = ePurlinLocationType.eVertical;
					}

					option = catTemplatePurlin.Options["burrTyp"];
					if (option != null && option.Value != null)
					{
						this.burrType = (ePurlinBurrType)option.Value;
					}
					else
					{
						this.burrType = ePurlinBurrType.eNothing;
					}

					option = catTemplatePurlin.Options["alignment"];
					if (option != null && option.Value != null)
					{
						this.alignment = (ePurlinAlignment)option.Value;
					}
					else
					{
						this.alignment = ePurlinAlignment.eFixPlumbDistance;
					}

					option = catTemplatePurlin.Options["name"];
					if (option != null && option.Value != null)
					{
						this.name = (string)option.Value;
					}
					else
					{
						this.name = "unknown";
					}
				}
			}
			else
			{
				retVal = false;
			}

			return retVal;
		}

		/// <summary>
		/// Creates the subcategory if it is missing, then writes every value under the same keys
		/// ReadDefaults reads. Enumerations are written as int.
		/// </summary>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool retVal = true;

			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category != null)
			{
				CyConfigCategory catTemplatePurlin = category.FindCategory(CatName);
				if (catTemplatePurlin == null)
				{
					catTemplatePurlin = new CyConfigCategory(CatName);
					category.Categories.Add(catTemplatePurlin);
				}

				// Options are requested with the true flag; any option that still comes back null
				// is skipped.
				CyConfigOption option = catTemplatePurlin.Options["toCreate", true];
				if (option != null)
				{
					option.Value = this.create;
				}

				option = catTemplatePurlin.Options["sizeX", true];
				if (option != null)
				{
					option.Value = this.size.x;
				}

				option = catTemplatePurlin.Options["sizeY", true];
				if (option != null)
				{
					option.Value = this.size.y;
				}

				option = catTemplatePurlin.Options["plumbDis", true];
				if (option != null)
				{
					option.Value = this.plumbDis;
				}

				option = catTemplatePurlin.Options["suppHeight", true];
				if (option != null)
				{
					option.Value = this.suppHeight;
				}

				option = catTemplatePurlin.Options["groundDist", true];
				if (option != null)
				{
					option.Value = this.groundDist;
				}

				option = catTemplatePurlin.Options["angleX", true];
				if (option != null)
				{
					option.Value = this.angleX;
				}
 
				option = catTemplatePurlin.Options["locationTyp", true];
				if (option != null)
				{
					option.Value = (int)this.locationType;
				}

				option = catTemplatePurlin.Options["burrTyp", true];
				if (option != null)
				{
					option.Value = (int)this.burrType;
				}

				option = catTemplatePurlin.Options["alignment", true];
				if (option != null)
				{
					option.Value = (int)this.alignment;
				}

				option = catTemplatePurlin.Options["name", true];
				if (option != null)
				{
					option.Value = this.name;
				}
			}
			else
			{
				retVal = false;
			}

			return retVal;
		}

		#endregion

		#region ISerializable Members

		/// <summary>
		/// The keys, including the spellings "burrTyp" and "locationTyp", must match both the
		/// serialization constructor and the config option names.
		/// </summary>
		public void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("toCreate", this.create);
			info.AddValue("angleX", this.angleX);
			info.AddValue("burrTyp", this.burrType);
			info.AddValue("plumbDis", this.plumbDis);
			info.AddValue("size", this.size);
			info.AddValue("suppHeight", this.suppHeight);
			info.AddValue("locationTyp", this.locationType);
			info.AddValue("groundDist", this.groundDist);
			info.AddValue("name", this.name);
			info.AddValue("alignment", this.alignment);
		}

		#endregion

		#region ICloneable Members

		/// <summary>
		/// size is cloned so the copy does not share its Vector2 with src; parentCrease and tag are
		/// shared references, and catName is not copied.
		/// </summary>
		private static void CopyFields(TemplatePurlin purlin, TemplatePurlin src)
		{
			purlin.angleX = src.angleX;
			purlin.burrType = src.burrType;
			purlin.parentCrease = src.parentCrease;
			purlin.groundDist = src.groundDist;
			purlin.locationType = src.locationType;
			purlin.matId = src.matId;
			purlin.name = src.name;
			purlin.plumbDis = src.plumbDis;
			purlin.size = src.size.Clone() as Vector2;
			purlin.suppHeight = src.suppHeight;
			purlin.tag = src.tag;
			purlin.create = src.create;
			purlin.alignment = src.alignment;
		}

		/// <summary>
		/// Failures, for example a null src, are logged rather than thrown; fields copied before
		/// the failure keep their new values.
		/// </summary>
		public void CopyValuesFrom(TemplatePurlin src) 
		{
			try
			{
				CopyFields(this, src);
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
			}
		}

		public object Clone()
		{
			TemplatePurlin newObj = new TemplatePurlin(this);
			return newObj;
		}

		#endregion

		public int MatID {
			get {
				return matId;
			}
		}

		public RoofCrease ParentCrease {
			get {
				return parentCrease;
			}
			set {
				parentCrease = value;
			}
		}

		public object Tag {
			get {
				return tag;
			}
			set {
				tag = value;
			}
		}

		public double PlumbDis {
			get {
				return plumbDis;
			}
			set {
				plumbDis = value;
			}
		}

		public Vector2 Size {
			get {
				return size;
			}
			set {
				size = value;
			}
		}

		public	bool ToCreate
		{
			get
			{
				return create;
			}
			set
			{
				create = value;
			}
		}

		public double SuppHeight
		{
			get
			{
				return suppHeight;
			}
			set
			{
				suppHeight = value;
			}
		}

		public string Name
		{
			get
			{
				return name;
			}
			set
			{
				name = value;
			}
		}

		public double GroundDist
		{
			get
			{
				return groundDist;
			}
			set
			{
				groundDist = value;
			}
		}

		public ePurlinLocationType LocationType
		{
			get
			{
				return locationType;
			}
			set
			{
				locationType = value;
			}
		}

		public ePurlinAlignment Alignment
		{
			get
			{
				return alignment;
			}
			set
			{
				alignment = value;
			}
		}

		public ePurlinBurrType BurrType
		{
			get
			{
				return burrType;
			}
			set
			{
				burrType = value;
			}
		}

		public double AngleX
		{
			get
			{
				return angleX;
			}
			set
			{
				angleX = value;
			}
		}

		/// <summary>
		/// Falls back to "TemplatePurlin" when no name was set, and that name selects the config
		/// subcategory.
		/// </summary>
		public string CatName
		{
			get
			{
				if (catName == null)
				{
					return "TemplatePurlin";
				}
				else
				{
					return catName;
				}
			}
			set
			{
				catName = value;
			}
		}

		#region calc direction 3D
		/// <summary>
		/// Computes the horizontal ray of the purlin for the given roof plane.
		/// </summary>
		/// <param name="p">roof plane</param>
		public RayXYZ GetHorizInterRay(PlanePN p)
		{
			// Height of the purlin above the base: support height plus section height plus the
			// plumb distance measured along the slope. Pitch goes to Math.Cos and so is read as
			// radians. Example with the defaults 0.5, 0.22 and 0.15: pitch 0 gives 0.87, and pitch
			// pi/4 gives 0.5 + 0.22 + 0.2121 = 0.9321. parentCrease must be set beforehand.
			double offset = suppHeight + size.y + plumbDis / System.Math.Cos(parentCrease.Pitch);
			Vector3 axisNormal = new Vector3(p.Normal.x, p.Normal.y, 0);
			// A horizontal roof plane has no horizontal normal component, so there is no direction
			// and null is returned.
			if (axisNormal.Length < Util.Epsilon8)
				return null;

			return new RayXYZ(
				false,
				new Vector3( 0,  0, offset),
				Vector3.Normalize(axisNormal) * -1);
		}
		#endregion
	}

	/// <summary>
	/// Ridge purlin template: support height is fixed at 0, and ComputeAxis derives the axis from
	/// the two surfaces that meet at an edge.
	/// </summary>
	public class TemplatePurlinRidge : TemplatePurlin
	{
		public TemplatePurlinRidge (RoofCrease parent, string name, double plumbDis, int matID) : base(parent, name, 0.0, plumbDis, matID)
		{
		}

		#region calc direction 3D
		/// <summary>
		/// Computes the axis of the ridge purlin along the given roof edge.
		/// </summary>
		/// <param name="edge">roof edge</param>
		public RayXYZ ComputeAxis(CyRoofEdge edge)
		{
			// Any exception, including a null result from the second plane intersection, is logged
			// and yields null.
			try
			{
				CyRoofEdgeInfo eInfo = edge.Info;
				CyRoofSurface surface, surfaceNext;
				surface = eInfo.ParentSurface;
				surfaceNext = eInfo.NeighbourSurface;

				Plane pl1 = surface.GetPolygonPlane();

				Plane pl2;
				if (eInfo.TypeID == 3 && surfaceNext == null)
				{//create fake extension:
					Poly3 poly = new Poly3(4, true);
					poly.Points.Add(new Vector3(edge));
					poly.Points.Add(new Vector3(edge.P2));
					poly.Points.Add(new Vector3(edge.P2.x, edge.P2.y, edge.P2.z - 2));
					poly.Points.Add(new Vector3(edge.x, edge.y, edge.z - 2));
					pl2 = poly.GetPolygonPlane();
					if (Util.NearEqual(pl1.Normal.Angle, pl2.Normal.Angle))
					{
						poly.Revert();
						pl2 = poly.GetPolygonPlane();
					}
					
					if (surface.Crease != null && surface.Crease.ParentSection != null)
					{
						poly.Translate(-surface.Crease.ParentSection.GetMonopitchHalfRidgeOverhang() * pl2.Normal);
					}
					
					surfaceNext = new CyRoofSurface();
					surfaceNext.SetCoordinates(poly);
				}
				else
				{
					pl2 = surfaceNext.GetPolygonPlane();
				}

				// a is a frame built from the edge's two points; an maps both roof planes into
				// that frame, where the remaining geometry is computed.
				Matrix34 a = Matrix34.FromTwoPoints(new Vector3(edge), new Vector3(edge.P2));
				Matrix34 an = Matrix34.Invert(a);

				PlanePN roof1, roof2;
				roof1 = new PlanePN(surface.Points[0], pl1.Normal) * an;
				roof2 = new PlanePN(surfaceNext.Points[0], pl2.Normal) * an;

				//displace:
				roof1.InParallelDisplace((-1) * PlumbDis);
				roof2.InParallelDisplace((-1) * PlumbDis);

				RayXYZ axisFromRoofs;
				// Parallel planes give no intersection ray, which ends the computation with null.
				axisFromRoofs = RayXYZ.GetInterRay(roof1, roof2);
				// axis works oky for ridge only!

				if (axisFromRoofs == null)
				{
					return null;
				}
				
				Vector3 orgEdge = (a.MultNormalNotNormalize(axisFromRoofs.Org));

				// Two planes with the roof normals, one through the frame origin and one shifted
				// by the purlin width Size.x in y; their intersection point sets the purlin's
				// offset across the ridge.
				PlanePN sidePn1 = new PlanePN(new Vector3(), roof1.Normal);
				PlanePN sidePn2 = new PlanePN(new Vector3(0, Size.x, 0), roof2.Normal);

				Vector3 horizOffset = new Vector3(RayXYZ.GetInterRay(sidePn1, sidePn2).Org);

				// The offset is flipped so that its z is not negative.
				if (horizOffset.z < -0.0001)
					horizOffset *= -1;

				horizOffset = a.MultNormalNotNormalize(horizOffset);

				// The axis starts at the edge start, moved by both offsets; its direction is the
				// unnormalized edge vector, and the ray is tagged with this template.
				RayXYZ axisRetVal = new RayXYZ(false, new Vector3(edge) - horizOffset + orgEdge, edge.P2 - new Vector3(edge), this);

				return axisRetVal;
			}
			catch (Exception e)
			{
				Logging.Log(this, e);
				return null;
			}
		}
		#endregion
	}

	/// <summary>
	/// TemplatePurlinList
	/// </summary>
	[Serializable]
	public class TemplatePurlinCollection : System.Collections.CollectionBase, ICloneable
	{
		#region ICloneable Members

		/// <summary>
		/// Deep copy: each template is cloned, so the new collection shares no templates with this
		/// one.
		/// </summary>
		public object Clone()
		{
			TemplatePurlinCollection newObj = new TemplatePurlinCollection();
			foreach(TemplatePurlin purlinTemplate in this)
			{
				newObj.Add((TemplatePurlin)(purlinTemplate.Clone()));
			}
			return newObj;
		}

		#endregion

		public int Add(TemplatePurlin obj) {
			return List.Add (obj);
		}

		/// <summary>
		/// Adds the same template references, not clones, so both collections then share those
		/// templates.
		/// </summary>
		public void AddRange(TemplatePurlinCollection col) {
			foreach (TemplatePurlin purlin in col)
				Add (purlin);
		}

		public int IndexOf(TemplatePurlin obj) {
			return List.IndexOf(obj);
		}

		public void Remove(TemplatePurlin obj) {
			List.Remove(obj);
		}

		public TemplatePurlin this[int i] {
			get {
				return (TemplatePurlin) List[i];
			}
			set {
				List[i] = value;
			}
		}
	}
	#endregion
}
