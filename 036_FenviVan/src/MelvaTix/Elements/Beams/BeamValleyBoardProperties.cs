using System;

using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyCore.Tools;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;


using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.CyVisu;

using Torvolio.CySolid;

using Torvolio.CyNcStruct;
using Torvolio.CyNcStruct.Lib3D;

using Torvolio.CaltaRa.Elements;

using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Dialogs;




namespace FenviVan.MelvaTix.Elements.Beams
{
	/// <summary>
	/// Settings of a valley board. Height, width, CutAlong and EditionHeight live as attributes on
	/// the element node, not in fields. Only CutAlong and EditionHeight go through the dialog
	/// defaults.
	/// </summary>
	[Serializable()]
	public class BeamValleyBoardProperties : AECNcNodeElementProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// Constructor with default values.
        /// </summary>
		public BeamValleyBoardProperties(Type baseObjectType, Boolean createDefaultMaterials)
			:base(baseObjectType, 0, createDefaultMaterials)
        {
            // default values:
            Height = 0.3;
            // Defaults are 0.3 high and 0.06 wide, in model length units.
            Width = 0.06;
        }
		public BeamValleyBoardProperties(BeamValleyBoardProperties source) : base(source)
        {
			// The base copy runs first, then CopyValuesFrom applies this class's own values on
			// top.
			CopyValuesFrom(source);
		}
		/// <summary>
		/// Node-bound copy: the base constructor does all the work, and this class adds nothing.
		/// </summary>
		public BeamValleyBoardProperties(BeamValleyBoardProperties source, NcNode ncNode) : base(source, ncNode)
        {
        }

        /// <summary>
        /// Own values are node attributes, so nothing extra is read from the stream here.
        /// </summary>
        protected BeamValleyBoardProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
        /// <summary>
        /// Get the object data to serialize
        /// </summary>
        /// <param name="info">Receives the serialization data</param>
        /// <param name="context">Reveived the context information that represents the source and destination of
        /// this object</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
          // Nothing extra is written, matching the deserialization constructor.
          base.GetObjectData(info, context);
        }

		/// <summary>
		/// Clone the properties.
		/// </summary>
		/// <returns>Returns a clone of the properties.</returns>
		public override object Clone()
		{
			return new BeamValleyBoardProperties(this);            
		}

		private static void CopyProperties(BeamValleyBoardProperties destination, BeamValleyBoardProperties source, bool copyAll)
		{
		}
		private static void CopyProperties(BeamValleyBoardProperties destination, BeamValleyBoardProperties source)
		{
			CopyProperties(destination, source, true);
		}
		/// <summary>
        /// Copy all values from this object to the given destination.
        /// </summary>
        /// <param name="destination">A reference to the destination object.</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if(destination == null) {
                throw new BaseArgumentNullException("destination");
            }
            // Copying onto itself is a no-op.
            if(destination == this) {
                return;
            }

            BeamValleyBoardProperties prop = destination as BeamValleyBoardProperties;
            if(prop == null) {
                throw new BaseArgumentException("Parameter has not type 'BeamValleyBoardProperties'.", "destination");
            }

            // The base values are copied first, then the values of this type.
            base.CopyValuesTo(destination);
            CopyProperties(prop, this);
        }

		public override void CopyValuesFrom(CyDialogData source)
        {
            if(source == null) {
                throw new BaseArgumentNullException("source");
            }
            if(source == this) {
                return;
            }

			// The "as" cast yields null for a foreign type, and that is reported as an argument
			// error.
			BeamValleyBoardProperties prop = source as BeamValleyBoardProperties;
            if(prop == null) {
                throw new BaseArgumentException("Parameter has not type 'BeamValleyBoardProperties'.", "source");
            }

            base.CopyValuesFrom(source);
            CopyProperties(this, prop);
    	}

		/// <summary>
		/// Read the default properties
		/// </summary>
		/// <param name="eventArgs">Supplies additional information</param>
		/// <returns>Returns true if values are successfully readed.</returns>
		public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			try
			{
				// The base reads first. The result returned reflects only whether this class found
				// a config category.
				base.ReadDefaults(eventArgs);

				CyConfigCategory config = eventArgs.ConfigCategory;
				bool result = true;
				if (config != null)
				{
					CyConfigOption option;

					// The type check makes a missing value or a non-bool value fall back to false
					// instead of throwing.
					option = config.Options["CutAlong"];
					if (option != null && option.Value != null && option.Value is bool)
					{
						CutAlong = (bool)option.Value;
					}
					else
					{
						CutAlong = false;
					}
					// A missing value or a non-double value falls back to 0.0.
					option = config.Options["EditionHeight"];
					if (option != null && option.Value != null && option.Value is double)
					{
						EditionHeight = (double)option.Value;
					}
					else
					{
						EditionHeight = 0.0;
					}
				}
				else
				{
					// Without a config category the properties stay unchanged and false is
					// returned.
					result = false;
				}
				return result;
			}
			catch(Exception ex)
			{
				// Any exception is logged with its stack trace and reported as false, never
				// rethrown.
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return false;
			}
		}

		/// <summary>
		/// Write the default properties
		/// </summary>
		/// <param name="eventArgs">Supplies additional information</param>
		/// <returns>Returns true if values are successfully wrote.</returns>
		public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			try
			{
				base.WriteDefaults(eventArgs);
				bool result = true;
				CyConfigCategory config = eventArgs.ConfigCategory;
				if (config != null)
				{
					CyConfigOption option;
					// A missing option is created, and its value is then overwritten.
					option = config.Options["CutAlong", true];
					if (option != null)
					{
						option.Value = CutAlong;
					}
					option = config.Options["EditionHeight", true];
					if (option != null)
					{
						option.Value = EditionHeight;
					}
				}
				else
				{
					result = false;
				}
				return result;
			}
			catch(Exception ex)
			{
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				return false;
			}
		}
		#region ICyDialogPageProvider Members

		/// <summary>
		/// Add all dialog pages determined by the provider to the given arguments.
		/// </summary>
		/// <param name="args">Reference to the arguments object where to add all dialog pages.</param>
		/// <returns>Returns true, if this method was executed successful.</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			// Pages are contributed entirely by event handlers. The "adding" event fires before
			// the "added" event, and true is always returned.
			AddDialogPagesEventArgs argsAdd = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(argsAdd);
			FireAddedDialogPages(argsAdd);
			return true;
		}

		#endregion
		/// <summary>
		/// A valley board gives no cross-section reference: refPoint is -1, the matrix is null, and
		/// the method returns false.
		/// </summary>
		public override bool GetCrosssectionInfo(out int refPoint, out Matrix34 localAxisMatrix)
		{
			refPoint = -1;
			localAxisMatrix = null;
			return false;
		}
		/// <summary>
		/// Get/set the cut along attribute.
		/// </summary>
		public bool CutAlong
		{
			get
			{
				try
				{
					bool value = false;
					// An unset attribute reads as false. Read errors are logged and also read as
					// false.
					if (mNode.Attributes.GetValue("CutAlong", ref value))
					{
						return value;
					}
					return false;
				}
				catch(Exception ex)
				{
					Logging.Log(this, ex.StackTrace, LoggingType.Error);
					return false;
				}
			}
			set
			{
				try
				{
					// A write failure is only logged, so the caller is never told about it.
					mNode.Attributes.SetValue("CutAlong", value, false);
				}
				catch(Exception ex)
				{
					Logging.Log(this, ex.StackTrace, LoggingType.Error);
				}
			}
		}

		/// <summary>
		/// Get/set the EditionHeight attribute.
		/// </summary>
		public double EditionHeight
		{
			get
			{
				try
				{
					double value = 0.0;
					// An unset attribute or an unreadable one reads as 0.0.
					if (mNode.Attributes.GetValue("EditionHeight", ref value))
					{
						return value;
					}
					return 0.0;
				}
				catch(Exception ex)
				{
					Logging.Log(this, ex.StackTrace, LoggingType.Error);
					return 0.0;
				}
			}
			set
			{
				try
				{
					// A write failure is only logged and then swallowed.
					mNode.Attributes.SetValue("EditionHeight", value, false);
				}
				catch(Exception ex)
				{
					Logging.Log(this, ex.StackTrace, LoggingType.Error);
				}
			}
		}

	}
}
