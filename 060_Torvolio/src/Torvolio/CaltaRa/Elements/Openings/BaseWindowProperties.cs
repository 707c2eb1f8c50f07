/*
 * Holds the properties of a plain window opening and adds no stored values of its own to
 * OpeningObjectProperties. Copying, cloning, dialog defaults and serialization go to the base
 * after type and null checks. The class itself supplies the dialog preview, building a BaseWindow
 * on the first preview call and updating it afterwards. It also resolves the object file against
 * the window file category.
 */
using System;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;
using Torvolio.CyMath;
using Torvolio.CyGUI.Base;
using Torvolio.Preview;
using Torvolio.CyVisu.Public;

namespace Torvolio.CaltaRa.Elements.Openings
{
	[Serializable()]
	public class BaseWindowProperties : OpeningObjectProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider, ICyDialogPreviewProvider
	{
		
		#region private params
		private TorvolioPreview preview3D;
		private BaseWindow previewObj;
		#endregion
		
		#region constructor

		public BaseWindowProperties() : base(typeof(BaseWindow), 0)
		{
			// no additional properties
		}
		
		/// <summary>
		/// Only the base copies values; the source's preview fields are not taken over, so a clone
		/// starts without a preview.
		/// </summary>
		public BaseWindowProperties(BaseWindowProperties source) : base(source)
		{
			if (source == null)
				throw new BaseArgumentNullException("source");
		}
		#endregion

		#region deserialisation-constructor

		protected BaseWindowProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
		{
			
		}
		#endregion
		
		#region public methods
		
		/// <summary>
		/// Passing the same instance returns at once and any other type throws; after that only the
		/// base values are copied, as this class has none of its own.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
				throw new BaseArgumentNullException("destination");
			
			if (destination == this)
				return;
			
			BaseWindowProperties destProperties = destination as BaseWindowProperties;
			if (destProperties == null)
				throw new BaseArgumentException("Parameter has not type 'BaseWindowProperties'.", "destination");
			
			base.CopyValuesTo(destination);
		}
		#endregion
		
		#region ICyDialogPageProvider Member
		
		/// <summary>
		/// Only raises the adding and added events with a single args object, and always reports
		/// true.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
			
			this.FireAddingDialogPages(eventArgs);
			
			this.FireAddedDialogPages(eventArgs);
			
			return true;
		}
		#endregion

		#region ICyDialogDefaultsProvider Member
		
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			return base.ReadDefaults(eventArgs);
		}
		
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			return base.WriteDefaults(eventArgs);
		}
		#endregion
		
		#region ICyDialogPreviewProvider Member
		
		public TorvolioPreview Preview3D
		{
			get { return this.preview3D;}
			set { this.preview3D = value;}
		}

		public object PreviewObject
		{
			get { return this.previewObj;}
		}
		
		/// <summary>
		/// Does nothing without a Preview3D. The first call creates a BaseWindow and later calls
		/// apply the current values to it; then the scene contents are replaced with its
		/// visualization and everything is shown.
		/// </summary>
		public void CreatePreviewObject()
		{
			if (this.preview3D != null)
			{
				// no object was created yet
				if (this.previewObj == null)			
				{
					this.previewObj = new BaseWindow(null, null, null, Vector3.negativeUnitY, DialogDataObjects, true);
				}
				// update the existing object
				else
				{
					this.previewObj.ApplyDataToObject(this, null);
				}

				// Vorherige Preview-Objekte entfernen
				this.preview3D.Scene.ClearScene();
				this.preview3D.Scene.AddObject(this.previewObj.GetVisualizationObject());
				this.preview3D.ShowAll();
			}
		}
		

		/// <summary>
		/// Works like CreatePreviewObject, but passes the change args to ApplyDataToObject and ends
		/// with Refresh.
		/// </summary>
		public void UpdatePreviewObject(CyDialogChangeEventArgs eventArgs)
		{
			if (this.preview3D != null)
			{
				if (this.previewObj == null)			
				{
					this.previewObj = new BaseWindow(null, null, null, Vector3.negativeUnitY, DialogDataObjects, true);
				}
				
				// update the existing object
				else
				{
					this.previewObj.ApplyDataToObject(this, eventArgs);
				}

				// Vorherige Preview-Objekte entfernen
				this.preview3D.Scene.ClearScene();
				this.preview3D.Scene.AddObject(this.previewObj.GetVisualizationObject());
				this.preview3D.Refresh();
			}
			
		}
		#endregion

		#region ICloneable Member
		
		public override object Clone()
		{
			return new BaseWindowProperties(this);
		}
		#endregion

		#region properties
		
		/// <summary>
		/// Handles paths the same way as the roof window ObjectFile, using the Windows file
		/// category. Paths are absolute on read and relative on write when possible, and files that
		/// do not exist are ignored.
		/// </summary>
		[AssignableProperty(typeof(ResourceHelper), "strObjectFile", AssignablePropertyType.Geometry)]
		public override string ObjectFile
			{
				get
				{
					IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.Windows];
					if (category != null)
						return category.DefaultPaths.GetAbsolutePath(this.objectFile);
					return this.objectFile;
				}
				set
				{
					if (System.IO.File.Exists(value))
					{
						IFileTypeCategory category = IOManager.IOCategories[AECCategoryType.Windows];
						if (category != null)
						{
							this.objectFile = category.DefaultPaths.GetRelativePath(value);
							if (this.objectFile == null)
								this.objectFile = value;
						}
						else
						{
							this.objectFile = value;
						}
					}						
				}
			}
			

			#endregion
	}
}
