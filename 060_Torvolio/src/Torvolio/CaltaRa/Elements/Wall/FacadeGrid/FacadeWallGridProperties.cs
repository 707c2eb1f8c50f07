using System;
using Torvolio.CaltaRa.Elements.Grids;
using Torvolio.CaltaRa.Materials;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Grids;
using Torvolio.CyGUI;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Resources;

namespace Torvolio.CaltaRa.Elements.Wall.FacadeGrid
{
    /// <summary>
    /// Holds all tables parameters of a grid. 
    /// With copy on write pattern.
    /// </summary>
    [Serializable]
    public class FacadeWallGridProperties : BaseGridProperties, ICyDialogPageProvider          
    {     
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallGridProperties"/> class.
        /// </summary>
        /// <param name="baseObjectType">Type of the base object.</param>
        /// <param name="subType">The subtype of the base object.</param>
        public FacadeWallGridProperties(Type baseObjectType, int subType) : base(baseObjectType, subType)
        {           
            // Default field size for a new grid: 2 high by 1 wide. Deserialized and copied grids
            // take their sizes from the base constructors instead.
            ElementHeight = 2d;
            ElementWidth = 1d; 
        }

        /// <summary>
        /// The copy-constructor for deep copy.
        /// </summary>
        /// <param name="source">The source <see cref="FacadeWallGridProperties"/> that has copied.</param>
        public FacadeWallGridProperties(FacadeWallGridProperties source) : base(source)
        {                               
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="BaseGridProperties" /> class.
        /// </summary>
        /// <param name="info">The <see cref="SerializationInfo" />, which holds all <em>name-value</em> pairs of instance values to serialize.</param>
        /// <param name="context">The <see cref="StreamingContext" />, which provides the related streaming context.</param>
        public FacadeWallGridProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
        {            
        }

        #endregion // Constructors  

        #region Methods    

        /// <summary>
        /// Clone this on. Copy-Constructor (Deep Copy).
        /// </summary>
        /// <returns>the new object of type <see cref="BaseProperties"/></returns>
        public override object Clone()
        {
            return new FacadeWallGridProperties(this);
        }

        /// <summary>
        /// Creates the row props list.
        /// </summary>
        /// <returns></returns>
        protected override BasePropertiesCollList CreateRowPropsList()
        {
            // Row defaults come from the application's registered properties for
            // FacadeWallRowElement with subtype 0; a fresh default instance is used when none is
            // registered or the entry has another type.
            FacadeWallRowElementProperties props = Application.BaseProps.FindBasePropertiesList(typeof (FacadeWallRowElement), 0).GetTypedObject(typeof(FacadeWallRowElementProperties)) as FacadeWallRowElementProperties;
            if (props == null)
            {
                props = new FacadeWallRowElementProperties();
            }
            // The list always holds exactly one row properties object.
            return new BasePropertiesCollList { props };
        }

        /// <summary>
        /// Creates the column props list.
        /// </summary>
        /// <returns></returns>
        protected override BasePropertiesCollList CreateColumnPropsList()
        {
            // Same lookup as for rows, keyed on FacadeWallColumnElement with subtype 0, with a new
            // default instance as fallback.
            FacadeWallColumnElementProperties props = Application.BaseProps.FindBasePropertiesList(typeof (FacadeWallColumnElement), 0).GetTypedObject(typeof(FacadeWallColumnElementProperties)) as FacadeWallColumnElementProperties;
            if (props == null)
            {
                props = new FacadeWallColumnElementProperties();
            }
            return new BasePropertiesCollList { props };
        }

        /// <summary>
        /// Creates a Row for overridden methods of this class.
        /// </summary>
        protected override BaseGridRowElement CreateRowElement(BasePropertiesCollList rowPropsList, int index, double height, BaseGridElement grid)
        {
            // The row geometry is built with GridOrientation.Row, while the element wrapping it is
            // passed GridOrientation.Column.
            GridRowBase row = new GridRowBase(GridOrientation.Row, grid, index, height);
            return new FacadeWallRowElement(grid.Document, rowPropsList, GridOrientation.Column, row);
        }


        /// <summary>
        /// Adds the column element.
        /// </summary>
        /// <param name="columnPropsList">The column props list.</param>
        /// <param name="grid">The grid.</param>
        /// <param name="index">The index.</param>
        /// <param name="width">The width.</param>
        /// <returns></returns>
        protected override BaseGridColumnElement AddColumnElement(BasePropertiesCollList columnPropsList, BaseGridElement grid, int index, double width)
        {
            // Only delegates to the base; it adds no facade-specific behaviour.
            return base.AddColumnElement(columnPropsList, grid, index, width);
        }

        /// <summary>
        /// Adds the field.
        /// </summary>
        /// <param name="width">The width.</param>
        /// <param name="height">The height.</param>
        /// <param name="fieldCenter">The field center.</param>
        /// <param name="indexX">The index x.</param>
        /// <param name="indexY">The index y.</param>
        /// <returns></returns>
        protected override GridField AddField(double width, double height, Vector3 fieldCenter, int indexX, int indexY)
        {
            // Fields are only created when the owning element is a FacadeWallGridElement; for any
            // other parent this returns null, so callers must handle a missing field.
            if (Parent is FacadeWallGridElement)
            {
                // Copies the center so the field does not hold a reference to the caller's vector.
                Vector3 p = new Vector3(fieldCenter);
                // The field takes the grid's element distances as well as its own size and grid
                // indices.
                FacadeWallField field = new FacadeWallField(width, height, p, ElementDistanceX, ElementDistanceY, indexX, indexY);
                // Every new facade field starts in the CutOff state.
                field.State = FieldState.CutOff;
                return field;
            }
            else
            {
                return null;
            }
        }

        #region Interface ICyDialogPageProvider
        /// <summary>
        /// Fired, when dialog pages are added. The <see cref="propertyPagesForm"/> is used to add <see cref="Torvolio.CyGUI.BaseDialogPage"/>'s, if the form exists.
        /// </summary>
        /// <param name="args">The <see cref="CyDialogPageArgs"/> instance containing the event data.</param>        
        /// <returns>true if execution is successful</returns>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            AddDialogPagesEventArgs cpArgs = new AddDialogPagesEventArgs(args);
            
            // Adding is fired before added, so listeners see both phases in order; no pages are
            // added here directly.
            FireAddingDialogPages(cpArgs);

            FireAddedDialogPages(cpArgs);

            // Always reports success.
            return true;
        }
        #endregion

        #endregion // Methods
    }
}
