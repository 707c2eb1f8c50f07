// Stand-in for devDept.Eyeshot.Translators (Eyeshot): the IFC data that the IFC reader attaches to each entity
// it makes. There is no IFC reader here (see Design.cs), so no entity carries any.
using System.Collections.Generic;
using devDept.Geometry;

namespace devDept.Eyeshot.Translators
{
    public class IfcProperties
    {
        public IfcProperties()
        {
            Identification = new Dictionary<string, string>();
            Materials = new Dictionary<string, double>();
            GlobalTransformation = new Transformation();
        }

        /// <summary>IFC keys of the element (its IFC type among them).</summary>
        public Dictionary<string, string> Identification { get; private set; }

        /// <summary>The element's material layers: name and thickness.</summary>
        public Dictionary<string, double> Materials { get; private set; }

        /// <summary>The element's placement in the model.</summary>
        public Transformation GlobalTransformation { get; set; }
    }
}
