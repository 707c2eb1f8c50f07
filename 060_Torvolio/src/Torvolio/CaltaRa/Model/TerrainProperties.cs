using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Infragistics.Win;
using Torvolio.CaltaRa;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Controls;
using Torvolio.CyCore.Tools;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.PrilaZo.Configuration;


namespace Torvolio.CaltaRa.Model
{
	/// <summary>
	/// Terrain settings holding a base height. The value is serialized and stored as a user
	/// default, both under the key "BaseHeight".
	/// </summary>
	[Serializable]
	public class TerrainProperties : BaseProperties,
		ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		private double baseHeight;


		public TerrainProperties() :
			base(typeof(BTerrain), 0)
		{
		}


		/// <summary>
		/// Copy constructor used by Clone. It copies the base height after the base part.
		/// </summary>
		public TerrainProperties(TerrainProperties source) : base(source)
		{
			if (source == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException("source", "Trying to initialize a 'TerrainProperties' object using a null reference.");
			}
			this.baseHeight = source.baseHeight;
		}


		protected TerrainProperties(SerializationInfo info, StreamingContext context) :
			base(info, context)
		{
			// The key must match the one written in GetObjectData.
			this.baseHeight = (double)info.GetValue("BaseHeight", typeof(double));
		}


		public override void CopyValuesTo(Torvolio.CyGUI.Base.CyDialogData destination)
		{
			if (destination == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentNullException("destination");
			}
			// Copying onto itself is a no-op. Only the base height is copied by this method.
			if (destination == this)
			{
				return;
			}
			TerrainProperties props = destination as TerrainProperties;
			if (props == null)
			{
				throw new Torvolio.PrilaZo.BaseArgumentException("Parameter has not type 'TerrainProperties'.", "destination");
			}
			props.baseHeight = this.baseHeight;
		}


		#region ICyDialogPageProvider Members

		/// <summary>
		/// Adds pages to a property browse window or interactive tool.
		/// </summary>
		/// <param name="args">
		/// An AddDialogPagesArgs which stores proceeding information and allows
		/// access to the page provider object.
		/// </param>
		/// <returns>
		/// True if the function was performed successfully else false.
		/// </returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs e = new AddDialogPagesEventArgs(args);
			// Adding and added events fire back to back. Handlers of these events supply the
			// actual pages.
			this.FireAddingDialogPages(e);
			this.FireAddedDialogPages(e);
			return true;
		}

		#endregion ICyDialogPageProvider Members


		#region ICyDialogDefaultsProvider Members

		/// <summary>
		/// Reads default settings from a passed CyConfigCategory object and
		/// applies if to this objects base properties.
		/// </summary>
		/// <param name="eventArgs">
		/// Contains the values for the defaults to read.
		/// </param>
		/// <returns>
		/// True if the method was performed successfully else false.
		/// </returns>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			bool result = true;
			CyConfigCategory config = eventArgs.ConfigCategory;
			// A null category leaves the height unchanged and still returns true.
			if (config != null)
			{
				CyConfigOption option;
				option = config.Options["BaseHeight"];
				if (option != null && option.Value != null)
				{
					// The stored value must be a boxed double; any other type throws
					// InvalidCastException.
					this.baseHeight = (double)option.Value;
					return result;
				}
				// A missing option, or one without a value, resets the height to 0.
				this.baseHeight = 0.0;
			}
			return result;
		}


		/// <summary>
		/// Writes the user defaults to a passed CyConfigCategory object.
		/// </summary>
		/// <param name="eventArgs">
		/// Contains the values for the defaults to write.
		/// </param>
		/// <returns>
		/// True if the method was performed successfully else false.
		/// </returns>
		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory config = eventArgs.ConfigCategory;
			if (config != null)
			{
				CyConfigOption option;
				option = config.Options["BaseHeight", true];
				if (option != null)
				{
					option.Value = this.baseHeight;
				}
				// The result is whether persisting succeeded. Without a category nothing is
				// written and false is returned.
				return config.Configuration.PersistChanges();
			}
			return false;
		}

		#endregion ICyDialogDefaultsProvider Members


		public override object Clone()
		{
			return new TerrainProperties(this);
		}


		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("BaseHeight", this.baseHeight);
		}


		public double BaseHeight
		{
			get
			{
				return this.baseHeight;
			}
			set
			{
				this.baseHeight = value;
			}
		}

	}
}
