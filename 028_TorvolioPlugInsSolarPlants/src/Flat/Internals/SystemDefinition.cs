/*
 * An ordered list of grid cell positions that together form one system of modules. It turns those
 * cells into world-space polygons for drawing. It also builds tray lines that run along the system
 * and divide it into strips of Grid.GridLengthX_M, using the grid's geometry. Equality is by
 * content and order, so two separate lists holding the same cells in the same order compare equal.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    [Serializable]
    public class SystemDefinition : BaseList<GridIndex>
    {
        public SystemDefinition() : base()
        {
        }

        public SystemDefinition(int capacity) : base(capacity)
        {
        }

        public SystemDefinition(SystemDefinition source) : base(source)
        {
        }

        protected SystemDefinition(SerializationInfo a, StreamingContext b) : base(a, b)
        {
        }

        //---

        public override object Clone()
        {
            return new SystemDefinition(this);
        }

        public override object Copy()
        {
            // Copy reserves room for Count entries and fills them through DeepCopyFieldsTo, while
            // Clone goes through the copy constructor.
            SystemDefinition copy = new SystemDefinition(Count);
            DeepCopyFieldsTo(copy);
            return copy;
        }

        //---

        public Poly3List CreateFieldPolygons(Grid theGrid)
        {
            Poly3List systemPolyList = new Poly3List();

            for(int i = 0;i < Count;i++)
            {
                // Each cell polygon comes from the grid in local coordinates and is moved to world
                // space with the grid's transform before it is added, one polygon per cell in list
                // order.
                Poly3 poly = new Poly3(theGrid.GetGridFieldPoly(this[i]));
                poly.Transform(theGrid.LocalToWorldTransformation);
                systemPolyList.Add(poly);
            }

            return systemPolyList;
        }

        public Line2List CreateTrayLines(Grid theGrid)
        {
            Line2List trayLines = new Line2List();

            // Union of the bounds of every cell; it stays null for an empty list, which then
            // yields no lines.
            BBox2 bounds = null;

            for(int i = 0;i < Count;i++)
            {
                BBox2 fieldBounds = theGrid.GetGridFieldBounds(this[i]);

                if((object)bounds == null)
                    bounds = fieldBounds;
                else
                    bounds.AddBounds(fieldBounds);
            }

            //---

            if((object)bounds == null)
                return trayLines;

            // With DefaultDirY the lines are vertical: one edge at min.x, one line at each
            // Grid.GridLengthX_M step in between, and one edge at max.x. For a width of three
            // steps, yTrays is 3, giving lines at min.x, min.x plus one step, min.x plus two steps
            // and max.x, four in all. A width that rounds to 1 or 0 gives only the two edges.
            if(theGrid.DefaultDirY == true)
            {
                trayLines.Add(new Line2(bounds.min.x, bounds.min.y, bounds.min.x, bounds.max.y));
                int yTrays = Util.RoundToInt(bounds.Width / Grid.GridLengthX_M);
                if(yTrays > 1)
                {
                    double pos = bounds.min.x;
                    for(int i = 1;i < yTrays;i++)
                    {
                        pos += Grid.GridLengthX_M;
                        trayLines.Add(new Line2(pos, bounds.min.y, pos, bounds.max.y));
                    }
                }
                trayLines.Add(new Line2(bounds.max.x, bounds.min.y, bounds.max.x, bounds.max.y));
            }
            else
            {
                // Otherwise the same pattern runs horizontally, stepping up from min.y by
                // Grid.GridLengthX_M, with the count taken from the height.
                trayLines.Add(new Line2(bounds.min.x, bounds.min.y, bounds.max.x, bounds.min.y));
                int xTrays = Util.RoundToInt(bounds.Height / Grid.GridLengthX_M);
                if(xTrays > 1)
                {
                    double pos = bounds.min.y;
                    for(int i = 1;i < xTrays;i++)
                    {
                        pos += Grid.GridLengthX_M;
                        trayLines.Add(new Line2(bounds.min.x, pos, bounds.max.x, pos));
                    }
                }
                trayLines.Add(new Line2(bounds.min.x, bounds.max.y, bounds.max.x, bounds.max.y));
            }

            return trayLines;
        }

        //---

        public static bool operator ==(SystemDefinition sysDef1, SystemDefinition sysDef2)
        {
            // Two nulls are equal, and a null left side differs from anything else; a null right
            // side is handled by Equals.
            if((object)sysDef1 == null && (object)sysDef2 == null)
                return true;
            if((object)sysDef1 == null)
                return false;
            return sysDef1.Equals(sysDef2);
        }

        public static bool operator !=(SystemDefinition sysDef1, SystemDefinition sysDef2)
        {
            return !(sysDef1 == sysDef2);
        }

        public override bool Equals(object obj)
        {
            SystemDefinition sd = obj as SystemDefinition;
            if((object)sd == null)
                return false;

            if((object)this == (object)sd)
                return true;

            if(sd.Count != Count)
                return false;

            for(int i = 0;i < Count;i++)
            {
                if(this[i].Equals(sd[i]) == false)
                    return false;
            }

            return true;
        }

        /// <summary>
        /// XOR of the items ignores order while Equals does not, which still gives equal lists
        /// equal hashes; a position listed twice cancels out of the XOR.
        /// </summary>
        public override int GetHashCode()
        {
            int result = Count.GetHashCode();

            foreach(GridIndex item in this)
                result ^= item.GetHashCode();

            return result;
        }

        public override string ToString()
        {
            return String.Format("SystemDefinition ({0} fields)", Count);
        }
    }
}
