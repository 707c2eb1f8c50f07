/*
 * A serializable construction element used for dragging whose only data of its own is its item
 * text, which starts as "Dragging"; everything else comes from BConstructionalElement.
 */
using System;
using System.Runtime.Serialization;
using System.Windows.Forms;
using Torvolio.CyCore.Text;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.PrilaZo;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;

namespace Torvolio.CyCore.Dragging
{
#region class DragElement

[Serializable()]
public class DragElement : BConstructionalElement, Torvolio.CyCore.Text.IItemTextProvider
{
#region constructor

public DragElement(Document doc)
  : base(doc)
{
}

public DragElement(DragElement source)
  : base(source)
{
}



#endregion constructor

#region Serialisation

protected DragElement( SerializationInfo info, StreamingContext context) : base( info, context) { }
#endregion Serialisation

#region destructor

/// <summary>
/// Releases the visualization object's lock, disposes the object through SceneManager and drops the
/// reference.
/// </summary>
~DragElement()
{
  if( visualizationObject != null)
  {
    visualizationObject.LockDispose = false;
    SceneManager.DisposeSceneNode(visualizationObject);
    visualizationObject = null;
  }
}
#endregion

#region public methods
/// <summary>
/// CloneUndo keeps the object GUID, so the undo copy stands for the same object. Clone gives the
/// copy a new GUID and retags its visualization object, if it has one, with that GUID.
/// </summary>
public override object CloneUndo()
{
    return new DragElement(this);
}
public override object Clone()
{
  DragElement tmp = new DragElement(this);
  tmp.objectGuid = Guid.NewGuid();
  if (tmp.visualizationObject != null)
    tmp.visualizationObject.GUID = tmp.objectGuid;
  return tmp;
}

public override void GetObjectData(SerializationInfo info, StreamingContext context)
{
  base.GetObjectData(info, context);
}
#endregion public methods

#region public properties

  #region IItemTextProvider
  public string ItemText
  {
    get
    { return _ItemText; }
    set
    { _ItemText = value; }
  }
  #endregion



#endregion public properties

#region private fields
  /// <summary>
  /// Neither written by GetObjectData nor taken over by the copy constructor, so deserialized and
  /// copied elements start again at "Dragging".
  /// </summary>
  private string _ItemText = "Dragging";
#endregion private fields


} //class DragElement
#endregion class DragElement
} // namespace
