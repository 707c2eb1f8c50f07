// Stand-in for devDept.Serialization (Eyeshot's protobuf-net file serializer): the serializer's type model, to which
// a program adds its own types and surrogates, and the surrogate base class.
using System;
using ProtoBuf.Meta;

namespace devDept.Serialization
{
    public enum contentType { Geometry, GeometryAndTessellation, Tessellation }

    public class FileSerializer
    {
        RuntimeTypeModel model;

        public FileSerializer() : this(contentType.GeometryAndTessellation) { }

        public FileSerializer(contentType content)
        {
            Content = content;
        }

        public contentType Content { get; private set; }

        /// <summary>The type model (filled on first use).</summary>
        public RuntimeTypeModel Model
        {
            get
            {
                if (model == null)
                {
                    model = RuntimeTypeModel.Create();
                    FillModel();
                }
                return model;
            }
        }

        bool compiled;

        public bool ModelIsCompiled() { return compiled; }

        /// <summary>Adds the serializer's own types: the stand-in has none.</summary>
        protected virtual void FillModel() { }

        public void CompileModel()
        {
            Model.CompileInPlace();
            compiled = true;
        }

        /// <summary>The type a file names.</summary>
        protected virtual Type GetTypeForObject(string typeName)
        {
            return Type.GetType(typeName, false);
        }
    }

    /// <summary>The serialized stand-in of an object of type T.</summary>
    public abstract class Surrogate<T>
    {
        protected Surrogate(T obj)
        {
            if (obj != null)
                CopyDataFromObject(obj);
        }

        protected abstract T ConvertToObject();
        protected abstract void CopyDataToObject(T obj);
        protected abstract void CopyDataFromObject(T obj);
    }
}
