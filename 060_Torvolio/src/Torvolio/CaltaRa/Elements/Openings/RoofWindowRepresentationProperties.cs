/*
 * Holds the representation settings for roof-window openings and adds no fields of its own to
 * OpeningRepresentationProperties. Construction registers BaseRoofWindow with sub-type 0. Copying
 * and cloning go through the base class after a type check. The defaults methods let the base
 * class work first, then report whether a configuration category was supplied; writing also
 * persists the configuration.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CaltaRa.Elements.Openings
{
	[Serializable]
	public class RoofWindowRepresentationProperties : OpeningRepresentationProperties, ICyDialogPageProvider
	{
		#region Construction/Destruction
		public RoofWindowRepresentationProperties()
			: base(typeof(BaseRoofWindow), 0)
		{
		}

		/// <summary>
		/// The copy goes through the base constructor, which runs before the null check in the
		/// body.
		/// </summary>
		public RoofWindowRepresentationProperties(RoofWindowRepresentationProperties source)
			: base(source)
		{
			if (source == null)
			{
				throw new BaseArgumentNullException("source");
			}

		}

		#endregion

		#region (De)Serilaization

		protected RoofWindowRepresentationProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{

		}

		#endregion

		#region CyDialogData Overrides

		/// <summary>
		/// Copying onto itself does nothing, and any destination that is not a
		/// RoofWindowRepresentationProperties is rejected before the base class copies values.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this)
			{
				return;
			}

			RoofWindowRepresentationProperties dest = destination as RoofWindowRepresentationProperties;
			if (dest == null)
			{
				throw new BaseArgumentException("Parameter has not type 'RoofWindowRepresentationProperties'.", "destination");
			}

			base.CopyValuesTo(destination);
		}

		#endregion	
		
		#region ICyDialogPageProvider Members
		/// <summary>
		/// No pages are added here; the adding and then the added event fire with the same args
		/// object.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);

            FireAddingDialogPages(eventArgs);

            FireAddedDialogPages(eventArgs);

			return true;
		}

        #endregion

        #region ICyDialogDefaultsProvider Members 
        /// <summary>
        /// The base class reads first even when ConfigCategory is null, so the false result only
        /// reports the missing category.
        /// </summary>
        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.ReadDefaults(eventArgs);

            if (eventArgs.ConfigCategory == null)
            {
                return false;
            }

            return true;
        }

        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.WriteDefaults(eventArgs);

            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category == null)
            {
                return false;
            }

            return category.Configuration.PersistChanges();
        }
        #endregion

        #region ICloneable Overrides

        /// <summary>
        /// Cloning goes through the copy constructor, so it carries exactly what the base copy
        /// constructor copies.
        /// </summary>
        public override object Clone()
        {
            return new RoofWindowRepresentationProperties(this);
        }

        #endregion
    } // ENDCLASS
} // ENDNAMESPACE
