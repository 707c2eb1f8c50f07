using System;
using System.Collections;
using System.Drawing;
using System.Runtime.Serialization;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements.OpeningConstruction;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Views;

using Torvolio.CyGUI.Base;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;

using Torvolio.PrilaZo;

using Brivelin.PlugIns.OpeningConstruction.Objects;

namespace Brivelin.PlugIns.OpeningConstruction
{
	/// <example>[Brivelin.PlugIns.OpeningConstruction.BViewConstruction]</example>
	/// <summary>
	///		Represents the view (class) of a construction.
	/// </summary>
	[Serializable]
	public class BViewConstruction : BView2D, ICustomTaskProvider
	{
		/// <summary>
		///		Draws a construction's raster at a lower z-level than its frame.
		/// </summary>
		public static readonly int rasterDrawingPriority = 5;

		/// <summary>
		///		Draws a construction's frame at a lower z-level than its casement.
		/// </summary>
		public static readonly int frameDrawingPriority = 7;

		/// <summary>
		///		Draws a construction's casement at a lower z-level than its filling.
		/// </summary>
		public static readonly int casementDrawingPriority = 9;

		/// <summary>
		/// Kept apart from the construction so the door flag survives serialization while the
		/// construction itself is null, and so a fresh construction can be created with it.
		/// </summary>
		private bool isDoor = false;
		private Construction construction;
		private string path;
    /// <summary>
    /// True only while CreateConstructionObjects inserts objects; ConstructionObject.UpdateModified
    /// checks it to skip rebuilding the construction for each insert.
    /// </summary>
    private bool creatingConstructionObjects;


		/// <param name="view">[View2D.View]</param>
		/// <param name="doc">[BaseObject.Document]</param>
		/// <param name="name">[View.ViewMap.Name]</param>
		/// <param name="workingPlane">[View2D.WorkingPlane]</param>
		/// <param name="construction">[BViewConstruction.Construction]</param>
		public BViewConstruction(IView view, Document doc, string name, WorkingPlane workingPlane,
			Construction construction) : base(view, doc, name, workingPlane)
		{
      this.construction = construction;
      this.isDoor = construction.IsDoor;
		}


		/// <summary>
		///		Copy constructor.
		/// </summary>
		/// <param name="source"></param>
		public BViewConstruction(BViewConstruction source) : base(source)
		{
			this.construction = source.construction;
			this.isDoor = source.isDoor;
		}


		/// <summary>
		///		Initializes a new instance of the <i>BViewConstruction</i> class by serialization.
		/// </summary>
		/// <param name="info">
		///		The <see cref="SerializationInfo">SerializationInfo</see> information needed for deserialization
		///		of the object instance.
		/// </param>
		/// <param name="context">
		///		The <see cref="StreamingContext">StreamingContext</see> information needed for deserialization
		///		of the object instance.
		/// </param>
		protected BViewConstruction(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// Left null here because the object list is not yet connected; ReconstructReferences
			// rebuilds the construction from the deserialized objects, and the stored isDoor flag
			// seeds that rebuild.
			construction = null;
			this.isDoor = info.GetBoolean("isDoor");
		}



		#region ICustomTaskProvider implements
		/// <summary>
		///		Ursprünglich Tasks der Katalogelemente hinzufügen.
		/// </summary>
		/// <example>[Brivelin.PlugIns.Set81.ViewSupport.BViewCatalogElement.AddCustomTasks]</example>
		public bool AddCustomTasks(CustomTaskList customTasks)
		{
			if (customTasks == null) throw new BaseArgumentNullException("customTasks");

			customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuEditConstruction"),
				new EventHandler(MnuEditConstruction), Shortcut.None));

			return true;
		}
		#endregion


		/// <value>[BViewConstruction.Construction]</value>
		/// <summary>
		///		Gets the construction of this view.
		/// </summary>
		public Construction Construction
		{
			get { return construction; }
		}


		/// <value>[BViewConstruction.Path]</value>
		/// <summary>
		///		Gets or sets the name of the catalog element.
		/// </summary>
		public string Path
		{
			set { this.path = value; }
			get { return path; }
		}


    /// <value>[BViewConstruction.CreateConstructionObjects]</value>
    /// <summary>
    ///		Indicates whether the object creation processing of a construction
    ///		is still running in asynchronous mode or not.
    ///		
    ///		This is the case when the construction defined by the script execution
    ///		must now be displayed graphically.
    ///	</summary>
    public bool CreatingConstructionObjects
    {
      get { return creatingConstructionObjects; }
    }



		/// <example>[Brivelin.PlugIns.OpeningConstruction.BViewConstruction.CloneUndo]</example>
		/// <summary>
		///		<i>True copy</i> for undo operation only.
		/// </summary>
		/// <returns>A copy of this instance.</returns>
		public override object CloneUndo()
		{
			return new BViewConstruction(this);
		}


		#region IBaseObject implements
		/// <example>[Brivelin.PlugIns.OpeningConstruction.BViewConstruction.Clone]</example>
		/// <summary>
		///		Copy the complete <i>BView</i>.
		/// </summary>
		/// <returns>A complete copy of this instance.</returns>
		public override object Clone()
		{
			BViewConstruction clone = new BViewConstruction(this);
			clone.objectGuid = Guid.NewGuid();
			return clone;
		}
		#endregion



		#region ISerializationCallbackReceiver implements overrides
		/// <example>[Brivelin.PlugIns.OpeningConstruction.BViewConstruction.GetObjectData]</example>
		/// <summary>
		///		Implements the <see cref="ISerializable">ISerializable</see> interface and returns the data
		///		needed to serialize the object instance.
		/// </summary>
		/// <param name="info">
		///		The <see cref="SerializationInfo">SerializationInfo</see> information needed for serialization
		///		of the object instance.
		///	</param>
		/// <param name="context">
		///		The <see cref="StreamingContext">StreamingContext</see> information needed for serialization
		///		of the object instance.
		///	</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// Read from the isDoor field, which is kept in step with the construction and is
			// also set while the construction is still null.
			info.AddValue("isDoor", this.isDoor);
		}


		/// <example>[Brivelin.PlugIns.OpeningConstruction.BViewConstruction.OnReconstructReferences]</example>
		/// <summary>
		///		Event to connect to object after completed deserialization.
		///		
		///		The <i>Construction</i> is derived form the <see cref="objectList">objectList</see>.
		///</summary>
		public override void OnReconstructReferences()
		{
      base.OnReconstructReferences();
      // Runs after the base class has reconnected the object list, because the construction is
      // rebuilt by walking baseObjectList.
      this.ReconstructReferences();
		}


		/// <example>[Brivelin.PlugIns.OpeningConstruction.BViewConstruction.OnDeserializationFinished]</example>
		/// <summary>
		///		Event to connect to object after completed deserialization.
		///		
		///		Sets the view icon and recalculates the construction.
		///</summary>
		public override void OnDeserializationFinished()
		{
			base.OnDeserializationFinished();

      try
      {
        Icon icon = ResourceHelper.LoadIcon("icoConstructionTools", 16, 16);
        Form form = this.view.ViewMap.ViewForm;
        if (form != null)
          if (icon != null)
            form.Icon = icon;

        if (construction != null)
        {
          // Width and height follow the raster so the geometry is computed for the raster's
          // current size.
          construction.Width = construction.Raster.Width;
          construction.Height = construction.Raster.Height;
          construction.ComputeGeometry();
          // Full copy: after loading, every object must first reconnect its formula references to
          // the rebuilt construction before values are copied.
          this.UpdateConstructionParameters(true);
        }
      }
      catch (Exception ex)
      {
        // Failures are logged rather than rethrown so a faulty construction does not stop the rest
        // of the document from loading.
        Logging.Log(this, "OnDeserializationFinished", ex, LoggingType.Exception);
      }
		}
		#endregion


		/// <example>[Brivelin.PlugIns.Set81.ViewSupport.BViewCatalogElement.GetTypeName]</example>
		/// <summary>
		///		Returns the type name of this object.
		/// </summary>
		/// <param name="nameCase">
		///		One value out of <see cref="TypeNameCase">TypeNameCase</see>.
		///		The parameter only tells which <i>Case</i> of the typename the client wants to retrieve.
		///		It does not provide automatically the case of the typename, thus the plug-in has to do
		///		this itself.
		///</param>
		/// <returns>
		///		The type name in the appropriate case.
		///</returns>
		public override string GetTypeName(TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Default:
					return ResourceHelper.GetString("strConstruction");
				default:
					return base.GetTypeName(nameCase);
			}
		}


		/// <example>[Brivelin.PlugIns.Set81.ViewSupport.BViewCatalogElement.PreparePageDialog]</example>
		/// <summary>
		///		Add <see cref="System.Windows.Forms.Control.Text">Text</see> in <i>CyDlgFormFigure</i>.
		///	</summary>
		public override IList PreparePageDialog(CyDialogPageArgs args)
		{
			IList ctrlList = base.PreparePageDialog(args);
			// PreparePageDialog of the base class may return null, in which case no page dialog is
			// touched.
			if (ctrlList != null)	// Muss nicht instanziert sein!
				if (args.PageDialog != null)
					args.PageDialog.Text = ResourceHelper.GetString("strPlugInName");

			return ctrlList;
		}


		/// <example>[Brivelin.PlugIns.Set10.Project.ViewSupport.BViewProjectElement.CreateTreeImage]</example>
		/// <summary>
		///		Create an image for LDV presentation.
		///	</summary>
		/// <returns>An <see cref="Image">Image</see> derived from the bitmap.</returns>
		/// <remarks>
		///		The size of the image must be 40x25 pixels to fit inside the list box of the LDV.
		///	</remarks>
		public override Image CreateTreeImage()
		{
			return ResourceHelper.LoadBitmap("btnConstructionTools");
		}


		/// <example>[Brivelin.PlugIns.Set81.ViewSupport.BViewCatalogElement.OnAppliedData]</example>
		/// <summary>
		///		Notifies a child object that the routine <b>CyTorvolio3D.dll</b> applies data on the object.
		///	</summary>
		protected override void OnAppliedData(AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);


			// Set name
			View2DProperties viewProps = this.ViewProps;
			if (viewProps != null)
				construction.Name = viewProps.ObjectName;
		}


    #region Private methods
    internal void CreateConstructionObjects()
    {
      if ((this.objectDocument == null) ||
          (this.view == null) ||
          (this.view.ViewMap == null) ||
          (this.construction == null))
        return;

      // Disable view axis
      bool viewManEnabled = this.objectDocument.DisableAllViewMans(ViewManEnableToggleFlags.Unselect);
      // Set before the first insert and cleared in finally, so an exception during insertion never
      // leaves change notifications suppressed.
      this.creatingConstructionObjects = true;
      try
      {
        // Create AEC objects from construction
        if (! this.construction.IsComputed)
          this.construction.ComputeGeometry();

        // Insert raster
        RasterObject rasterObject = new RasterObject(this.objectDocument, this.construction.Raster);
        this.objectDocument.InsertExclusively(rasterObject, this.view.ViewMap, Document.UndoMode.DoNothing);

        // Insert frame
        FrameObject frameObject = new FrameObject(this.objectDocument, this.construction.Frame);
        this.objectDocument.InsertExclusively(frameObject, this.view.ViewMap, Document.UndoMode.DoNothing);

        // Insert elements of frame
        foreach (ElementBase element in this.construction.Frame.Elements)
        {
          ElementObject elementObject = new ElementObject(this.objectDocument, element);
          this.objectDocument.InsertExclusively(elementObject, this.view.ViewMap, Document.UndoMode.DoNothing);
        }

        // Insert casements
        foreach (Casement casement in this.construction.Casements)
        {
          CasementObject casementObject = new CasementObject(this.objectDocument, casement);
          this.objectDocument.InsertExclusively(casementObject, this.view.ViewMap, Document.UndoMode.DoNothing);

          // Insert elements of casement
          foreach (ElementBase element in casement.Elements)
          {
            ElementObject elementObject = new ElementObject(this.objectDocument, element);
            this.objectDocument.InsertExclusively(elementObject, this.view.ViewMap, Document.UndoMode.DoNothing);
          }
        }

        // Insert parameters
        foreach (Parameter parameter in this.construction.Parameters)
        {
          ParameterObject parameterObject = new ParameterObject(this.objectDocument, parameter);
          this.objectDocument.InsertExclusively(parameterObject, this.view.ViewMap, Document.UndoMode.DoNothing);
        }
      }
      finally
      {
        this.creatingConstructionObjects = false;
        // Enable view axis again
        if (viewManEnabled)
          this.objectDocument.EnableAllViewMans(true);
      }
    }


    internal void ReconstructReferences()
		{
			// With no construction yet (after deserialization) a new one is created; otherwise it
			// is cleared and refilled, keeping the same instance that other code may hold.
			if (construction == null)
				construction = new Construction(this.isDoor);
			else
			{
				construction.Clear(this.isDoor);
				construction.Name = this.ViewProps.ObjectName;
			}


			// Create construction clones
			foreach (IBaseObject baseObject in this.baseObjectList)
			{
				CasementObject casementObject = baseObject as CasementObject;
				if (casementObject != null)
				{
					Casement casement = casementObject.Casement.Clone() as Casement;
					casementObject.CasementReference = casement;
					construction.Casements.Add(casement);
				}
				else
				{
					ElementObject elementObject = baseObject as ElementObject;
					if (elementObject != null)
					{
						// Only mullions and transoms are added to the frame here; other element
						// kinds are skipped in this pass.
						if ((elementObject.Element is ElementFrameMullion) ||
							(elementObject.Element is ElementFrameTransom))
						{
							ElementFrame element = elementObject.Element.Clone() as ElementFrame;
							elementObject.ElementReference = element;
							construction.Frame.Elements.Add(element);
						}
					}
					else
					{
						FrameObject frameObject = baseObject as FrameObject;
						if (frameObject != null)
						{
							// The frame's displayed element list is emptied so CopyValuesFrom does
							// not carry the old elements into the construction's frame; it is
							// refilled at the end of this method.
							frameObject.Frame.Elements.Clear();
							frameObject.FrameReference = construction.Frame;
							construction.Frame.CopyValuesFrom(frameObject.Frame);
						}
						else
						{
							ParameterObject parameterObject = baseObject as ParameterObject;
							if (parameterObject != null)
							{
								Parameter parameter = parameterObject.Parameter.Clone() as Parameter;
								parameterObject.ParameterReference = parameter;
								construction.Parameters.Add(parameter);
							}
							else
							{
								RasterObject rasterObject = baseObject as RasterObject;
								if (rasterObject != null)
								{
									// Raster and frame are not cloned: the construction's own
									// instance becomes the reference, and the displayed values are
									// copied into it.
									rasterObject.RasterReference = construction.Raster;
									construction.Raster.CopyValuesFrom(rasterObject.Raster);
								}
							}
						}
          }
				}
			}


			// TypeName must be consistent
			construction.ReconstructReferences();
			construction.ValidateElementNames();


			// Copy all element info to frame (elements detected by LDV only)
			foreach (IBaseObject baseObject in this.baseObjectList)
			{
				FrameObject frameObject = baseObject as FrameObject;
				if (frameObject != null)
				{
					frameObject.Frame.Elements.AddRange(frameObject.FrameReference.Elements);
					break;
				}
			}
		}


		/// <summary>
		///		Update the owner construction with changed construction objects.
		///	</summary>
		internal void NotifyBaseObjectChanged(BaseObject senderObject)
		{
			bool viewManEnabled = this.objectDocument.DisableAllViewMans(ViewManEnableToggleFlags.Unselect);
			try
			{
				// Remove all construction objects from the view managers
				foreach (IBaseObject baseObject in this.baseObjectList)
				{
					if ((baseObject is CasementObject) ||
							(baseObject is ElementObject) ||
							(baseObject is FrameObject) ||
							(baseObject is ParameterObject) ||
							(baseObject is RasterObject))
						this.objectDocument.ViewManRemove(baseObject as BaseObject, false);
				}


				// FORMULAR dependency
				if (senderObject is RasterObject)
					this.UpdateParameters();
				else if(senderObject is ParameterObject)
					this.UpdateRaster();


				// Recalculate and update construction
				construction.Width = construction.Raster.Width;
				construction.Height = construction.Raster.Height;
				construction.ComputeGeometry();
				// Partial copy: references already exist, so only values are pushed to the
				// displayed objects.
				this.UpdateConstructionParameters(false);


				// Insert construction objects into the view managers again
				foreach (IBaseObject baseObject in this.baseObjectList)
					if ((baseObject is CasementObject) ||
						  (baseObject is ElementObject) ||
						  (baseObject is FrameObject) ||
						  (baseObject is ParameterObject) ||
						  (baseObject is RasterObject))
						this.objectDocument.ViewManInsert(baseObject as BaseObject, false);
			}
			finally
			{
				if (viewManEnabled)
					this.objectDocument.EnableAllViewMans(true);
			}
		}


		/// <summary>
		///		Copy raster parameters.
		/// </summary>
		private void UpdateParameters()
		{
			BaseObjectCollList deletedObjects = null;
			foreach (IBaseObject baseObject in this.baseObjectList)
			{
				ParameterObject parameterObject = baseObject as ParameterObject;
        if ((parameterObject != null) &&
            (parameterObject.IsRasterParameter) &&
            (parameterObject.ParameterReference != null))
				{
					// Parameter is not valid anymore!
					if (! parameterObject.ParameterReference.HasValidRasterNodes)
					{
						if (deletedObjects == null)
							deletedObjects = new BaseObjectCollList(1);
						deletedObjects.Add(parameterObject);
						continue;
					}

          // Check dependent parameter values
					Line2 baseLine = parameterObject.ParameterReference.CreateBaseLine();
          // The parameter length is taken from its base line between raster nodes, so it follows
          // the new raster.
          parameterObject.ParameterReference.Length = baseLine.Length;

					// Copy Values
					parameterObject.Parameter.CopyValuesFrom(parameterObject.ParameterReference);
				}
			}

			// Remove deleted parameters
			if (deletedObjects != null)
				foreach (IBaseObject baseObject in deletedObjects)
					objectDocument.Remove(baseObject as BaseObject, Document.UndoMode.IsSet);
		}


		/// <summary>
		///		Valid parameters and copy raster properties.
		/// </summary>
		private void UpdateRaster()
		{
			foreach (IBaseObject baseObject in this.baseObjectList)
			{
				RasterObject rasterObject = baseObject as RasterObject;
				if (rasterObject != null)
				{
					// The raster reference takes the construction's parameter values before they
					// are copied to the displayed raster.
					rasterObject.RasterReference.ApplyParameters(construction.Parameters);
					rasterObject.Raster.CopyValuesFrom(rasterObject.RasterReference);
				}
			}
		}


    /// <summary>
    /// fullCopy also reconnects each object's formula references to the construction; it is needed
    /// only after the construction was rebuilt, as on load.
    /// </summary>
    private void UpdateConstructionParameters(bool fullCopy)
    {
			foreach (IBaseObject baseObject in this.baseObjectList)
			{
				CasementObject casementObject = baseObject as CasementObject;
				if (casementObject != null)
				{
          // FORMULAR dependency
          if (fullCopy)
            casementObject.Casement.ReconstructReferences(construction);
        
          // Copy values
					if (string.IsNullOrEmpty(casementObject.Casement.Name))
						casementObject.Casement.Name = casementObject.CasementReference.Name;
 					casementObject.Casement.Shape.CopyValuesFrom(casementObject.CasementReference.Shape);
 					casementObject.Casement.Filling.Shape.CopyValuesFrom(casementObject.CasementReference.Filling.Shape);
					// Only the computed results of the bar arrangement are copied, not its
					// settings.
					casementObject.Casement.Filling.BarArrangement.CopyResultsFrom(casementObject.CasementReference.Filling.BarArrangement);
				}
				else
				{
					ElementObject elementObject = baseObject as ElementObject;
					if (elementObject != null)
					{
            // FORMULAR dependency
            if (fullCopy)
              elementObject.Element.ReconstructReferences(construction.Frame);

						// Copy values
						elementObject.Element.Edge1.CopyValuesFrom(elementObject.ElementReference.Edge1);
						elementObject.Element.Edge2.CopyValuesFrom(elementObject.ElementReference.Edge2);
					}
					else
					{
						FrameObject frameObject = baseObject as FrameObject;
						if (frameObject != null)
						{
							// FORMULAR dependency
							if (fullCopy)
								frameObject.Frame.ReconstructReferences(construction);

							// Copy values
							frameObject.Frame.Shape.CopyValuesFrom(frameObject.FrameReference.Shape);
						}
						else
						{
							RasterObject rasterObject = baseObject as RasterObject;
							if (rasterObject != null)
							{
								// FORMULAR dependency
								if (fullCopy)
									rasterObject.Raster.ReconstructReferences(construction);
                    
								// Copy values
								rasterObject.Raster.CopyValuesFrom(rasterObject.RasterReference);
							}
							else
							{
								ParameterObject parameterObject = baseObject as ParameterObject;
								if (parameterObject != null)
								{
									// FORMULAR dependency
									if (fullCopy)
										parameterObject.Parameter.ReconstructReferences(construction);
								}
							}
						}
					}
				}
      }
    }



		/// <example>[Brivelin.PlugIns.OpeningConstruction.BViewConstruction.MnuEditConstruction]</example>
		/// <summary>
		///		Shows a dialog to edit <i>ConstructionElements</i>.
		///	</summary>
		private void MnuEditConstruction(object sender, EventArgs e)
		{
      using (ConstructionProperties dialog = new ConstructionProperties(this.construction))
			if (dialog.ShowDialog(Torvolio.CyCore.Application.MDIWindow) == DialogResult.OK)
			{
				// InitializeUpdate and FinalizeUpdate bracket the changes; FinalizeUpdate is
				// skipped if anything in between throws.
				bool viewManEnabled = this.InitializeUpdate();

        // Copy construction properties
        this.construction.IsDoor = dialog.Construction.IsDoor;
				this.construction.Name = dialog.Construction.Name;
        this.construction.Profiles.CopyValuesFrom(dialog.Construction.Profiles);
        // Door flag and profiles change element types and names, so references are resolved again
        // before the rebuild.
        this.construction.ReconstructReferences();
        // Keeps the stored door flag in step so it is saved and used when the construction is
        // rebuilt.
        this.isDoor = this.construction.IsDoor;

        // Update view caption
				View2DProperties viewProps = this.ViewProps;
				if (viewProps != null)
				{
					viewProps.ObjectName = this.construction.Name;
					base.OnAppliedData(null);
				}

        // The view itself is the sender, so neither UpdateParameters nor UpdateRaster runs; only
        // the geometry is recomputed.
        this.NotifyBaseObjectChanged(this);
				this.FinalizeUpdate(viewManEnabled);
			}
		}
		#endregion
	}
}
