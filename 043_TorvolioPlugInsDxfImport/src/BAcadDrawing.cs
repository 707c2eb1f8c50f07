using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyCore.Graphics2D;
using Torvolio.CyCore.V2D;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.IO;

namespace Torvolio.PlugIns.DxfImport;

/// <summary>Contains an Autocad DWG or DXF graphics drawing as part of a drawing2D.</summary>
[Serializable]
public class BAcadDrawing : BSymbol, ICustomTaskProvider
{
    /// <summary>Initializes the drawing by given layers and block.</summary>
    /// <param name="doc">The parent document.</param>
    /// <param name="v2dObjectList">The V2DObjectList to use.</param>
    /// <param name="fileName">The name of the original DWG or DXF file.</param>
    public BAcadDrawing(Document doc, V2DObjectList v2dObjectList, string fileName)
        : base(doc, v2dObjectList, fileName, null)
    {
    }

    /// <summary>Copy-constructor, clones the given drawing.</summary>
    /// <param name="source">Drawing to copy from.</param>
    public BAcadDrawing(BAcadDrawing source)
        : base(source)
    {
    }

    /// <summary>Serialization constructor.</summary>
    /// <param name="info">SerializationInfo with all fields.</param>
    /// <param name="context">Streaming context for deserialization.</param>
    protected BAcadDrawing(SerializationInfo info, StreamingContext context)
        : base(info, context)
    {
    }

    /// <summary>
    ///     Gets the name of this type of object in singular, plural or genitive form. Can be used for exception
    ///     messages, undo/redo messages or script generation.
    /// </summary>
    /// <param name="nameCase">Name case to return (singular, plural or genitive).</param>
    /// <returns>Name of the type in the given case.</returns>
    public override string GetTypeName(TypeNameCase nameCase)
    {
        return nameCase switch
        {
            TypeNameCase.Singular => ResourceHelper.GetString("strDrawingSingular"),
            TypeNameCase.Plural => ResourceHelper.GetString("strDrawingPlural"),
            TypeNameCase.Genitive => ResourceHelper.GetString("strDrawingGenitive"),
            _ => base.GetTypeName(nameCase),
        };
    }

    /// <summary>Creates a copy of the object that can be used independently after GC.</summary>
    /// <returns>The cloned object.</returns>
    public override object Clone()
    {
        var clone = new BAcadDrawing(this);
        // A clone gets a new object identity, while the undo copy below keeps the same GUID so
        // undo and redo can restore the same object.
        clone.objectGuid = Guid.NewGuid();
        return clone;
    }

    /// <summary>Creates a copy of the object that is used for undo/redo.</summary>
    /// <returns>The cloned object.</returns>
    public override object CloneUndo()
    {
        return new BAcadDrawing(this);
    }

    /// <summary>
    ///     This function only can be called if an object is completely restored. This function drops the current
    ///     blocklist and will create a new imported blocklist that will be matched against the current need of blocks to
    ///     display. This is needed because the clone-function will always transfer only used blocks.
    /// </summary>
    /// <param name="sender">Sender calling this function.</param>
    public override void OnDeserialization(object sender)
    {
        // The loader is looked up by the stored file name's extension; for other file types, or
        // with no drawing properties, the base restore runs without import data.
        var importer = IOManager.IORegistry[CyFileType.Import].FindLoaderByExtension(fileName) as AcadDrawingLoader;
        AcadDrawingProperties drawingProps = DrawingProps;
        if (importer != null && drawingProps != null)
        {
            //set import data
            //it will be used to restore all blocks that are currently needed
            //this is necessary because a clone operation may not transfer all blocks used by the original object.
            //at this point all serialized blocks and all actually needed blocks are implicitly compared
            importer.ImportData = drawingProps.ImportData;
        }

        // The finally block clears the import data even if restoring fails, so data from one
        // drawing is never used for another.
        try
        {
            //continues restore
            base.OnDeserialization(sender);
        }
        finally
        {
            //reset newData
            if (importer != null)
            {
                importer.ImportData = null;
            }
        }
    }


    /// <summary>Adds all supported custom tasks to the given custom task list.</summary>
    /// <param name="customTasks">An arbitrary instance of CustomTaskList where to add the tasks.</param>
    /// <returns>
    ///     True if one or more tasks were added to the given list, <see langword="false" /> if this object does not have
    ///     any tasks.
    /// </returns>
    public override bool AddCustomTasks(CustomTaskList customTasks)
    {
        base.AddCustomTasks(customTasks);
        // Always reports that tasks were added, since adjusting the scale is available for every
        // drawing.
        customTasks.Add(new CustomTask(ResourceHelper.GetString("mnuAdjustScaling"), AdjustScaling, Shortcut.None));
        return true;
    }


    #region Properties

    /// <summary>Gets the custom drawing properties for the drawing.</summary>
    /// <value>The custom properties for the drawing.</value>
    [AssignableProperty(typeof(ResourceHelper), "strDrawingProps", AssignablePropertyType.ExpandedGroup)]
    public virtual AcadDrawingProperties DrawingProps => objectProps.GetTypedObject(typeof(AcadDrawingProperties)) as AcadDrawingProperties;

    #endregion

    private void AdjustScaling(object sender, EventArgs e)
    {
        var tool = new ScaleDrawingTool(this, ResourceHelper.GetString("mnuAdjustScaling"));
        // The scaling tool is pushed and initialized at once on the document's tool stack.
        objectDocument.ToolStack.Push(tool, true);
    }
}
