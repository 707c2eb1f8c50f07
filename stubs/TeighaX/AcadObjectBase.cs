// Stand-in for the DWG/DXF COM server: what every object read from a DXF file answers as IAcadObject.
using System;
using TeighaX;

namespace TeighaXServer
{
    public abstract class AcadObjectBase : IAcadObject
    {
        internal readonly DxfData data;
        internal readonly DxfDocument document;
        private readonly long objectId;
        private readonly long ownerId;

        internal AcadObjectBase(DxfDocument document, DxfData data, long ownerId)
        {
            this.document = document;
            this.data = data;
            this.ownerId = ownerId;
            objectId = document.NextObjectId();
        }

        public string Handle
        {
            get { return data.String(5, string.Empty); }
        }

        public abstract string ObjectName { get; }

        /// <summary>
        /// The extended data of one application: the groups from its 1001 group up to the next
        /// 1001 group, as codes (short[]) and values (string[]).
        /// </summary>
        public void GetXData(string AppName, out object XDataType, out object XDataValue)
        {
            // Each value comes back as the group's raw string, one per group, where the COM server
            // gives typed values such as doubles and three-double point arrays.
            System.Collections.Generic.List<short> codes = new System.Collections.Generic.List<short>();
            System.Collections.Generic.List<object> values = new System.Collections.Generic.List<object>();
            bool inApp = false;
            foreach (DxfGroup g in data.Groups)
            {
                if (g.Code == 1001)
                {
                    inApp = string.IsNullOrEmpty(AppName) || string.Equals(g.Value, AppName, StringComparison.OrdinalIgnoreCase);
                }
                if (inApp && g.Code >= 1000)
                {
                    codes.Add((short)g.Code);
                    values.Add(g.Value);
                }
            }
            XDataType = codes.Count > 0 ? codes.ToArray() : null;
            XDataValue = values.Count > 0 ? values.ToArray() : null;
        }

        public void SetXData(object XDataType, object XDataValue)
        {
            throw new NotSupportedException("The drawing is opened read-only.");
        }

        public void Delete()
        {
            throw new NotSupportedException("The drawing is opened read-only.");
        }

        public long ObjectID
        {
            get { return objectId; }
        }

        public object Application
        {
            get { return document.Application; }
        }

        public IAcadDatabase Database
        {
            get { return null; }
        }

        public bool HasExtensionDictionary
        {
            get { return false; }
        }

        /// <summary>
        /// This stub gives null; the COM server's GetExtensionDictionary creates an extension
        /// dictionary when the object has none.
        /// </summary>
        public IAcadDictionary GetExtensionDictionary()
        {
            return null;
        }

        public long OwnerID
        {
            get { return ownerId; }
        }

        public object Document
        {
            get { return document; }
        }

        public void Erase()
        {
            throw new NotSupportedException("The drawing is opened read-only.");
        }

        public int ObjectID32
        {
            get { return (int)objectId; }
        }

        public int OwnerID32
        {
            get { return (int)ownerId; }
        }
    }
}
