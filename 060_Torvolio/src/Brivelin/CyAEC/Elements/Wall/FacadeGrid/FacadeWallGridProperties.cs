using System;
using System.Security.Permissions;

using Brivelin.CyAEC.Store.Library;
using Brivelin.CyCore;
using Brivelin.CyCore.Attributes;
using Brivelin.CyCore.Collections;
using Brivelin.CyCore.DialogControls;
using Brivelin.CyCore.Grids;
using Brivelin.CyMath;
using Brivelin.CyAEC.Collections;
using Brivelin.CyAEC.Elements.Generic;
using Brivelin.CyAEC.Materials;
using Brivelin.CyGUI.Base;
using Brivelin.CyGUI.Drawing;
using Brivelin.CyGUI.Drawing.GraphicsDevice;
using System.Runtime.Serialization;
using Brivelin.CyAEC.Elements.Grids;
using Brivelin.CyCore.NamedViews;
using Brivelin.CyAEC.Attributes;
using Brivelin.PrilaZo.Attributes;

namespace Brivelin.CyAEC.Elements.Wall.FacadeGrid
{
    /// <summary>
    /// Defines the wall grid properties to be used for the wall facade grid add-on.
    /// The <see cref="FacadeWallGridProperties"/> type provides a default
    /// associated element type, which is <see cref="FacadeWallGridElement"/>.<br/>
    /// </summary>    
    [Serializable]
    public class FacadeWallGridProperties : BaseGridProperties, ICyDialogPageProvider
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallGridProperties"/> class.
        /// </summary>
        /// <param name="baseObjectType">Type of the object for which the properties are for.</param>
        /// <param name="subType">The arbitrary user specified sub type of this instance.</param>
        public FacadeWallGridProperties(Type baseObjectType, int subType)
            : base(baseObjectType, subType)
        {
            // Default element size of a new facade grid: 2.0 high and 1.0 wide.
            ElementHeight = 2.0;
            ElementWidth = 1.0;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FacadeWallGridProperties"/> class.
        /// </summary>
        /// <param name="source">Reference to a source object.</param>
        public FacadeWallGridProperties(FacadeWallGridProperties source)
            : base(source)
        {
        }

        /// <summary>
        /// Deserialization constructor.
        /// </summary>
        /// <param name="info"></param>
        /// <param name="context"></param>
        public FacadeWallGridProperties(SerializationInfo info, StreamingContext context) :
            base(info, context)
        {
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>New <see cref="FacadeWallGridProperties"/> instance that
        /// has the same parameters as this instance.</returns>
        public override object Clone()
        {
            return new FacadeWallGridProperties(this);
        }

        /// <summary>
        /// Creates the initial row properties <see cref="Brivelin.CyCore.Collections.BcList"/> for new defined position and dimensions.
        /// </summary>
        /// <returns>Initial row properties list</returns>
        protected override BasePropertiesCollList CreateRowPropsList()
        {
            // The stored row default for subtype 0 is used when there is one; otherwise a fresh
            // default is created. The list always holds exactly one entry.
            FacadeWallRowElementProperties rowProps = Application.BaseProps.FindBasePropertiesList(typeof(FacadeWallRowElement), 0).GetTypedObject(typeof(FacadeWallRowElementProperties)) as FacadeWallRowElementProperties;
            if (rowProps == null)
            {
                rowProps = new FacadeWallRowElementProperties();
            }
            return new BasePropertiesCollList { rowProps };
        }

        /// <summary>
        /// Creates the initial column properties <see cref="Brivelin.CyCore.Collections.BcList"/> for new defined position and dimensions.
        /// </summary>
        /// <returns>Initial column properties list</returns>
        protected override BasePropertiesCollList CreateColumnPropsList()
        {
            // Same lookup as for rows, for the column properties.
            FacadeWallColumnElementProperties columnProps = Application.BaseProps.FindBasePropertiesList(typeof(FacadeWallColumnElement), 0).GetTypedObject(typeof(FacadeWallColumnElementProperties)) as FacadeWallColumnElementProperties;
            if (columnProps == null)
            {
                columnProps = new FacadeWallColumnElementProperties();
            }
            return new BasePropertiesCollList { columnProps };
        }
        
        /// <summary>
        /// Create a new row element.
        /// </summary>
        /// <param name="rowPropsList">Property list containing the <see cref="BaseGridRowElementProperties"/>s.</param>
        /// <param name="index">Index of the created row element.</param>
        /// <param name="height">Height of the row element.</param>
        /// <param name="grid">Parent of the created column element.</param>
        /// <returns>New instance of type <see cref="BaseGridRowElement"/>.</returns>
        protected override BaseGridRowElement CreateRowElement(BasePropertiesCollList rowPropsList, int index, double height, BaseGridElement grid)
        {
            // The row base is built horizontal while the element is given the vertical
            // orientation. Keep both arguments as they are, since the grid code downstream relies
            // on this pairing.
            GridRowBase rowBase = new GridRowBase(GridOrientation.Horizontal, grid, index, height);
            return new FacadeWallRowElement(grid.Document, rowPropsList, GridOrientation.Vertical, rowBase);
        }

        /// <summary>
        /// Adds a new <see cref="FacadeWallColumnElement"/> to the parent <see cref="Brivelin.CyCore.BMultipleObject"/>.
        /// </summary>
        /// <param name="columnPropsList">Property list containing the <see cref="BaseGridColumnElementProperties"/>s.</param>
        /// <param name="grid">Parent of the created column element.</param>
        /// <param name="index">Index of the created column element.</param>
        /// <param name="width">Width of the column element.</param>
        /// <returns><see cref="FacadeWallColumnElement"/> element that was added.</returns>
        protected override BaseGridColumnElement AddColumnElement(BasePropertiesCollList columnPropsList, BaseGridElement grid, int index, double width)
        {
            return base.AddColumnElement(columnPropsList , grid, index, width);
        }

        /// <summary>
        /// Add a new field of components to this array.
        /// </summary>
        /// <param name="width">Width of the field.</param>
        /// <param name="height">Height of the field.</param>
        /// <param name="fieldCenter">Center position of the field.</param>
        /// <param name="indexX">Index of the field in x-direction.</param>
        /// <param name="indexY">Index of the field in y-direction.</param>
        /// <returns>Returns a new instance of the <see cref="FacadeWallField"/> class that has been added.</returns>
        protected override GridField AddField(double width, double height, Vector3 fieldCenter, int indexX, int indexY)
        {
            // Fields are created only when the parent is a facade wall grid; for any other parent
            // null is returned and callers must handle it.
            if (this.Parent is FacadeWallGridElement)
            {
                // Fields are created with their solid components already marked as added.
                GridField newField = new FacadeWallField(
                    width, height, 
                    new Vector3(fieldCenter), 
                    ElementDistanceX, 
                    ElementDistanceY,
                    indexX, indexY) { State = FieldState.SolidComponentsAdded };
                return newField;
            }
            return null;
        }

        /// <inheritdoc/>
        public override bool AddDialogPages(CyDialogPageArgs args)
        {
            // Adding and added events fire back to back on the same args, so handlers alone supply
            // the pages. The method always returns true.
            AddDialogPagesEventArgs eventArgs = new AddDialogPagesEventArgs(args);
            this.FireAddingDialogPages(eventArgs);

            this.FireAddedDialogPages(eventArgs);

            return true;
        }

        
        
    }
}
