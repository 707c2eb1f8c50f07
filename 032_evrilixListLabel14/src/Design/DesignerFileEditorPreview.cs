using System;

namespace evrilix.ListLabel14.Design
{
  /// <summary>
  /// Property editor that picks a preview file for the preview control.
  /// </summary>
  public class DesignerFileEditorPreview : DesignerFileEditor
  {
    protected override string Filter
    {
      get { return "Preview files (*.ll)|*.ll|All files (*.*)|*.*"; }
    }
  }
}
