/*
 * Stores the settings for dividing a beam: a ParamFieldDivider that is either the variable or the
 * invariable kind, plus two roof copy indices that default to -1. The divider is set in the
 * constructor, read from the stream, cloned when values are copied between objects, and can be
 * replaced by the other kind through ChangeDividerType, which carries its values over. Reading and
 * writing defaults is passed on to the current divider, and DivideType and AxisMeasure read from
 * whichever divider is current.
 */
using System;
using Torvolio.CyNcStruct;
using Torvolio.CyMath;
using Torvolio.PrilaZo.Configuration;
using System.Drawing.Design;
using Infragistics.Win;
using Torvolio.CyGUI.Base;
using Torvolio.Preview;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CaltaRa;
using Torvolio.CySolid;
using Torvolio.PrilaZo;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls;
using Torvolio.CyGUI;
using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;
using FenviVan.MelvaTix.Elements.Common;
using FenviVan.MelvaTix.SteelWork;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace FenviVan.MelvaTix.Elements.Beams
{
    /// <summary>
    /// klasse um die Eigenschaften zu speichern
    /// </summary>
    [Serializable]
    public class BeamDivideProperties : ComponentBaseProperties,
        ICyDialogPageProvider, ICyDialogDefaultsProvider
    {
        /// <summary>
        /// 
        /// </summary>
        /// <param name="sepType"></param>
        public BeamDivideProperties(eDivideType sepType,
            Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            // Only the two between-types are accepted; any other divide type throws, so a
            // constructed object always has a divider.
            switch (sepType)
            {
                case eDivideType.between_variable:
                    this.m_divider = new ParamDivideVariable();
                    break;
                case eDivideType.between_invariable:
                    this.m_divider = new ParamDivideInvariable();
                    break;
                default:
                    throw new Exception("unkown divider");
            }
        }
        /// <summary>
        /// 
        /// </summary>
        /// <param name="source"></param>
        public BeamDivideProperties(BeamDivideProperties source)
            : base(source)
        {
            // Copies the base data and then the divider and both indices through CopyValuesFrom,
            // so the copy holds the source divider's Clone() result and not the same divider
            // reference.
            this.CopyValuesFrom(source);
        }
        #region serialization

        protected BeamDivideProperties(SerializationInfo info, StreamingContext context)
            :
            base(info, context)
        {
            // The divider is required in the stream, but each copy index is optional: a stream
            // without it throws inside GetValue, and the catch sets -1, the same value a new
            // object starts with.
            this.m_divider =
                (ParamFieldDivider)info.GetValue("Divider", typeof(ParamFieldDivider));
            try
            {
                this.roofSectionCopyIndex =
                    (int)info.GetValue("CopyIndexToRoofSection", typeof(int));
            }
            catch
            {
                this.roofSectionCopyIndex = -1;
            }

            try
            {
                this.roofCreaseCopyIndex =
                    (int)info.GetValue("CopyIndexCrease", typeof(int));
            }
            catch
            {
                this.roofCreaseCopyIndex = -1;
            }
        }

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
            // Writes the current divider through the Divider property under the key that the
            // constructor above reads back.
            info.AddValue("Divider", this.Divider);
            info.AddValue("CopyIndexToRoofSection", this.roofSectionCopyIndex);
            info.AddValue("CopyIndexCrease", this.roofCreaseCopyIndex);
        }
        #endregion

        #region conversion

        /// <summary>
        /// Duplicate current object.
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            return new BeamDivideProperties(this);
        }


        /// <summary>
        /// Copy all attributes from specified object.
        /// </summary>
        static private void InnerCopy(BeamDivideProperties a, BeamDivideProperties b)
        {
            // The source must have a divider, since its Clone() is called without a null check.
            a.m_divider = b.m_divider.Clone() as ParamFieldDivider;
            a.roofCreaseCopyIndex = b.roofCreaseCopyIndex;
            a.roofSectionCopyIndex = b.roofSectionCopyIndex;
        }


        /// <summary>
        /// Copy all settings to the specified object.
        /// </summary>
        /// <param name="destination">Destination this object copies to.</param>
        /// <exception cref="BaseArgumentNullException">Destination parameter is
        /// null reference.</exception>
        /// <exception cref="BaseArgumentException">Destination parameter has not
        /// BaseNcBeamProperties type.</exception>
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            // Comparing reference is suitable because it is faster than
            // comparing deeply objects.
            if (destination == this)
            {
                // This has to be returned in order to avoid unlimited recursion.
                // ReSharper disable once RedundantJumpStatement
                return;
            }

            // A wrong type yields null here, which the check that follows reports.
            BeamDivideProperties otherProps = destination as BeamDivideProperties;
            // Also reached when the target is another CyDialogData type, because the as-cast then
            // yields null.
            if (otherProps == null)
            {
                throw new BaseArgumentException("Parameter has not type " +
                "'BaseNcBeamProperties'.", "destination");
            }

            // copy CyDialogData properties.
            base.CopyValuesTo(destination);

            // Copy own properties here.
            InnerCopy(otherProps, this);
        }

        /// <summary>
        /// Copy all settings from the specified object.
        /// </summary>
        /// <param name="source">Source the properties are copied from.</param>
        /// <exception cref="BaseArgumentNullException">Source parameter is null
        /// reference.</exception>
        /// <exception cref="BaseArgumentException">Source parameter has not
        /// 'BaseNcBeamProperties' type.</exception>
        public override void CopyValuesFrom(CyDialogData source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }

            // Comparing references is suitable because it is much faster than
            // comparing deeply objects.
            if (source == this)
            {
                // This has to be returned in order to avoid unlimited recursion.
                // ReSharper disable once RedundantJumpStatement
                return;
            }

            // A source of any other type throws before the base data is copied.
            BeamDivideProperties otherProps = source as BeamDivideProperties;
            if (otherProps == null)
            {
                throw new BaseArgumentException("Parameter has not type " +
                    "'BaseNcBeamProperties'.", "source");
            }

            // copy CyDialogData properties.
            base.CopyValuesFrom(source);

            // Copy own properties here.
            InnerCopy(this, otherProps);
        }

        #endregion

        #region dialog pages

        /// <summary>
        /// Adds the object's dialog pages to the specified
        /// ICyPropertyBrowserPageCollection.
        /// </summary>
        /// <param name="args">The arguments used to collect dialog pages.</param>
        public bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
            this.FireAddingDialogPages(eventArgs);
            this.FireAddedDialogPages(eventArgs);
            return true;
        }


        #endregion // dialog pages

        private ParamFieldDivider m_divider;
        private int roofSectionCopyIndex = -1;
        private int roofCreaseCopyIndex = -1;
        private void m_divider_PreviewBegin(object sender, IObjectPickedEventArgs e)
        {

        }

        private void m_divider_PreviewEnd(object sender, IObjectPickedEventArgs e)
        {

        }

        public override bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.ReadDefaults(eventArgs);

            bool success = true;
            if (eventArgs.ConfigCategory != null)
            {
                // The result depends only on the divider's own ReadDefaults; the base call above
                // runs but its result is not used.
                success = this.Divider.ReadDefaults(eventArgs);
            }
            else
            {
                success = false;
            }
            
            return success;
        }
        
        
        public override bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
        {
            base.WriteDefaults(eventArgs);

            bool success = true;
            if (eventArgs.ConfigCategory != null)
            {
                // As when reading, the success value comes only from the divider, and a missing
                // category returns false without asking it.
                success = this.Divider.WriteDefaults(eventArgs);
            }
            else
            {
                success = false;
            }

            return success;
        }

        #region public properties

        public eDivideType DivideType
        {
            // Read from the divider, so it changes when ChangeDividerType replaces the divider.
            get { return this.Divider.DivideType; }
        }

        public double AxisMeasure
        {
            // Passes straight through to the current divider; after a divider change it reads and
            // writes the new divider.
            get { return this.m_divider.AxisMeasure; }
            set { this.m_divider.AxisMeasure = value; }
        }

        public ParamFieldDivider Divider
        {
            get { return this.m_divider; }
        }

        public int RoofSectionCopyIndex
        {
            get { return this.roofSectionCopyIndex; }
            set { this.roofSectionCopyIndex = value; }
        }

        public int RoofCreaseCopyIndex
        {
            get { return this.roofCreaseCopyIndex; }
            set { this.roofCreaseCopyIndex = value; }
        }

        #endregion


        /// <summary>
        /// Returns true only when the divider is replaced; asking for the kind it already has, or
        /// for any other divide type, leaves it as it is and returns false.
        /// </summary>
        public bool ChangeDividerType(eDivideType type)
        {
            bool result = false;
            switch (type)
            {
                case eDivideType.between_variable:
                    ParamDivideVariable varDiv = this.m_divider as ParamDivideVariable;
                    if (varDiv == null)
                    {
                        varDiv = new ParamDivideVariable();
                        // The values move from the old divider to the new one before the field is
                        // reassigned, so settings such as AxisMeasure carry over.
                        this.m_divider.TransferValuesTo(varDiv, this.m_divider);
                        this.m_divider = varDiv;
                        result = true;
                    }
                    break;
                case eDivideType.between_invariable:
                    ParamDivideInvariable invarDiv = this.m_divider as ParamDivideInvariable;
                    if (invarDiv == null)
                    {
                        invarDiv = new ParamDivideInvariable();
                        this.m_divider.TransferValuesTo(invarDiv, this.m_divider);
                        this.m_divider = invarDiv;
                        result = true;
                    }
                    break;
                default:
                    break;
            }
            return result;
        }
    }
}
