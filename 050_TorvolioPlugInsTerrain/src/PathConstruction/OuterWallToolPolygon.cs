/*
 * A closed-polygon tool that inserts an estate (BEstate) from the drawn points. The constructor
 * makes sure the shared estate property list holds EstateProperties and terrain border properties.
 * However input finishes, whether through Finish, a point transfer or a key, insertEstate builds
 * and inserts the element and clears the points. The tool then reports FirstPointFinished instead
 * of Finished.
 */
namespace Torvolio.PlugIns.Terrain.PathConstruction
{
    using Torvolio.CaltaRa;
    using Torvolio.CaltaRa.Elements.Terrain;
    using Torvolio.CaltaRa.Model;
    using Torvolio.CyCore;
    using Torvolio.CyCore.Collections;
    using Torvolio.CyCore.Cursors;
    using Torvolio.CyCore.Tools;
    using Torvolio.CyGUI.Base;
    using Torvolio.CyMath;
    using Torvolio.CyMath.Geo2D;
    using Torvolio.Plugins.Terrain;
    using ResourceHelper = Torvolio.Plugins.Terrain.ResourceHelper;
    using System;
    using System.Linq;
    using System.Linq.Expressions;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;

    public class OuterWallToolPolygon : ToolPolygon3D
    {
        private readonly BasePropertiesCollList basePropertiesList;

        public OuterWallToolPolygon(Document doc, BFoil foil, string undoText, CyCore.Cursors.Cursor cursor, ExclusiveMode exclusiveMode) : base(doc, foil, undoText, cursor, exclusiveMode, ToolPolygon.PolyType.Regular)
        {
            base.restrictToWorkingPlane = false;
            // The list found for BEstate is reused by every estate this tool inserts.
            this.basePropertiesList = Torvolio.CyCore.Application.BaseProps.FindBasePropertiesList(typeof(BEstate), 0);
            // Missing estate properties are created with their defaults read in.
            if (!(this.basePropertiesList.GetTypedObject(typeof(EstateProperties)) is EstateProperties o))
            {
                o = new EstateProperties(true);
                o.ReadDefaults(new CyDialogDefaultsEventArgs(o, false));
                this.basePropertiesList.Add(o);
            }
            // A list holding only one entry gets TerrainBorderProperties as a second; with any
            // other count nothing is added.
            if (this.basePropertiesList.Count == 1)
            {
                TerrainBorderProperties properties2 = new TerrainBorderProperties(typeof(BEstate), 0);
                this.basePropertiesList.Add(properties2);
            }
            // Without a passed cursor a default one is created.
            if (cursor == null)
            {
                this.CreateDefaultCursor(true);
            }
        }

        private void insertEstate()
        {
            // Duplicate points are removed before the estate is built from the polygon.
            this.Poly.RemoveDuplicates();
            BEnvironment environment = AECManager.GetEnvironment(base.document);
            BEstate element = new BEstate(base.document, this.Poly, this.basePropertiesList, false);
            element.Props.ObjectName = ResourceHelper.GetString("strDefaultEstateName");
            element.ConstructSolidGeometry();
            // The estate goes under the tool's foil when the terrain object's foil lists it,
            // otherwise under the terrain object's foil.
            BFoil newParent = environment.Terrain.TerrainObject.Foil.BaseObjectList.Contains(base.Foil) ? base.Foil : environment.Terrain.TerrainObject.Foil;
            base.document.Insert(element, newParent, ResourceHelper.GetString("strInsertEstate"));
            // Clearing the points lets the next polygon start empty.
            this.Poly.Points.Clear();
        }

        public override Result Finish(bool aborted)
        {
            Result result = base.Finish(aborted);
            if (!aborted)
            {
                this.insertEstate();
                return Result.FirstPointFinished;
            }
            return result;
        }

        protected override Result TransferPoint(Vector3 point)
        {
            Result result = base.TransferPoint(point);
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
            {
                this.insertEstate();
                return Result.FirstPointFinished;
            }
            return result;
        }

        public override Result OnKeyDown(object sender, KeyEventArgs e, IViewMapGeo viewMap)
        {
            Result result = base.OnKeyDown(sender, e, viewMap);
            if (ToolStack.Kind(result) == ToolStack.Kind(Result.Finished))
            {
                this.insertEstate();
                return Result.FirstPointFinished;
            }
            return result;
        }
    }
}
