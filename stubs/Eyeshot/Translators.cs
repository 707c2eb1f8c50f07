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

namespace devDept.Eyeshot.Translators
{
    /// <summary>A file reader run as a work unit: DoWork reads the file, AddTo puts what it read into a model.</summary>
    public abstract class ReadFileAsync : WorkUnit
    {
        protected ReadFileAsync(string fileName)
        {
            FileName = fileName;
            Entities = new Entities.Entity[0];
        }

        public string FileName { get; private set; }

        /// <summary>What the reader read.</summary>
        public Entities.Entity[] Entities { get; protected set; }

        /// <summary>Reads the file; a file that cannot be read throws.</summary>
        public new void DoWork()
        {
            if (!System.IO.File.Exists(FileName))
                throw new System.IO.FileNotFoundException("The file does not exist.", FileName);
            Read();
        }

        protected override void DoWorkCore() { DoWork(); }

        protected abstract void Read();

        public void AddTo(Control.Design design) { AddTo(design, null); }

        public virtual void AddTo(Control.Design design, string layerName)
        {
            foreach (var e in Entities)
            {
                if (layerName != null)
                    e.LayerName = layerName;
                design.Entities.Add(e);
            }
        }
    }

    /// <summary>The IFC reader: reading IFC needs Eyeshot's IFC translator, which the stand-in has not, so every
    /// read ends with a NotSupportedException naming the file.</summary>
    public class ReadIFC : ReadFileAsync
    {
        public ReadIFC(string fileName) : base(fileName) { }

        protected override void Read()
        {
            throw new System.NotSupportedException("The IFC file '" + System.IO.Path.GetFileName(FileName) + "' cannot be read: this build has no IFC translator.");
        }
    }
}
