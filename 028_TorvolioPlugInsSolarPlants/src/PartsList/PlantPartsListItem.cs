using System;
using Torvolio.CyCore.Export;
using System.Collections.Generic;
using System.Runtime.Serialization;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using System.Drawing;
using Torvolio.CaltaRa;
using System.ComponentModel;
using System.Windows.Forms;
using Torvolio.PlugIns.SolarPlants.Resources;
namespace Torvolio.PlugIns.SolarPlants.PartsList
{
    /// <summary>
    /// PartsList-Item für Module mit MountingSystem (Versionierung)
    /// </summary>
    [Serializable]
    [ClassVersionAttribute(104)]
    public class PlantPartsListItem : PartsListItem, ICopyable<PlantPartsListItem>
    {
        private const int VERSION = 104;
        /// <summary>
        /// The default matches the system text colour. The handling control recolours cells only
        /// for items whose colour is not black.
        /// </summary>
        private Color _foreColor = Control.DefaultForeColor;

        public PlantPartsListItem(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Streams written without ForeColor still load and keep the default colour.
            try
            {
                this.ForeColor = (Color)info.GetValue("ForeColor", typeof(Color));
            }
            catch { }
        }

        internal PlantPartsListItem(PlantPartsListItem source)
            : base(source)
        {
            source.CopyBasicValuesTo(this);
        }

        internal PlantPartsListItem(PlantBaseArticle subArticle, Guid parentArticleGuid)
            : base(subArticle, parentArticleGuid)
        {
        }

        [Browsable(false)]
        internal Type ArticleType
        {
            get
            {
                return this.Article.GetType();
            }
        }
        internal Color ForeColor
        {
            get
            {
                return _foreColor;
            }
            set
            {
                _foreColor = value;
            }
        }
        /// <summary>
        /// Interface implementation of ISerializable.
        /// </summary>
        /// <param name="info">Target <see cref="SerializationInfo"/>.</param>
        /// <param name="context">Transmission context target.</param>
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("ForeColor", ForeColor);

        }
        /// <summary>
        /// The order of the columns defines the fixed indexes that both grids use for formatting
        /// and edit handling.
        /// </summary>
        public new static List<ColumnInfo> PrepareDataGridViewCoumm()
        {
            return new List<ColumnInfo>() {
                    new ColumnInfo("AmountNet", Torvolio.PlugIns.SolarPlants.Resources.Strings.strAmount, false),
                    new ColumnInfo("ArticleName", Torvolio.PlugIns.SolarPlants.Resources.Strings.strArticle, true),
                    new ColumnInfo("DisplayPrice", Torvolio.PlugIns.SolarPlants.Resources.Strings.strSinglePrice, true),
                    new ColumnInfo("Price",Torvolio.PlugIns.SolarPlants.Resources.Strings.strPrice, true),
                    new ColumnInfo("plantGuid","PlantGuid", false)};
        }
        #region BASICS
        /// <summary>
        /// Copy all values from this object to the destination object in the parameter list.
        /// </summary>
        /// <param name="destination">Object which gets the copy.</param>
        /// <exception cref="BaseArgumentNullException">
        /// Obtained if parameter 'destination' is a null reference.</exception>
        public virtual void CopyValuesTo(PlantPartsListItem destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }
            if (destination == this)
            {
                return;
            }
            CopyBasicValuesTo(destination);
        }

        /// <summary>
        /// Copy the settings from the source object to this object.
        /// </summary>
        /// <param name="source">Object, whose settings gets copied.</param>
        /// <exception cref="BaseArgumentNullException">
        /// Obtained if parameter 'source' is a null reference.</exception>
        public virtual void CopyValuesFrom(PlantPartsListItem source)
        {
            if (source == null)
            {
                throw new BaseArgumentNullException("source");
            }
            if (source == this)
            {
                return;
            }
            source.CopyValuesTo(this);
        }

        private void CopyBasicValuesTo(PlantPartsListItem destination)
        {
            destination._foreColor = this._foreColor;
        }

        /// <summary>
        /// Query if the two PartsListItems are equal.
        /// </summary>
        /// <param name="other">PartsListItem.</param>
        public override bool Equals(PartsListItem other)
        {
            // Items are equal only when the base data and the colour both match.
            PlantPartsListItem plantItem = other as PlantPartsListItem;
            return base.Equals(other) && plantItem!=null && this._foreColor.Equals( plantItem._foreColor);                   
        }

        /// <summary>
        /// Perform the cloning.
        /// </summary>
        /// <returns>Clone of this object.</returns>
        public override object Clone()
        {
            return new PlantPartsListItem(this);
        }

        #endregion // BASICS
    }
}
