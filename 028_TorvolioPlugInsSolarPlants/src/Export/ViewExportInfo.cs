/*
 * Holds an immutable Guid, name and image that describe one view offered for export. The copy
 * constructor copies the three fields, so the copy refers to the same Image object as its source.
 */
using System;
using System.Drawing;

namespace Torvolio.PlugIns.SolarPlants.Export
{
    public class ViewExportInfo
    {
        private readonly Guid _guid;
        private readonly string _name;
        private readonly Image _image;

        public ViewExportInfo(Guid guid, string name, Image image)
        {
            _guid = guid;
            _name = name;
            _image = image;
        }

        public ViewExportInfo(ViewExportInfo source)
        {
            _image = source._image;
            _name = source.Name;
            _guid = source.Guid;
        }

        public Image Image
        {
            get { return _image; }
        }

        public string Name
        {
            get { return _name; }
        }

        public Guid Guid
        {
            get { return _guid; }
        }
    }
}
