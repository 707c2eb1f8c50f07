/*
 * Holds the roof-shape dialog data: truss and timber settings that are serialized by name and
 * copied between dialog-data instances, plus the 3D preview logic. ShowSchematically picks the
 * preview route. In schematic mode, a separate BaseRoof is built from the buffered shape's
 * sections. In detailed mode, the dialog data is applied to the buffered shape itself, which is
 * rebuilt with SetAsPreview switched on around the work. RoofSections gathers section data from
 * either the buffer or the parent shape and caches it in curRoofSections until ClearBuffer resets
 * it; setting TheRoofBuffer or InternRoofBuffer and serializing all call ClearBuffer.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.Roof;
using Torvolio.CyVisu.Public;
using FenviVan.MelvaTix.IxreTia;

namespace FenviVan.MelvaTix.Elements.Roof
{
	[Serializable]
	public class RoofShapeProperties : RoofStyleProperties, ICyDialogPreviewProvider
	{
		/// <summary>
		/// Cache for the RoofSections getter. When it is null or empty, the next read refills it.
		/// </summary>
		private RoofSectionList curRoofSections;
		/// <summary>
		/// The shape that previews apply dialog data to; the detailed preview returns this very
		/// object. copy() shares it by reference.
		/// </summary>
		private BaseRoofShape the_roofBuffer;
		/// <summary>
		/// When this is true and a buffer is set, RoofSections reads from the buffer instead of
		/// from Parent.
		/// </summary>
		private bool the_intern_roofbuffer;
		private int isMergeGroupElement;
		// set while the properties dialog edits the roof (see BaseRoofShape.PreparePageDialog/OnAppliedData)
		internal bool isInteractiveDialog;
		private bool isFreeTimberWork;
		private bool isHallConstruction;
		/// <summary>
		/// Initial truss values; deserialization keeps them for any name missing from the stream.
		/// </summary>
		private double trussWith = 0.2;
		private double trussHeight = 0.8;
		private double trussPitchTopEdge = 0.2617993877991494;
		private double trussE1 = 4d;
		private double trussE = 5d;

		public bool IsHallConstruction
		{
			get { return isHallConstruction; }
			set { isHallConstruction = value; }
		}
		public double TrussWith
		{
			get { return trussWith; }
			set { trussWith = value; }
		}
		public double TrussHeight
		{
			get { return trussHeight; }
			set { trussHeight = value; }
		}
		public double TrussPitchTopEdge
		{
			get { return trussPitchTopEdge; }
			set { trussPitchTopEdge = value; }
		}
		public double TrussE1
		{
			get { return trussE1; }
			set { trussE1 = value; }
		}
		public double TrussE
		{
			get { return trussE; }
			set { trussE = value; }
		}

		/// <summary>
		/// Starts from a fresh Section built from the base default with an empty Guid. Default
		/// materials are created only when the materials list exists but is empty, so a null list
		/// is left alone.
		/// </summary>
		public RoofShapeProperties() : base(typeof(BaseRoofShape))
		{
			DefaultSection = new Section(base.DefaultSection, Guid.Empty);
			DefaultSection.Init();

			if (materials != null && materials.Count < 1) 
				CreateDefaultMaterials();
		}

		/// <summary>
		/// Uses the given section as it is; the truss fields keep their initializer values and no
		/// materials are created.
		/// </summary>
		public RoofShapeProperties(Section defaultSection) : base(typeof(BaseRoofShape))
		{
			DefaultSection = defaultSection;
		}

		/// <summary>
		/// The copy gets a null section cache, so it collects its own list on first read. Unlike
		/// copy(), this does not take over the roof buffer or the intern flag.
		/// </summary>
		public RoofShapeProperties(RoofShapeProperties source) : base(source)
		{
			curRoofSections = null;
			isMergeGroupElement = source.isMergeGroupElement;
			isFreeTimberWork = source.isFreeTimberWork;
			isHallConstruction = source.isHallConstruction;
			trussWith = source.trussWith;
			trussHeight = source.trussHeight;
			trussPitchTopEdge = source.trussPitchTopEdge;
			trussE1 = source.trussE1;
			trussE = source.trussE;
		}

		/// <summary>
		/// Reads only the entries present in the stream, so a stream without a field keeps the
		/// initializer value. isFreeTimberWork is forced to true first, whereas new instances start
		/// with it false. Keys are case-sensitive and must match GetObjectData, for example
		/// "isHallConstruction" against "IsMergeGroupElement".
		/// </summary>
		public RoofShapeProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			SerializationInfoEnumerator e = info.GetEnumerator();

			// Standardwerte
			isFreeTimberWork = true;

			while (e.MoveNext())
			{
				if (e.Name == "IsMergeGroupElement")
					isMergeGroupElement = (int)info.GetValue("IsMergeGroupElement", typeof(int));

				if (e.Name == "IsFreeTimberWork")
					isFreeTimberWork = (bool)info.GetValue("IsFreeTimberWork", typeof(bool));

				if (e.Name == "isHallConstruction")
					isHallConstruction = (bool)info.GetValue("isHallConstruction", typeof(bool));

				if (e.Name == "trussWith")
					trussWith = (double)info.GetValue("trussWith", typeof(double));

				if (e.Name == "trussHeight")
					trussHeight = (double)info.GetValue("trussHeight", typeof(double));

				if (e.Name == "trussPitchTopEdge")
					trussPitchTopEdge = (double)info.GetValue("trussPitchTopEdge", typeof(double));

				if (e.Name == "trussE1")
					trussE1 = (double)info.GetValue("trussE1", typeof(double));

				if (e.Name == "trussE")
					trussE = (double)info.GetValue("trussE", typeof(double));
			}
		}

		/// <summary>
		/// Empties the section cache before writing. The keys written here must match the names
		/// checked in the deserialization constructor.
		/// </summary>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			ClearBuffer();
			base.GetObjectData(info, context);
			info.AddValue("IsMergeGroupElement", isMergeGroupElement);
			info.AddValue("IsFreeTimberWork", isFreeTimberWork);
			info.AddValue("isHallConstruction", isHallConstruction);
			info.AddValue("trussWith", trussWith);
			info.AddValue("trussHeight", trussHeight);
			info.AddValue("trussPitchTopEdge", trussPitchTopEdge);
			info.AddValue("trussE1", trussE1);
			info.AddValue("trussE", trussE);
		}

		public override System.Object Clone()
		{
			return new RoofShapeProperties(this);
		}

		/// <summary>
		/// Copies b into a. If either is null, as happens when CopyValuesTo/From gets another
		/// CyDialogData type through "as", nothing is copied and no error is raised.
		/// </summary>
		private static void copy(RoofShapeProperties a, RoofShapeProperties b)
		{
			if (a != null && b != null)
			{
				a.the_roofBuffer = b.the_roofBuffer;
				a.isMergeGroupElement = b.isMergeGroupElement;
				a.isFreeTimberWork = b.isFreeTimberWork;
				a.isHallConstruction = b.isHallConstruction;
				a.trussWith = b.trussWith;
				a.trussHeight = b.trussHeight;
				a.trussPitchTopEdge = b.trussPitchTopEdge;
				a.trussE1 = b.trussE1;
				a.trussE = b.trussE;
				a.the_intern_roofbuffer = b.the_intern_roofbuffer;
			}
		}

		/// <summary>
		/// Direction: this instance is the source and the destination receives the values.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			copy(destination as RoofShapeProperties, this);
		}

		/// <summary>
		/// Direction: this instance receives the values of source.
		/// </summary>
		public override void CopyValuesFrom(CyDialogData source)
		{
			base.CopyValuesFrom(source);
			copy(this, source as RoofShapeProperties);
		}

		#region ICyDialogPreviewProvider Members

		/// <summary>
		/// Schematic path. Applies the dialog data to the buffer, then builds a separate BaseRoof
		/// whose props copy this one, with the sections replaced by the buffer's BaseRoofSection
		/// children. Returns null when there is no buffer. In non-schematic mode it hands off to
		/// createPreviewEx.
		/// </summary>
		private BaseRoof createPreview()
		{
			if (this.ShowSchematically)
			{
				BaseRoof result = null;
				
				BaseRoofShape originalShape = the_roofBuffer;
				if (originalShape != null)
				{
					originalShape.ApplyDataToRoofShape(this);

					// A new props object keeps the preview roof from sharing this instance's
					// section list.
					RoofStyleProperties roofProps = new RoofStyleProperties(this);
					roofProps.RoofSections.Clear();

					// Alle Sektionen hinzufügen
					foreach (IBaseObject obj in originalShape.FindChildren(typeof(BaseRoofSection), false))
					{
						BaseRoofSection sect = (BaseRoofSection)obj;
						roofProps.RoofSections.Add(sect.SectionProperties.Data);
					}

					result = new BaseRoof(roofProps, true);
					// PreviewObject is assigned before Rebuild, and the control's Tag then points
					// at the same roof.
					this.PreviewObject = result;
					result.Rebuild();

					((Control)base.Preview3D).Tag = base.PreviewObject;
				}
				return result;
			}
			

			return createPreviewEx();
		}

		/// <summary>
		/// Reuses the existing schematic BaseRoof, refilling its props' sections from the buffer
		/// and rebuilding it. If there is no preview or no buffer, it does nothing.
		/// </summary>
		private void updatePreview()
		{
			if (this.ShowSchematically)
			{
				BaseRoof previewElement = this.PreviewObject as BaseRoof;
				if (previewElement != null)
				{
					BaseRoofShape originalShape = the_roofBuffer;
					if (originalShape != null)
					{
						originalShape.ApplyDataToRoofShape(this);
						RoofStyleProperties roofProps = previewElement.RoofProps as RoofStyleProperties;
						roofProps.RoofSections.Clear();

						// Alle Sektionen hinzufügen
						foreach (IBaseObject obj in originalShape.FindChildren(typeof(BaseRoofSection), false))
						{
							BaseRoofSection sect = (BaseRoofSection)obj;
							roofProps.RoofSections.Add(sect.SectionProperties.Data);
						}

						previewElement.Rebuild();
					}
				}

				return;
			}
			

			updatePreviewEx();
		}
		
		/// <summary>
		/// Schematic mode builds and shows the preview. Any exception is caught and only its stack
		/// trace goes to the log file, so the dialog keeps running.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (this.ShowSchematically)
			{
				try
				{
					BaseRoof r = createPreview();
					base.Preview3D.Scene.ClearScene();
					base.Preview3D.Scene.AddObject(r.CreateVisualizationObject());
					base.Preview3D.ShowAll();
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex.StackTrace, LoggingType.LogFile);
				}

				return;
			}

			CreatePreviewObjectEx();
		}

		/// <summary>
		/// In schematic mode, a BaseRoofShapeEx left over from detailed mode is dropped, so a
		/// schematic BaseRoof is created in its place. Otherwise the current preview is updated in
		/// place. The scene is then replaced with that one visual.
		/// </summary>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (this.ShowSchematically)
			{
				try
				{
					if (base.Preview3D != null)
					{
						if (this.PreviewObject is BaseRoofShapeEx)
							this.PreviewObject = null;

						if (this.PreviewObject == null)
						{
							this.PreviewObject = createPreview();
						}
						else
						{
							updatePreview();
						}

						BaseRoof previewElement = this.PreviewObject as BaseRoof;
						if (previewElement != null)
						{
							base.Preview3D.Scene.ClearScene();
							base.Preview3D.Scene.AddObject(previewElement.CreateVisualizationObject());

							((Control)base.Preview3D).Refresh();
						}
					}
				}
				catch (Exception ex)
				{
					Logging.Log(null, ex.StackTrace, LoggingType.LogFile);
				}
				return;
			}


			UpdatePreviewObjectEx(eventArgs);
		}

		#endregion

		public void ClearBuffer()
		{
			curRoofSections = null;
		}

		/// <summary>
		/// For a BaseRoofShapeEx, only IBarNcBaseElement children are added. Sheet elements show
		/// only when ShowCladdingDetails is set, and other elements only when ShowRoofStructure is
		/// set. For example, cladding on and structure off gives sheets only. Any other roof is
		/// added as one visual.
		/// </summary>
		private void addPreviewVisualObject(BaseRoof previewElement)
		{
			// Nur BaseRoofShapeEx haben Crease-Objekte.
			if (previewElement is BaseRoofShapeEx)
			{
				// The whole-roof visual is added as well when the default crease has no sheet
				// profile data and cladding details are on.
				if (((previewElement as BaseRoofShape).ShapeProps.DefaultCrease as Crease).CurrentSheetProfileData == null && ShowCladdingDetails)
					base.Preview3D.Scene.AddObject(previewElement.CreateVisualizationObject());

				foreach (IBaseObject o in previewElement.FindChildren(null, true))
				{
					AECElement e = (AECElement)o;
					if (e is IBarNcBaseElement)
					{
						Cladding.SheetBaseElement s = e as Cladding.SheetBaseElement;
						if (ShowCladdingDetails || s == null)
						{
							if (ShowRoofStructure || (!ShowRoofStructure && s != null))
							{
								ISceneNode visObj = e.CreateVisualizationObject();
								base.Preview3D.Scene.AddObject(visObj);
							}
						}
					}
				}
			}
			else
			{
				base.Preview3D.Scene.AddObject(previewElement.CreateVisualizationObject());
			}
		}

		/// <summary>
		/// Acts only when the default crease has sheet profile data. All sheets of the clicked
		/// section's shape and every direct child of parentNode are first made opaque, then the
		/// clicked section's sheets are made transparent. That order leaves only the current
		/// section transparent.
		/// </summary>
		public override void SetRoofSectionTransparent(ISceneNode parentNode, RoofSection clickedSection)
		{
			base.SetRoofSectionTransparent(parentNode, clickedSection);

			if ((DefaultCrease as Crease).CurrentSheetProfileData != null)
			{
				BaseRoofShape roofShape = clickedSection.ParentObject as BaseRoofShape;
				if (roofShape != null)
				{
					foreach (IBaseObject o in roofShape.FindChildren(null, true))
					{
						Cladding.SheetBaseElement s = (BaseObject)o as Cladding.SheetBaseElement;
						if (s != null)
						{
							ISceneNode o3ddd = s.GetVisualizationObject();
							if (o3ddd != null)
								o3ddd.Transparent = false;
						}
					}
					// Finds the section object through the BaseObjectReference that the
					// RoofSections getter stored as the section's ObjectGuid.
					BaseRoofSection curRoofSection = roofShape.FindRoofSection(((Section)clickedSection).BaseObjectReference);
					if (curRoofSection != null)
					{
						// change transparent
						for (int i = 0; i < parentNode.ChildCount; i++)
						{
							ISceneNode node = parentNode.GetChild(i);
							if (node != null)
								node.Transparent = false;

						}

						foreach (IBaseObject o2 in curRoofSection.FindChildren(null, true, typeof(BaseDormer)))
						{
							Cladding.SheetBaseElement s2 = (BaseObject)o2 as Cladding.SheetBaseElement;
							if (s2 != null)
							{
								ISceneNode o3ddd2 = s2.GetVisualizationObject();
								if (o3ddd2 != null)
									o3ddd2.Transparent = true;
							}
						}
					}
				}

			}

		}

		/// <summary>
		/// Builds the detailed preview on the buffered shape itself, so the preview and the buffer
		/// are the same object. Logs and rethrows any failure.
		/// </summary>
		private BaseRoof createPreviewEx()
		{
			// The value is not null-checked here, so a missing buffer fails inside the try and is
			// logged and rethrown.
			BaseRoofShape roofShape = the_roofBuffer;

			try
			{
				// Applys all properties to the RoofShapeEx object (the_roofbuffer) and to all children objects.
				roofShape.ApplyDataToRoofShape(this);

				// Preview mode is switched off again in finally, so the buffer leaves preview mode
				// even when rebuilding throws.
				roofShape.SetAsPreview(true);

				roofShape.RebuildSurfaces(true);
				roofShape.ConstructSolidGeometryEx(true, true, true);	// auch für die NC-Objekte

				return roofShape;
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.ToString(), LoggingType.LogFile);
				throw;
			}
			finally
			{
				if (roofShape != null)
					roofShape.SetAsPreview(false);
			}
		}
		
		/// <summary>
		/// Reuses the current preview when it is a BaseRoofShape. It applies the data, clears its
		/// props' sections and rebuilds the surfaces. Full solid geometry, NC objects included, is
		/// built only in non-schematic mode.
		/// </summary>
		private void updatePreviewEx()
		{
			BaseRoofShape roofShape = null;

			try
			{
				BaseRoof previewElement = this.PreviewObject as BaseRoof;
				if (previewElement != null)
				{
					roofShape = previewElement as BaseRoofShape;
					if (roofShape != null)
					{
						roofShape.SetAsPreview(true);

						roofShape.ApplyDataToRoofShape(this);
						(previewElement.RoofProps as RoofStyleProperties).RoofSections.Clear();
						roofShape.RebuildSurfaces(true);

						if (!base.ShowSchematically)
							roofShape.ConstructSolidGeometryEx(true, true, true);	// auch für die NC-Objekte
						else
							roofShape.ConstructSolidGeometryEx(false, false, false);
					}
				}
			}
			catch
			{
				throw;
			}
			finally
			{
				roofShape.SetAsPreview(false);
			}
		}

		/// <summary>
		/// Non-schematic mode sets the Tag, clears the scene, adds the filtered visuals and assigns
		/// PreviewObject last, so a failure leaves the previous PreviewObject in place. The outer
		/// catch also logs exceptions rethrown by createPreviewEx.
		/// </summary>
		public void CreatePreviewObjectEx()
		{
			try
			{
				if (this.ShowSchematically == false)
				{

					BaseRoof r = createPreviewEx();

					// Set the Tag
					((Control)base.Preview3D).Tag = r;

					// Scene löschen
					base.Preview3D.Scene.ClearScene();

					// Die Struktur und die Bekleidung an der Scene hinzufügen
					addPreviewVisualObject(r);

					base.Preview3D.ShowAll();

					this.PreviewObject = r;

				}
				else
				{
					try
					{
						BaseRoof r = createPreview();
						base.Preview3D.Scene.ClearScene();
						base.Preview3D.Scene.AddObject(r.CreateVisualizationObject());
						base.Preview3D.ShowAll();
					}
					catch (Exception ex)
					{
						Logging.Log(null, ex.StackTrace, LoggingType.LogFile);
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.LogFile);
			}

		}

		/// <summary>
		/// Mirrors UpdatePreviewObject: any preview that is not a BaseRoofShapeEx is dropped, so
		/// the detailed preview is built again from the buffer.
		/// </summary>
		public void UpdatePreviewObjectEx(CyDialogChangeEventArgs eventArgs)
		{
			try
			{
				if (base.Preview3D != null)
				{
					if (!(this.PreviewObject is BaseRoofShapeEx))
						this.PreviewObject = null;

					if (this.PreviewObject == null)
					{
						this.PreviewObject = createPreviewEx();
					}
					else
					{
						updatePreviewEx();
					}

					BaseRoof previewElement = this.PreviewObject as BaseRoof;
					if (previewElement != null)
					{
						base.Preview3D.Scene.ClearScene();
						addPreviewVisualObject(previewElement);

						((Control)base.Preview3D).Refresh();
					}
				}
			}
			catch (Exception ex)
			{
				Logging.Log(null, ex.StackTrace, LoggingType.LogFile);
			}
		}
		#region ICyDialogDefaultsProvider Members

		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool ret = base.ReadDefaults(eventArgs);

            return ret;
		}

		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			// Fires the object-type check event before the base writes the defaults.
			AECEvents.FireOnInsertBaseObject(this, new AECEventArgs(eventArgs.DialogPage, eAECEventArgsDescription.eCheckObjectType));

			bool ret = base.WriteDefaults(eventArgs);

            return ret;
		}

		#endregion

		public bool IsFreeTimberWork
		{
			get { return isFreeTimberWork; }
			set {	isFreeTimberWork = value; }
		}

		public FenviVan.MelvaTix.IxreTia.Section DefaultSection
		{
			get { return base.DefaultSection as Section; }
			set { base.DefaultSection = value; }
		}

		/// <summary>
		/// The setter empties the section cache, so the next RoofSections read collects sections
		/// from the new buffer.
		/// </summary>
		public BaseRoofShape TheRoofBuffer
		{
			get { return the_roofBuffer; }
			set { the_roofBuffer = value; ClearBuffer(); }
		}

		internal bool InternRoofBuffer
		{
			get { return the_intern_roofbuffer; }
			// Changing the flag can switch the section source between buffer and Parent, so the
			// cache is emptied.
			set { the_intern_roofbuffer = value; ClearBuffer(); }
		}

		public int IsMergeGroupElement
		{
			get { return isMergeGroupElement; }
			set { isMergeGroupElement = value; }
		}

		/// <summary>
		/// Refills only when the cache is empty. If there is neither a buffer-with-flag nor a
		/// BaseRoofShape parent, it returns an empty list and tries again on the next read. Each
		/// section's data is filled from its section object; Contains skips data objects that are
		/// already in the list.
		/// </summary>
		public override RoofSectionList RoofSections
		{
			get
			{
				if (curRoofSections == null)
					curRoofSections = new RoofSectionList();

				if ( curRoofSections.Count < 1 )
				{
					BaseRoofShape roofShape = null;
					// Either take the interal RoofShapeEx object (used to edit/modify existing elements) or take the parent object
					if (the_roofBuffer != null && the_intern_roofbuffer)
						roofShape = the_roofBuffer;
					else
						roofShape = base.Parent as BaseRoofShape;

					if (roofShape != null)
					{
						// Alle Sektionen holen
						foreach (IBaseObject obj in roofShape.FindChildren(typeof(BaseRoofSection), false))
						{
							BaseRoofSection sect = (BaseRoofSection)obj;
							Section data = sect.SectionProperties.Data;

							// The parent is saved and put back, so the data keeps the ParentObject
							// it had before FillSectionData ran.
							BaseObject parent = data.ParentObject;
							sect.FillSectionData(data);
							data.ParentObject = parent;

							// Just in order to get the parameters.
							data.BaseObjectReference = sect.ObjectGuid;

							if (curRoofSections.Contains(data) == false)
                                curRoofSections.Add(data);
						}
					}
				}

				return curRoofSections;
			}
		}

		public virtual bool ChangeRoof(object sender, BaseRoofShape roof)
		{
			throw new Exception("error in changeroof");
		}

		/// <summary>
		/// Makes the base method callable within the assembly.
		/// </summary>
		internal void JustifyRoofSections()
		{
			base.JustifyRoofSections();
		}
	}
}
