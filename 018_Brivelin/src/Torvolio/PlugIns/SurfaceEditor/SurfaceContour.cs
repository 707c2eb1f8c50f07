/*
 * Specializes the shared surface contour type for this plug-in, adding only constructors that
 * forward to the base class and a Clone built on the copy constructor.
 */
using System;
using System.Runtime.Serialization;

using Torvolio.CyCore;
using Torvolio.CyMath;
using Torvolio.CaltaRa.Elements ;
using Torvolio.CaltaRa.Elements.Surfaces ;

namespace Torvolio.PlugIns.SurfaceEditor 
{
	[Serializable()]
  public class SurfaceContour : Torvolio.CaltaRa.Elements.Surfaces.SurfaceContour
  {
    ///<summary>Initializes a new instance of the SurfaceContour class.</summary>
    public SurfaceContour(Guid refGuid) : base(refGuid)
    {
    }
    /// <summary> 
    /// Clone the Contour. 
    /// </summary> 
    public SurfaceContour(SurfaceContour source) : base (source) 
    { 
    } 
    #region serialization 
    /// <summary>Serialization constructor.</summary> 
    public SurfaceContour(SerializationInfo info, StreamingContext context) : base(info,context) 
   { 
   }   
    #endregion
		#region clonable 
    /// <summary>
    /// Always yields an instance of this class, even for a derived source, and returns it as
    /// object, so callers must cast the result.
    /// </summary>
    public object Clone() 
    { 
      return new SurfaceContour(this); 
    } 
		#endregion
  }
}
