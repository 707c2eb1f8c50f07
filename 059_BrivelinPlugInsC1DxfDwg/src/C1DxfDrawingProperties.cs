/*
 * Keeps the X and Y scale factors of an imported drawing symbol and moves them between instances,
 * serialized streams and configuration defaults. CopyTree is the one place that copies both
 * factors, and it is used by the copy constructor, by CopyValuesTo and so by Clone. Serialization
 * and the configuration defaults both use the keys "ScaleX" and "ScaleY". UpdateScaling derives
 * the factors from the parent symbol's bounding box and a requested size.
 */
using System;
using System.Windows.Forms;

using Brivelin.CyCore.UndoRedo;

using Brivelin.CyGUI.Base;
using Brivelin.CyCore.GUI.Controls;

using Brivelin.CyCore;
using Brivelin.PrilaZo;
using Brivelin.PrilaZo.Configuration;

using Brivelin.CyMath;
using Brivelin.CyMath.Geo2D;

using Brivelin.CyCore.Graphics2D;

using Brivelin.CyCore.Settings;

using MelviZa.SymbolObjects;



namespace Brivelin.Plugins.C1DxfDwg
{
	[Serializable]
	public class C1DxfDrawingProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		private double scaleX;
		private double scaleY;

		/// <summary>
		/// Ties these properties to the drawing symbol type and starts both axes at a neutral scale
		/// of 1.0.
		/// </summary>
		public C1DxfDrawingProperties() : base(typeof(C1DxfDrawingSymbol))
		{
			scaleX = 1.0;
			scaleY = 1.0;
		}

		public C1DxfDrawingProperties(C1DxfDrawingProperties source) : base(source)
		{
			if(source == null)
				throw new BaseArgumentNullException("source", "Source properties must not be null");

			// The base constructor receives the source first, then CopyTree copies both scale
			// factors.
			source.CopyTree(this);
		}

		/// <summary>
		/// Reads the factors under the same keys GetObjectData writes; a stream lacking either key
		/// makes GetDouble throw.
		/// </summary>
		protected C1DxfDrawingProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
		{
			scaleX = info.GetDouble("ScaleX");
			scaleY = info.GetDouble("ScaleY");
		}

		public double ScaleX
		{
			get { return scaleX; }
			set { scaleX = value; }
		}
		public double ScaleY
		{
			get { return scaleY; }
			set { scaleY = value; }
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if(destination == null)
				throw new BaseArgumentNullException("destination");

			// Copying onto itself does nothing, and any destination of another type throws.
			if(destination == this)
				return;
				
			C1DxfDrawingProperties bprops = destination as C1DxfDrawingProperties;
			if(bprops == null)
				throw new BaseArgumentException("Destination is not of type 'C1DxfProperties'");

			CopyTree(bprops);							
		}
		
		/// <summary>
		/// Adds no dialog pages and returns false only when args is null.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if(args == null)
				return false;

			return true;
		}
		
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory config = eventArgs.ConfigCategory;
			if(config == null)
				return false;
				  
 			// A missing option or a null value leaves the current factor unchanged, so each axis
 			// falls back on its own.
 			CyConfigOption option = config.Options["ScaleX"];
            if(option != null)
            {
				if(option.Value != null)
					scaleX = (double)option.Value;
            }
         	
 			option = config.Options["ScaleY"];
            if(option != null)
            {
				if(option.Value != null)
					scaleY = (double)option.Value;
            }

			return true;		
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{						
			CyConfigCategory config = eventArgs.ConfigCategory;
			if(config == null)
				return false;
				  
 			// Looks up each option with a second argument of true and skips any null result; the
 			// method returns whether the configuration persisted the changes.
 			CyConfigOption option = config.Options["ScaleX", true];
            if(option != null)
				option.Value = scaleX;

 			option = config.Options["ScaleY", true];
            if(option != null)
				option.Value = scaleY;
				
			return config.Configuration.PersistChanges();
		}


		public override object Clone()
		{
			return new C1DxfDrawingProperties(this);
		}
		
		private bool disposed = false;

		protected override void Dispose(bool disposing)
		{
			try
			{
				// The flag only records that disposal ran; the finally block makes sure the base
				// is disposed even if this step throws.
				if(!disposed)
				{
					disposed = true;
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			base.GetObjectData(info, context);

			info.AddValue("ScaleX", scaleX);
			info.AddValue("ScaleY", scaleY);
		}
		
		
		/// <summary>
		/// Sets each factor so the parent's drawing content spans the given size: a 200 by 50 box
		/// with width 100 and height 100 gives scaleX 0.5 and scaleY 2. Nothing changes when the
		/// parent isn't a BSymbol, has no objects or has an empty box; otherwise the dialog is
		/// asked to refresh.
		/// </summary>
		public void UpdateScaling(double width, double height)
		{
			BSymbol drw = Parent as BSymbol;
			if(drw != null)
			{
				if( drw.V2DObjects != null)
				{
					BBox2 boundingBoxZ = drw.V2DObjects.GetBoundingBox();
					
					if(!boundingBoxZ.IsEmpty)
					{
						scaleX = width / boundingBoxZ.Width;
						scaleY = height / boundingBoxZ.Height;
						
						 FireUpdateDialog(null);
					}
				}
			}
		}

		private void CopyTree(C1DxfDrawingProperties destination)
		{
			destination.scaleX = scaleX;
			destination.scaleY = scaleY;
		}
	}
}
