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
    /// Generic beam properties; InnerCopy is empty, so copying passes on only what the base class
    /// copies.
    /// </summary>
    [Serializable]
    public class BaseNcBeamProperties : AECNcNodeElementProperties, IBarNcBaseProperties,
        ICyDialogPageProvider, ICyDialogDefaultsProvider
    {


        #region constructors

        /// <summary>
        /// Konstruktor zum Festlegen der 
        /// Objekttyps und somit auch der Preview-Parameter.
        /// </summary>
        /// <param name="baseObjectType">Typ des Objekttyps</param>
        /// <param name="subType">Basetype</param>
        public BaseNcBeamProperties(Type baseObjectType, eNcBeamTypes subType,
            bool createDefaultMaterials)
            : base(baseObjectType, (int)subType, createDefaultMaterials)
        {
        }

        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source"></param>
        public BaseNcBeamProperties(BaseNcBeamProperties source)
            : base(source) { }


        /// <summary>
        /// Copy constructor.
        /// </summary>
        /// <param name="source"></param>
        /// <param name="ncNode"></param>
        public BaseNcBeamProperties(BaseNcBeamProperties source, NcNode ncNode)
            : base(source, ncNode) { }

        #endregion

        #region serialization

        protected BaseNcBeamProperties(SerializationInfo a, StreamingContext b)
            :
            base(a, b)
        {
        }


        /// <summary>
        /// Nothing of its own is added to the stream, so saving and loading depend only on the base
        /// class.
        /// </summary>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);
        }
        #endregion

        #region conversion

        /// <summary>
        /// Duplicate current object.
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            return new BaseNcBeamProperties(this);
        }


        /// <summary>
        /// Copy all attributes from specified object.
        /// </summary>
        static private void InnerCopy(BaseNcBeamProperties a, BaseNcBeamProperties b,
            bool c)
        {
        }

        /// <summary>
        /// Copy all attributes from specified object.
        /// </summary>
        static private void InnerCopy(BaseNcBeamProperties a, BaseNcBeamProperties b)
        {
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
            // A null argument is rejected before the self-copy check.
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

            // Here "as" gives null on a wrong type, so the BaseArgumentException below is what
            // callers see.
            BaseNcBeamProperties otherProps = destination as BaseNcBeamProperties;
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

            // Here "as" gives null on a wrong type, so the BaseArgumentException below is what
            // callers see.
            BaseNcBeamProperties otherProps = source as BaseNcBeamProperties;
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
            // The adding and added events fire one after the other with no pages of its own in
            // between, so subscribers supply all the pages.
            this.FireAddingDialogPages(eventArgs);
            this.FireAddedDialogPages(eventArgs);
            return true;
        }


        #endregion // dialog pages
    }
}
