/*
 * Provides the angle variant of the shared angle/valley properties. Every constructor and
 * serialization hook passes straight to BeamAngleValleyProperties, and its own behaviour is only
 * IsValley returning false and Clone yielding a BeamAngleProperties.
 */
using System;

using Torvolio.CyCore;
using Torvolio.CaltaRa.Elements;
using Torvolio.PrilaZo;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Controls;
using Torvolio.CyRoof;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyNcStruct;

using FenviVan.MelvaTix.Elements.Common;

namespace FenviVan.MelvaTix.Elements.Beams
{
  /// <summary>
  /// Properties class for beam angles.
  /// </summary>
  [System.Serializable()]
  public class BeamAngleProperties: BeamAngleValleyProperties
  {
		//--------------------------------------------Constructor & Co.-----------------------------------------------
    public BeamAngleProperties(Type baseObjectType, bool createDefaultMaterials): base(baseObjectType, createDefaultMaterials)
    {}

    public BeamAngleProperties(BeamAngleProperties source): base(source)
    {}

    public BeamAngleProperties(BeamAngleProperties source, NcNode ncNode): base(source, ncNode)
    {}

    protected BeamAngleProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
    {}

    public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
    {
      base.GetObjectData(info, context);
    }


    //-------------------------------------Clone Implementation-------------------------------------
    override public object Clone()
    {
      // Going through the copy constructor keeps the concrete type; the base copy constructor also
      // runs CopyValuesFrom on the source.
      return new BeamAngleProperties(this);
    }

    //Implementation from BeamAngleValleyProperties
    public override bool IsValley
    {
      // False separates angles from BeamValleyProperties, which returns true for the same
      // property.
      get { return false; }
    }
  }
}
