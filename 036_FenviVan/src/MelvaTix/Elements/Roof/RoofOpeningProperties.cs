using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo;
using System;
using System.Runtime.Serialization;


namespace FenviVan.MelvaTix.Elements.Roof
{
	/// <summary>
	/// Roof opening property class.
	/// </summary>
	[Serializable]
	public class RoofOpeningProperties : AECRoofPartialProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region Private Members

		/// <summary>
		/// Kontur-Polygon der Öffnung
		/// </summary>
		private Poly3 contourPolygon = null;
		#endregion

		#region Constructors

		/// <summary>
		/// Creates a new 'RoofOpeningProperties'.
		/// </summary>
		public RoofOpeningProperties()
			: base(typeof (RoofOpening), 0, false)
		{
		}

		/// <summary>
		/// Creates a new 'RoofOpeningProperties'.
		/// </summary>
		/// <param name="source">Source 'CyDialogData' object.</param>
		public RoofOpeningProperties(RoofOpeningProperties source) : base(source)
		{
			RoofOpeningProperties.CopyValues(this, source);
		}

		/// <summary>
		/// Constructor for deserialization handling.
		/// </summary>
		/// <param name="info">Serialization information.</param>
		/// <param name="context">Streaming context.</param>
		protected RoofOpeningProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			// The contour is read under the key "ContourPolygon"; this key must match
			// GetObjectData.
			this.contourPolygon = info.GetValue("ContourPolygon", typeof (Poly3)) as Poly3;
		}
		#endregion

		#region Private Functions

		/// <summary>
		/// Copies the values of the source to the destination instance.
		/// </summary>
		/// <param name="destination">Destination trace style.</param>
		/// <param name="source">Source trace style.</param>
		private static void CopyValues(RoofOpeningProperties destination, RoofOpeningProperties source)
		{
			// The destination is reset first, so a null source contour clears the destination
			// instead of keeping an old polygon.
			destination.contourPolygon = null;

			if (source.contourPolygon != null)
			{
				// The polygon is cloned so the two property objects never share a contour
				// instance.
				destination.contourPolygon = source.contourPolygon.Clone() as Poly3;
			}
		}
		#endregion

		#region CyDialogData Members

		/// <summary>
		/// Kopiert alle Daten von diesem nach destination.
		/// </summary>
		/// <param name="destination">Target trace style.</param>
		/// <exception cref="ArgumentNullException"><paramref name="destination"/> is a null reference.</exception>
		/// <exception cref="ArgumentException"><paramref name="destination"/> has not type 'RoofDraggingProperties'.</exception>
		public override void	CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination"); 
			}

			// Copying onto itself is a no-op; CopyValues would otherwise set the contour to null
			// before reading it.
			if (destination == this)
			{
				return;
			}

			RoofOpeningProperties destination2 = destination as RoofOpeningProperties;

			if (destination2 == null)
			{
				throw new BaseArgumentException("Parameter has not type 'RoofDraggingProperties'.", "destination");
			}

			// Base-class values are copied before this class's contour.
			base.CopyValuesTo(destination);

			RoofOpeningProperties.CopyValues(destination2, this);
		}

		/// <summary>
		/// Kopiert alle gültigen Daten von der source-Vorlage nach diesem.
		/// </summary>
		/// <param name="source">Source trace style.</param>
		/// <exception cref="ArgumentNullException"><paramref name="source"/> is a null reference.</exception>
		/// <exception cref="ArgumentException"><paramref name="source"/> has not type 'RoofDraggingProperties'.</exception>
		public override void	CopyValuesFrom(CyDialogData source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source"); 
			}

			// Copying from itself is a no-op; CopyValues would otherwise null the contour before
			// cloning it.
			if (source == this)
			{
				return;
			}

			RoofOpeningProperties source2 = source as RoofOpeningProperties;

			if (source2 == null)
			{
				throw new BaseArgumentException("Parameter has not type 'RoofDraggingProperties'.", "source");
			}

			base.CopyValuesFrom(source);

			RoofOpeningProperties.CopyValues(this, source2);
		}
		#endregion

		#region ICyDialogPageProvider Members

		/// <summary>
		/// Adds all dialog pages of a trace style dialog.
		/// </summary>
		/// <param name="args">Dialog page arguments.</param>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			try
			{
				AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

				// Adding and added events are fired one after another; this class adds no pages of
				// its own between them.
				base.FireAddingDialogPages(eventArgs);
				base.FireAddedDialogPages(eventArgs);

				return true;
			}
			catch (Exception exc)
			{
				Logging.Log(this, exc.StackTrace, LoggingType.Error);

				// Errors are logged and reported as false instead of being thrown into the dialog
				// code.
				return false;
			}
		}
		#endregion

		#region CyDialogDefaultsProvider Members

		/// <summary>
		/// Sets the default settings to the current instance.
		/// </summary>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			base.ReadDefaults(eventArgs);

			bool result = true;

			// A missing config category still applies the system defaults below; it only makes the
			// result false.
			if (eventArgs.ConfigCategory == null)
			{
				result = false;
			}

			// System-defaults...

			if (this.materials.Count == 0)
			{
				// Default materials are only created when none exist, so materials read from the
				// defaults are kept.
				this.CreateDefaultMaterials();
			}
			return result;
		}

		/// <summary>
		/// Write all settings to persistent.
		/// </summary>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			base.WriteDefaults(eventArgs);

			bool result = true;

			// Nothing is written beyond the base class; the result only reports whether a config
			// category was given.
			if (eventArgs.ConfigCategory == null)
			{
				result = false;
			}

			return result;
		}
		#endregion

		#region Public Functions

		/// <summary>
		/// Create a new instance with the same properties values.
		/// </summary>
		/// <returns>New object.</returns>
		public override Object Clone()
		{
			return new RoofOpeningProperties(this);
		}

		/// <summary>
		/// Returns the serialization information for the given instance.
		/// </summary>
		/// <param name="info">Target data.</param>
		/// <param name="context">Streaming context.</param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);

			// The key must match the one read in the deserialization constructor.
			info.AddValue("ContourPolygon", this.contourPolygon);
		}
		#endregion

		#region Public Properties

		public Poly3 ConturPolygon
		{
			get
			{
				// The getter can return null; the contour is only set through this property or by
				// copying.
				return this.contourPolygon;
			}
			set
			{
				// The polygon is stored by reference, not copied.
				this.contourPolygon = value;
			}
		}
		#endregion
	}
}
