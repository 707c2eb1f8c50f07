using System;
using System.Windows.Forms.Design;

namespace evrilix.ListLabel14.Design
{
  /// <summary>
  /// Designer of the preview control: a plain control designer, the control can be sized
  /// freely on the form.
  /// </summary>
  public class ListLabelPreviewControlDesigner : ControlDesigner
  {
  }
}
