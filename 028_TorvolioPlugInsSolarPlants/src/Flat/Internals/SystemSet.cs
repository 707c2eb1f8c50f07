/*
 * A group of system definitions placed together as one block of cells, plus a generator type
 * string kept with them. CreateSystemSetAt builds such a block around a chosen grid cell.
 * IsAssignable checks that every cell of the block is still free on the grid, and
 * CreateFieldPolygons produces the world-space outline of every cell for drawing. The generator
 * type is serialized by name and may be absent from the stream.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyMath;
using Torvolio.CyMath.Collections;
using Torvolio.CyMath.Geo3D;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.PlugIns.SolarPlants.Flat.Internals
{
    [Serializable]
    public class SystemSet : BaseList<SystemDefinition>
    {
        private string supposedGeneratorType = String.Empty;

        //---

        public SystemSet() : base()
        {
        }

        public SystemSet(int capacity) : base(capacity)
        {
        }

        public SystemSet(SystemSet source) : base(source)
        {
            supposedGeneratorType = source.supposedGeneratorType;
        }

        protected SystemSet(SerializationInfo a, StreamingContext b) : base(a, b)
        {
            // GetString throws when the name is missing from the stream, so a set stored without a
            // generator type loads with the empty default.
            try
            {
                supposedGeneratorType = a.GetString("supposedGeneratorType");
            }
            catch(Exception)
            {
                // ignore
            }
        }

        //---

        public override object Clone()
        {
            return new SystemSet(this);
        }

        public override object Copy()
        {
            SystemSet copy = new SystemSet(Count);
            DeepCopyFieldsTo(copy);
            // The generator type is set on the copy here, after the list contents have been
            // copied.
            copy.supposedGeneratorType = supposedGeneratorType;
            return copy;
        }

        //---

        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            base.GetObjectData(info, context);

            info.AddValue("supposedGeneratorType", supposedGeneratorType);
        }

        public string SupposedGeneratorType
        {
            get {
                return supposedGeneratorType;
            }
            set {
                supposedGeneratorType = value;
            }
        }

        //---

        public bool IsAssignable(Grid theGrid)
        {
            // Every cell of every definition must be free according to GridField.IsAssignable. The
            // first taken cell ends the search, and an empty set counts as assignable.
            for(int i = 0;i < Count;i++)
            {
                for(int j = 0;j < this[i].Count;j++)
                {
                    if(theGrid.Fields[this[i][j].Index0, this[i][j].Index1].IsAssignable == false)
                        return false;
                }
            }

            return true;
        }

        public Poly3List CreateFieldPolygons(Grid theGrid)
        {
            Poly3List systemPolyList = new Poly3List();

            for(int i = 0;i < Count;i++)
            {
                for(int j = 0;j < this[i].Count;j++)
                {
                    Poly3 poly = new Poly3(theGrid.GetGridFieldPoly(this[i][j]));
                    poly.Transform(theGrid.LocalToWorldTransformation);
                    systemPolyList.Add(poly);
                }
            }

            return systemPolyList;
        }

        internal double ComputeSpacingFraction()
        {
            // An empty set returns 1.0 without reading this[0].
            if(Count == 0)
                return 1.0;

            // find the first number from 3 on that divides the count of the first system without rest (at most 8)
            int i = 3;
            // For a first system of 10 cells, 3 and 4 leave a remainder and 5 divides, so the
            // result is 4/5 = 0.8. With 11 cells no value from 3 to 7 divides, so the loop stops
            // at 8 and the result is 7/8. An empty first system gives 2/3.
            while((Util.NearZero(this[0].Count % i) == false) && (i < 8))
                i += 1;

            return (i - 1) / (double)i;
        }

        //---

        public static SystemSet CreateSystemSetAt(Grid theGrid, GridIndex gridFieldIndex, int columns, int rows)
        {
            // No set is made when the grid is missing or has fewer cells than the block needs in
            // either direction.
            if((theGrid == null) || (theGrid.FieldCountX < columns) || (theGrid.FieldCountY < rows))
                return null;

            // make a block with columns x rows, centered around the grid field index, restricted to the grid area
            int start0 = Util.Min(Util.Max(gridFieldIndex.Index0 - (columns / 2), 0), theGrid.FieldCountX - columns);
            int start1 = Util.Min(Util.Max(gridFieldIndex.Index1 - (rows / 2), 0), theGrid.FieldCountY - rows);

            // With DefaultDirY, each definition is one column of the block in rising row index;
            // otherwise each definition is one row in rising column index.
            if(theGrid.DefaultDirY == true)
            {
                SystemSet newSystemSet = new SystemSet(columns);

                for(int i = start0;i < (start0 + columns);i++)
                {
                    SystemDefinition newSysDef = new SystemDefinition(rows);

                    for(int j = start1;j < (start1 + rows);j++)
                    {
                        newSysDef.Add(new GridIndex(i, j));
                    }

                    newSystemSet.Add(newSysDef);
                }

                return newSystemSet;
            }
            else
            {
                SystemSet newSystemSet = new SystemSet(rows);

                for(int i = start1;i < (start1 + rows);i++)
                {
                    SystemDefinition newSysDef = new SystemDefinition(columns);

                    for(int j = start0;j < (start0 + columns);j++)
                    {
                        newSysDef.Add(new GridIndex(j, i));
                    }

                    newSystemSet.Add(newSysDef);
                }

                return newSystemSet;
            }
        }
    }
}
