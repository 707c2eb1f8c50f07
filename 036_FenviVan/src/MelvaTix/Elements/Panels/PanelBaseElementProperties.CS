using System;
using System.Runtime.Serialization;
using System.Text;
using System.Windows.Forms;
using System.Diagnostics;
using Torvolio.CyCore;
using Torvolio.CyNcStruct;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyVisu;
using FenviVan.MelvaTix.Elements.Beams;


namespace FenviVan.MelvaTix.Elements.Panels
{
    [Serializable()]
    public class PanelBaseElementProperties : AECNcNodeElementProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        private string agc = "";

        #region Constructor | Init
        public PanelBaseElementProperties(Type baseObjectType, Int32 subType,
            Boolean createDefaultMaterials)
            : base(baseObjectType, subType, createDefaultMaterials)
        {
            Height = 0.015;
            Width = 1.25;
            Length = 2.5;

            Name = ResourceHelper.GetString("strPanelPlate");
        }

        public PanelBaseElementProperties(PanelBaseElementProperties source)
            : base(source)
        {
            CopyValuesFrom(source);
        }

        /// <summary>
        /// Serialization constructor required for deserializing/loading element correctly
        /// </summary>
        protected PanelBaseElementProperties(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            try
            {
                agc = (string)info.GetValue("crossSectionType", typeof(string));
            }
            catch
            {
                agc = "";
            }
        }
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            info.AddValue("crossSectionType", agc);
        }

        /// <summary>
        /// Clone, which creates a new instance of the element and copies properties
        /// Attention: CopyValuesFrom must be overriden, when adding properties
        /// </summary>
        /// <returns>object</returns>
        public override object Clone()
        {
            return new PanelBaseElementProperties(this);
        }

        //from ICyDialogPageProvider
        public Boolean AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs _args = new AddDialogPagesEventArgs(args);

            base.FireAddingDialogPages(_args);
            base.FireAddedDialogPages(_args);
            return true;
        }

        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.ReadDefaults(eventArgs);

            bool result = true;

            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category != null)
            {
                agc = GetValue(category, "crossSectionType");
            }
            else
            {
                result = false;
            }

            return result;
        }

        private string GetValue(CyConfigCategory category, string key)
        {
            try
            {
                CyConfigOption option = category.Options[key];
                if ((option != null) && (option.Value != null))
                {
                    return (string)option.Value;
                }
                else
                {
                    return string.Empty;
                }
            }
            catch (Exception e)
            {
                Torvolio.PrilaZo.Logging.Log(this, e.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
                return string.Empty;
            }
        }

        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.WriteDefaults(eventArgs);

            bool result = true;

            CyConfigCategory category = eventArgs.ConfigCategory;

            if (category != null)
            {
                SetValue(category, "crossSectionType", agc);
            }
            else
            {
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Sets value to Options with passed key
        /// </summary>
        /// <param name="category">Configuration Category</param>
        /// <param name="key">Option key of value to set.</param>
        /// <param name="value">New option value</param>
        /// <returns>true, if value has been set succesfully</returns>
        private bool SetValue(CyConfigCategory category, string key, string value)
        {
            try
            {
                CyConfigOption option = category.Options[key, true];
                if ((option != null) && (option.Value != null))
                {
                    option.Value = value;
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception e)
            {
                Torvolio.PrilaZo.Logging.Log(this, e.StackTrace, Torvolio.PrilaZo.LoggingType.Error);
                return false;
            }
        }


        /// <summary>
        /// Copies values from PanelBaseElementProperties element to this PanelBaseElementProperties element
        /// </summary>
        /// <param name="a_destination">Destination element</param>
        /// <param name="a_source">Source element</param>
        private static void CopyPropertiesProc(PanelBaseElementProperties a_destination, 
            PanelBaseElementProperties a_source)
        {
            a_destination.agc = a_source.agc;

            //after adding properties CopyValuesTo must be overriden too
        }

        /// <summary>
        /// Copies values from this element to the destination CyDialogData element
        /// </summary>
        /// <param name="destination">CyDialogData</param>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new Torvolio.PrilaZo.BaseArgumentNullException("destination");

            if (destination == this)
                return;

            PanelBaseElementProperties _destination = destination as PanelBaseElementProperties;
            if (_destination == null)
                throw new Torvolio.PrilaZo.BaseArgumentException("Parameter has not type 'PanelBaseElementProperties'.", "destination");

            base.CopyValuesTo(destination);
            CopyPropertiesProc(_destination, this);
        }

        /// <summary>
        /// Copies values from source CyDialogData element to this PanelBaseElementProperties element
        /// </summary>
        /// <param name="source">CyDialogData</param>
        public override void CopyValuesFrom(CyDialogData source)
        {
            if (source == null)
                throw new Torvolio.PrilaZo.BaseArgumentNullException("source");

            if (source == this)
                return;

            PanelBaseElementProperties _source = source as PanelBaseElementProperties;
            if (_source == null)
                throw new Torvolio.PrilaZo.BaseArgumentException("Parameter has not type 'PanelBaseElementProperties'.", "source");

            base.CopyValuesFrom(source);
            CopyPropertiesProc(this, _source);
        }
        #endregion

        public bool CheckThicknessBH(string type, double thickness)
        {
            switch (type)
            {
                case "BBS-DOUBLEGROOVE":
                    if (thickness >= 0.138)
                    {
                        return true;
                    }
                    break;

                case "BBS-TRIPLEGROOVE":
                    if (thickness >= 0.210)
                    {
                        return true;
                    }
                    break;

                case "BBS-RABBET_AND_GROOVE":
                    if (thickness >= 0.166)
                    {
                        return true;
                    }
                    break;

                default:
                    return true;
            }
            return false;
        }

        #region Properties

        #region AssignableProperties
        [AssignablePropertyAttribute(typeof(ResourceHelper), "strCrossSectionType",
AssignablePropertyType.STRING)]
        public string CrossSectionType
        {
            set
            {
                agc = value;
            }
            get
            {
                return agc;
            }
        }

        [AssignablePropertyAttribute(typeof(ResourceHelper), "strPageInfoTop",
        AssignablePropertyType.STRING)]
        public string PageInfoTop
        {
            set
            {
                this.Bough.Attributes.SetValue("TopInfo", value, true);
            }
            get
            {
                NcAttribute attr = this.Bough.Attributes.Find("TopInfo");
                if (attr == null)
                {
                    return "";
                }
                return attr.mVal;
            }
        }

        [AssignablePropertyAttribute(typeof(ResourceHelper), "strPageInfoBtm",
        AssignablePropertyType.STRING)]
        public string PageInfoBtm
        {
            set
            {
                this.Bough.Attributes.SetValue("BotInfo", value, true);
            }
            get
            { 
                NcAttribute attr = this.Bough.Attributes.Find("BotInfo");
                if (attr == null)
                {
                    return "";
                }
                return attr.mVal;
            }
        }
        #endregion

        #endregion
    }
}
