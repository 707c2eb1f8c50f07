/*
 * Builds a trim-cut element whose solids are the solids of the edited copies held in a
 * BeamTrimCutProperties buffer, and applies those edits to the original objects. The element's
 * geometry is rebuilt from ObjectsBuffer on construction without a document, or when data is
 * applied with no nested event args. CutObjects and CutAlongObjects run the same sequence. They
 * show the element's dialog, and on OK with a non-empty buffer they record an undo entry over
 * Objects. Then, for each index pair Objects[i]/ObjectsBuffer[i], they attach the document, graft
 * the buffer element's bough into a fresh NcTree, set the geometrical flag and raise the modified
 * notification. CutObjects also suspends the document's view managers for the whole run.
 */
using System;
using System.Windows.Forms;

using Torvolio.CaltaRa.Elements;
using Torvolio.CyRoof;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CyCore.UndoRedo;
using Torvolio.CyCore.Tools;
using FenviVan.MelvaTix.Elements.Common;

namespace FenviVan.MelvaTix.Elements.Beams
{
  public class BaseBeamTrimCut: AECElement
  {
    /// <summary>
    /// A document-less instance builds its solids at once from the buffer; the document constructor
    /// below leaves that to OnAppliedData or an explicit ConstructSolidGeometry call.
    /// </summary>
    public BaseBeamTrimCut(BeamTrimCutProperties props): base((Document)null)
    {
      this.objectProps.Add(props);
      ConstructSolidGeometry();
    }

    public BaseBeamTrimCut(Document doc, BeamTrimCutProperties props): base(doc)
    {
      this.objectProps.Add(props);
    }

    /// <summary>
    /// Clone and CloneUndo both go through this constructor, so the two kinds of copy are built the
    /// same way; what gets copied is decided by the base constructor.
    /// </summary>
    public BaseBeamTrimCut(BaseBeamTrimCut source): base(source)
    {}

    override public object Clone()
    {
      return new BaseBeamTrimCut(this);
    }

    override protected void OnAppliedData(AppliedDataEventArgs eventArgs)
    {
      base.OnAppliedData(eventArgs);
      // Solids are rebuilt only when the apply carries no nested event args; when nested args are
      // present the current solids are kept.
      if(eventArgs == null || eventArgs.EventArgs == null)
        ConstructSolidGeometry();
    }

    override public object CloneUndo()
    {
      return new BaseBeamTrimCut(this);
    }

    override public string GetTypeName(TypeNameCase nameCase)
    {
      // All four cases return the same resource string, so singular, plural and capitalized names
      // do not differ.
      switch(nameCase)
      {
        case TypeNameCase.Singular:
          return ResourceHelper.GetString("strTrimCut");
        case TypeNameCase.Plural:
          return ResourceHelper.GetString("strTrimCut");
        case TypeNameCase.SingularCapitalized:
          return ResourceHelper.GetString("strTrimCut");
        default:
          return ResourceHelper.GetString("strTrimCut");
      }
    }

    override public void ConstructSolidGeometry()
    {
      // Old solids are cleared first, so repeated calls do not accumulate geometry. Each buffer
      // entry must be an AECNcNodeElement, since the cast throws otherwise. Its own solids are
      // rebuilt and then appended to this element.
      base.ClearSolidGeometry();
      foreach(IBaseObject obj in this.TrimProps.ObjectsBuffer)
      {
        AECNcNodeElement elem = (AECNcNodeElement)obj;
        elem.ConstructSolidGeometry();
        base.Solids.AddRange(elem.Solids);
      }
    }

    /// <summary>
    /// The flag returned by DisableAllViewMans records whether this call changed anything, so the
    /// finally block re-enables the view managers only in that case. Any exception is logged and
    /// shown in a message box rather than rethrown.
    /// </summary>
    static public void CutObjects(Tool theTool, BeamTrimCutProperties properties)
    {
      // disable ViewMans to protect them for invalid Selels.
      bool change = theTool.Document.DisableAllViewMans(ViewManEnableToggleFlags.DoEvents);

      try
      {
        Document doc = theTool.Document;
        BaseBeamTrimCut newElem = new BaseBeamTrimCut(doc, properties);

        DialogResult result = newElem.ShowDialog(Torvolio.CyCore.Application.MDIParent as IWin32Window);
        if(result == DialogResult.OK)
        {
          BeamTrimCutProperties bufferProps = newElem.TrimProps;
          // With an empty buffer nothing is modified and no undo entry is recorded, even after OK.
          if(bufferProps.ObjectsBuffer.Count > 0)
          {
            // Undo
            TreeUndoEntry undoEntry = new TreeUndoEntry(doc, UndoManager.UndoType.Modification, ResourceHelper.GetString("strTrimCut"));
            // The entry is filled with the original objects and closed before the loop below
            // changes them.
            undoEntry.AddUndoElementList(bufferProps.Objects);
            undoEntry.CloseEntry();

            // Objects and ObjectsBuffer are paired by index, so the buffer is expected to hold an
            // entry for every index of Objects.
            for(int i = 0; i < bufferProps.Objects.Count; i++)
            {
              AECNcNodeElement elem = bufferProps.Objects[i] as AECNcNodeElement;
              AECNcNodeElement buffElem = bufferProps.ObjectsBuffer[i] as AECNcNodeElement;
              elem.Document = doc; // document might be empty if elem is a "stand-alone"-instance.
              buffElem.Document = doc;
              Torvolio.CyNcStruct.NcTree ncTree = new Torvolio.CyNcStruct.NcTree();
              // The buffer element's bough is inserted under the root of a new, empty NcTree, and
              // the result becomes the original element's bough.
              elem.Bough = ncTree.Root.InsertBough(buffElem.Bough);
              // The flag is set before CallUpdateModifiedObjectChanged, so the notification
              // already sees it.
              elem.SetManuel(ComponentManuelFlags.geometrical);
              elem.CallUpdateModifiedObjectChanged();
            }
          }
        }
      }
      catch(Exception ex)
      {
        // The log receives the full exception text including the stack, while the message box
        // shows only the message.
        Logging.Log(null, ex.ToString(), LoggingType.Error);
        MessageBox.Show(Torvolio.CyCore.Application.MDIParent as IWin32Window, ex.Message, ResourceHelper.GetString("strTrimCut"), MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
      finally
      {
        if(change)
            theTool.Document.EnableAllViewMans(true);
      }
    }

    /// <summary>
    /// Follows the same sequence as CutObjects but has no finally block and does not disable or
    /// re-enable view managers.
    /// </summary>
    static public void CutAlongObjects(Tool theTool, BeamTrimCutProperties properties)
    {
      try
      {
        Document doc = theTool.Document;
        BaseBeamTrimCut newElem = new BaseBeamTrimCut(doc, properties);

        DialogResult result = newElem.ShowDialog(Torvolio.CyCore.Application.MDIParent as IWin32Window);
        if(result == DialogResult.OK)
        {
          BeamTrimCutProperties bufferProps = newElem.TrimProps;
          if(bufferProps.ObjectsBuffer.Count > 0)
          {
            // Undo
            TreeUndoEntry undoEntry = new TreeUndoEntry(doc, UndoManager.UndoType.Modification, ResourceHelper.GetString("strTrimCut"));
            undoEntry.AddUndoElementList(bufferProps.Objects);
            undoEntry.CloseEntry();

            for(int i = 0; i < bufferProps.Objects.Count; i++)
            {
              AECNcNodeElement elem = bufferProps.Objects[i] as AECNcNodeElement;
              AECNcNodeElement buffElem = bufferProps.ObjectsBuffer[i] as AECNcNodeElement;
              elem.Document = doc; // document might be empty if elem is a "stand-alone"-instance.
              buffElem.Document = doc;
              Torvolio.CyNcStruct.NcTree ncTree = new Torvolio.CyNcStruct.NcTree();
              elem.Bough = ncTree.Root.InsertBough(buffElem.Bough);
              elem.SetManuel(ComponentManuelFlags.geometrical);
              elem.CallUpdateModifiedObjectChanged();
            }
          }
        }
      }
      catch(Exception ex)
      {
        Logging.Log(null, ex.ToString(), LoggingType.Error);
        MessageBox.Show(Torvolio.CyCore.Application.MDIParent as IWin32Window, ex.Message, ResourceHelper.GetString("strTrimCut"), MessageBoxButtons.OK, MessageBoxIcon.Error);
      }
    }


    //-----------------------------------------------Properties------------------------------------
    public BeamTrimCutProperties TrimProps
    {
      get
      {
        // Returns the properties object of type BeamTrimCutProperties registered in objectProps;
        // the as cast turns a non-matching result into null.
        return this.objectProps.GetTypedObject(typeof(BeamTrimCutProperties)) as BeamTrimCutProperties;
      }
    }
  }
}
