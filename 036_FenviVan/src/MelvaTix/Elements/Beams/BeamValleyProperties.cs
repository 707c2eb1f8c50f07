/*
 * Provides the valley variant of the shared angle/valley properties. Every constructor and
 * serialization hook passes straight to BeamAngleValleyProperties, and its own behaviour is only
 * IsValley returning true and Clone yielding a BeamValleyProperties.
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
  /// Properties class for beam valleys.
  /// </summary>
  [System.Serializable()]
  public class BeamValleyProperties : BeamAngleValleyProperties
	{
		//--------------------------------------------Constructor & Co.-----------------------------------------------
    public BeamValleyProperties(Type baseObjectType, bool createDefaultMaterials): base(baseObjectType, createDefaultMaterials)
    {}

    public BeamValleyProperties(BeamValleyProperties source): base(source)
    {}

    public BeamValleyProperties(BeamValleyProperties source, NcNode ncNode): base(source, ncNode)
    {}

    protected BeamValleyProperties(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context)
    {}

    public override void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
    {
      base.GetObjectData(info, context);
    }


    //-----------------------------------------Clone Implementation----------------------------------------------
    override public object Clone()
    {
      // Going through the copy constructor keeps the concrete type; the base copy constructor also
      // runs CopyValuesFrom on the source.
      return new BeamValleyProperties(this);
    }

    //Implementation from BeamAngleValleyProperties
    public override bool IsValley
    {
      // True separates valleys from BeamAngleProperties, which returns false for the same
      // property.
      get { return true; }
    }
  }
}
