/*
 * Builds 2D sections through an IFC model. createSectionalHelperList flattens every mesh,
 * recursing through block references, into a SolidHelper that carries its accumulated
 * transformation and a world bounding box. It then loads or builds the global thermal material
 * table, which is stored as XML inside a dedicated block, and computes the boxes. Section markers
 * are block references whose block holds an arrow mesh, an attribute with the properties XML, and
 * a box mesh that marks the cut volume. createSectionalLines runs on the filled helper list. It
 * intersects each overlapping solid with that box, split into one piece per material layer where
 * asked, and maps the loops into the plane of the cut.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

using Torvolio.CyCore;
using Torvolio.CyGUI;
using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.PrilaZo;

using MelviZa.Ifc.Helper;

using devDept.Eyeshot;
using devDept.Eyeshot.Control;
using devDept.Eyeshot.Entities;
using devDept.Eyeshot.Translators;
using devDept.Geometry;
using Plane = devDept.Geometry.Plane;




namespace MelviZa.Ifc
{
    public partial class IfcSectionalModeler
    {
#region internal class

        /// <summary>
        /// Holds the defaults one element's thermal materials get: a type code, a material name, a
        /// conductivity value and a color. getThermalMaterials fills it with defaults, setMatValue
        /// overrides them by IFC keyword, and the result is copied into every material of that
        /// element.
        /// </summary>
        private class MaterialPreset
        {
            string typ, name;
            double lamb;
            Color color;

            public MaterialPreset()
            {
            }

            public string Typ
            {
                get { return typ; }
                set { typ = value; }
            }
            public string Name
            {
                get { return name; }
                set { name = value; }
            }
            public double Lamb
            {
                get { return lamb; }
                set { lamb = value; }
            }
            public Color colo
            {
                get { return color; }
                set { color = value; }
            }
        }

        /// <summary>
        /// One flattened mesh, with the product of the block-reference transformations above it and
        /// a bounding box for fast overlap rejection. Entries built for block references carry no
        /// mesh and serve only as ParentRef. The parent chain lets GetSectionalEntityType walk up
        /// to the first entity that has an IFC keyword.
        /// </summary>
        internal class SolidHelper
        {
            /// <summary>
            /// These start as the mesh's own untransformed box. They become world coordinates only
            /// after CheckMaxMinBox runs with CntMult above zero.
            /// </summary>
            Point3D minBox;
            Point3D maxBox;

            Entity refEntity;
            SolidHelper refParent;
            Mesh refMesh;
            Transformation transform44;

            /// <summary>
            /// Counts the applied transformations. Zero means M44 is still identity, so the stored
            /// box needs no recomputation.
            /// </summary>
            int multCount;

            /// <summary>
            /// mesh is null for block-reference nodes, whose box then stays at the origin.
            /// </summary>
            public SolidHelper(Mesh mesh, Entity entRef, SolidHelper parent)
            {
                if (mesh != null)
                {
                    boxMin = mesh.BoxMin.Clone() as Point3D;
                    boxMax = mesh.BoxMax.Clone() as Point3D;
                }
                else
                {
                    boxMin = new Point3D();
                    boxMax = new Point3D();
                }

                MeshRef = mesh;

                EntityRef = entRef;
                ParentRef = parent;

                // Scaling by 1 makes M44 the identity until AddTransformation is called.
                M44 = new Transformation();
                M44.Scaling(1);

                CntMult = 0;
            }

            public Point3D boxMin
            {
                get { return minBox; }
                private set { minBox = value; }
            }

            public Point3D boxMax
            {
                get { return maxBox; }
                private set { maxBox = value; }
            }

            public Entity EntityRef
            {
                get { return refEntity; }
                set { refEntity = value; }
            }

            public SolidHelper ParentRef
            {
                get { return refParent; }
                private set { refParent = value; }
            }

            public Mesh MeshRef
            {
                get { return refMesh; }
                private set { refMesh = value; }
            }

            public Transformation M44
            {
                get { return transform44; }
                private set { transform44 = value; }
            }

            public int CntMult
            {
                get { return multCount; }
                private set { multCount = value; }
            }

            /// <summary>
            /// Premultiplies, so each later call acts after the earlier ones. createIfcSectional
            /// adds an inner block's transformation before the outer one: T1 then T2 gives M44 = T2
            /// * T1. If the product throws, M44 and CntMult keep their values.
            /// </summary>
            public void AddTransformation(Transformation mt)
            {
                try
                {
                    M44 = mt * M44;
                    CntMult++;
                }
                catch (Exception)
                {
                }
            }

            /// <summary>
            /// Rebuilds the box from the transformed solid, which is costly, so this is skipped
            /// while no transformation was added. The temporary solid is disposed here. It needs
            /// MeshRef to be set, which holds for every entry that createIfcSectional puts in the
            /// list.
            /// </summary>
            public void CheckMaxMinBox()
            {
                if (CntMult > 0)
                {
                    using (var solid = getSolid())
                    {
                        boxMin = solid.BoxMin.Clone() as Point3D;
                        boxMax = solid.BoxMax.Clone() as Point3D;
                    }
                }
            }

            /// <summary>
            /// Creates a new solid on every call. The caller owns it, and the cached mesh stays
            /// untransformed.
            /// </summary>
            public Solid getSolid()
            {
                var solid = MeshRef.ConvertToSolid();
                solid.TransformBy(M44);

                return solid;
            }

            /// <summary>
            /// Axis-aligned overlap test between the solid's box and this entry's box. Only strict
            /// separation rejects, so boxes that touch count as fitting. Example: entry X range
            /// 0..2 and solid X range 2..3 gives true.
            /// </summary>
            public bool FitInWithBoxMaxMin(Solid solid)
            {
                if (solid.BoxMax.X < boxMin.X)
                    return false;
                if (solid.BoxMax.Y < boxMin.Y)
                    return false;
                if (solid.BoxMax.Z < boxMin.Z)
                    return false;

                if (solid.BoxMin.X > boxMax.X)
                    return false;
                if (solid.BoxMin.Y > boxMax.Y)
                    return false;
                if (solid.BoxMin.Z > boxMax.Z)
                    return false;

                return true;
            }
        }

#endregion

        /// <summary>
        /// Names of the four materials made by CreateMaterials. The Exported variants are chosen
        /// when the section properties carry a non-empty guid.
        /// </summary>
        internal const string strSectionArrowMatName = "SectionArrowMatName";
        internal const string strSectionArrowMatNameExported = "SectionArrowMatNameExported";
        internal const string strSectionBoxMatName = "SectionBoxMatName";
        internal const string strSectionBoxMatNameExported = "SectionBoxMatNameExported";

        IfcModel ifcModel;

        IfcSectionModelerProperties properties;

        /// <summary>
        /// Stays null until createSectionalHelperList runs. createSectionalBoxes clears it after a
        /// failure.
        /// </summary>
        List<IfcSectionalModeler.SolidHelper> solidHelpers;

        IfcThermalMaterialList globalThermalMaterials;

        public IfcSectionalModeler(IfcModel model)
        {
            ifcModel = model;

            Properties = new IfcSectionModelerProperties();

            GlobalThermalMaterials = new IfcThermalMaterialList();
        }

        public IfcSectionModelerProperties Properties
        {
            get { return properties; }
            private set { properties = value; }
        }

        internal List<IfcSectionalModeler.SolidHelper> SolidHelpers
        {
            get { return solidHelpers; }
            private set { solidHelpers = value; }
        }

        public IfcThermalMaterialList GlobalThermalMaterials
        {
            get { return globalThermalMaterials; }
            private set { globalThermalMaterials = value; }
        }

        /// <summary>
        /// Adds each material only when its name is missing, so repeated calls add no duplicates.
        /// Arrows get alpha 200, boxes alpha 20.
        /// </summary>
        public void CreateMaterials()
        {
            if (!ifcModel.Materials.Contains(strSectionArrowMatName))
            {
                int ind = ifcModel.Materials.Add(new Material(strSectionArrowMatName,
                    Color.FromArgb(200, Color.Blue)));
            }
            if (!ifcModel.Materials.Contains(strSectionArrowMatNameExported))
            {
                int ind = ifcModel.Materials.Add(new Material(strSectionArrowMatNameExported,
                    Color.FromArgb(200, Color.Green)));
            }

            if (!ifcModel.Materials.Contains(strSectionBoxMatName))
            {
                int ind = ifcModel.Materials.Add(new Material(strSectionBoxMatName,
                    Color.FromArgb(20, Color.LightGray)));
            }
            if (!ifcModel.Materials.Contains(strSectionBoxMatNameExported))
            {
                int ind = ifcModel.Materials.Add(new Material(strSectionBoxMatNameExported,
                    Color.FromArgb(20, Color.LightGray)));
            }
        }

        /// <summary>
        /// Factor from the current block units to metres. For millimetres it is 0.001, so 1.0 /
        /// factor = 1000 model units per metre.
        /// </summary>
        public double GetUnitFactor()
        {
            return Utility.GetLinearUnitsConversionFactor(ifcModel.CurrentBlock.Units,
                    linearUnitsType.Meters);
        }

        /// <summary>
        /// Returns three entities in a fixed order: 0 the arrow mesh, 1 the attribute holding the
        /// properties XML, 2 the box mesh. createSectionalLines reads index 2 as the box. Sizes in
        /// the properties are metres and are scaled by d0 into model units. Any exception yields an
        /// empty list.
        /// </summary>
        EntityList createSectionalEntityList(IfcSectionalProperties isp)
        {
            try
            {
                double fact = Utility.GetLinearUnitsConversionFactor(ifcModel.CurrentBlock.Units,
                    linearUnitsType.Meters);

                bool exported = false;
                Color colorbox = Color.Red;

                if (!isp.guid.Equals(Guid.Empty))
                {
                    exported = true;
                }

                var elist = new EntityList();

                // d0 is the number of model units in one metre. In a millimetre model, d0 = 1000,
                // db0 = d1a = 100 and db1 = 200.
                double d0 = 1.0 / fact;
                double db0 = 0.1 * d0;

                double d1a = 0.1 * d0;

                double db1 = db0 * 2;
                double dbw = isp.sh1 * d0;
                double dbh = isp.sh2 * d0;

                // Uses the six-argument overload: dd = db0, dh = d1a and db = db1, so the arrow
                // bar is 0.1 m thick and its arms reach 0.3 m.
                var meshH = createQuadArrow(dbw, dbh, db0, d1a, db1, Plane.XY);

                meshH.Regen(0.1);
                meshH.Color = Color.FromArgb(100, colorbox);
                meshH.MaterialName = exported ? strSectionArrowMatNameExported : strSectionArrowMatName;
                meshH.ColorMethod = colorMethodType.byLayer;

                // The arrow is extruded along Z by db0, which equals d1a here. Shifting it back by
                // half that amount centres it on the section plane z = 0, for example -50 in
                // millimetres.
                meshH.Translate(0, 0, -d1a / 2);

                elist.Add(meshH);

                // The attribute's CustomData Description carries the serialized section
                // properties, so the marker can be read back later.
                var attr = new devDept.Eyeshot.Entities.Attribute(new Plane(new Vector3D(1, 0, 0)),
                    new Point3D(0, 0, 0), "h1", "0", 10);

                attr.Alignment = devDept.Eyeshot.Entities.Text.alignmentType.MiddleCenter;
                attr.Color = Color.Green;
                attr.ColorMethod = colorMethodType.byLayer;
                attr.EntityData = new MelviZa.Ifc.Helper.CustomData
                {
                    Description = isp.GetXmlString()
                };

                elist.Add(attr);

                // Box size: thickness t along X, h1 + h2 along Y and b1 + b2 along Z. The
                // translation below makes Y span -h2..h1 and Z span -b1..b2. Example: h1 = 2 and
                // h2 = 1 in millimetres give Y from -1000 to 2000.
                double w = isp.t * d0;
                double d = (isp.b1 + isp.b2) * d0;
                double h = (isp.h1 + isp.h2) * d0;

                Mesh meshW = Mesh.CreateBox(w, h, d);
                meshW.Regen(0.1);

                meshW.Color = Color.FromArgb(10, colorbox);
                meshW.Translate(0, -isp.h2 * d0, -isp.b1 * d0);

                meshW.MaterialName = exported ? strSectionBoxMatNameExported : strSectionBoxMatName;
 
                meshW.ColorMethod = colorMethodType.byLayer;

                elist.Add(meshW);

                return elist;
            }
            catch
            {
                return new EntityList();
            }
        }

        /// <summary>
        /// Makes a new block named from the section prefix plus the current block count, fills it
        /// with the marker entities and inserts a reference at the origin. The reference is placed
        /// on the section layer and moved by mT. Returns the new reference.
        /// </summary>
        public Entity CreateSectionElement(IfcSectionalProperties secData,
            Transformation mT)
        {
            int nSec = this.ifcModel.Blocks.Count;
            string nS = string.Format("{0}{1}", strSectionBlockName, nSec);

            Block block = new Block(string.Format(nS, nSec));
            EntityList elist = createSectionalEntityList(secData);
            block.Entities.AddRange(elist);

            this.ifcModel.Blocks.Add(block);

            BlockReference bref = new BlockReference(0, 0, 0, nS, 0);
            bref.LayerName = strSectionalLayerNamePlural;

            bref.TransformBy(mT);

            this.ifcModel.Entities.Add(bref);

            return bref;
        }

        /// <summary>
        /// Rebuilds the marker block's content in place, so every reference to that block shows the
        /// new properties. Returns false for a null reference, a name without the section prefix,
        /// or a missing block. refresh regenerates and redraws.
        /// </summary>
        public bool ChangeSectionElement(BlockReference bref, IfcSectionalProperties secData, bool refresh)
        {
            if (bref == null)
                return false;

            if (bref.BlockName.IndexOf(strSectionBlockName) > -1)
            {
                Block block;
                if (ifcModel.Blocks.TryGetValue(bref.BlockName, out block))
                {
                    block.Entities.Clear();

                    EntityList elist = createSectionalEntityList(secData);
                    block.Entities.AddRange(elist);

                    if (refresh)
                    {
                        ifcModel.Entities.Regen();
                        ifcModel.Invalidate();
                    }

                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Post-multiplies a rotation of pi about Y, so the turn happens in the marker's own frame:
        /// local X and Z change sign and the arrow faces the other way. Entities are always
        /// regenerated; the view is redrawn only with refresh.
        /// </summary>
        public bool SectionalElementTurn180(BlockReference bref, bool refresh)
        {
            if (bref.BlockName.IndexOf(strSectionBlockName) > -1)
            {
                Transformation aT = new Transformation();
                aT.Rotation(Math.PI, Vector3D.AxisY);
                Transformation rT = bref.Transformation * aT;

                bref.Transformation = rT;
                ifcModel.Entities.Regen();

                if (refresh)
                    ifcModel.Invalidate();

                return true;
            }

            return false;
        }

        /// <summary>
        /// Post-multiplies a quarter turn about the marker's own X axis. positiv selects +90 or -90
        /// degrees.
        /// </summary>
        public bool SectionalElementTurnInView(BlockReference bref, bool positiv, bool refresh)
        {
            if (bref.BlockName.IndexOf(strSectionBlockName) > -1)
            {
                double d = positiv ? 1.0 : -1.0;

                Transformation aT = new Transformation();
                aT.Rotation(Math.PI / 2 * d, Vector3D.AxisX);
                Transformation rT = bref.Transformation * aT;

                bref.Transformation = rT;
                ifcModel.Entities.Regen();

                if (refresh)
                    ifcModel.Invalidate();

                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns null for anything that is not an Entity, including null.
        /// </summary>
        public static IfcProperties GetIfc(object o)
        {
            var e = o as Entity;
            if (e != null)
            {
                return e.IfcProperties;
            }

            return null;
        }

        /// <summary>
        /// Splits a wall solid into one piece per material layer. The solid is moved back into its
        /// element's frame by the inverse of M44 * GlobalTransformation, where layers stack along Y
        /// from BoxMin.Y. Each slice box spans the full X and Z with a 0.1 m margin. Layer
        /// thickness in metres times dof gives its depth. Pieces go back to world space and are
        /// added with their layer. Example (mm, dof = 1000): layers 0.2 and 0.1 give slices
        /// start-100..start+200 and start+200..start+400.
        /// </summary>
        void clipInsulationLayer(Solid solid,
            SolidHelper na, IfcThermalMaterialList tml,
            Dictionary<Solid, IfcThermalMaterial> dic)
        {
            var ifc = GetIfc(na.EntityRef);

            double dof = 1.0 / GetUnitFactor();

            var T44 = na.M44 * ifc.GlobalTransformation;

            var itrT = T44.Clone() as Transformation;
            itrT.Invert();

            var wall = solid.Clone() as Solid;
            wall.TransformBy(itrT);

            var ddelta = 0.1 * dof;

            double dinx = wall.BoxMin.Z;
            double dstart = wall.BoxMin.Y;
            double dh = wall.BoxSize.Z + 2 * ddelta;
            double dw = wall.BoxSize.X + 2 * ddelta;

            double dx = dstart;
            for (int b = 0; b < tml.Count; b++)
            {
                double dd = tml[b].Thickness * dof;

                // The first and last slices reach ddelta beyond the wall's faces, so those faces
                // lie inside a box and are not lost at the boundary.
                if (b==0)
                    dd += ddelta;
                else
                {
                    if (b >= (tml.Count - 1))
                        dd += ddelta;
                }

                var boxT = Solid.CreateBox(dw, dd, dh);

                if (b == 0)
                {
                    boxT.Translate(-ddelta, dx - ddelta, dinx - ddelta);
                }
                else
                {
                    if (b >= (tml.Count - 1))
                        boxT.Translate(-ddelta, dx, dinx - ddelta);
                    else
                        boxT.Translate(-ddelta, dx, dinx - ddelta);
                }

                var solids = Solid.Intersection(wall, boxT, 0);
                if (solids != null)
                {
                    for (int n = 0; n < solids.Length; n++)
                    {
                        solids[n].TransformBy(T44);

                        dic.Add(solids[n], tml[b]);
                    }
                }

                // Advances by the bare layer thickness, without the margin, so the next slice
                // starts exactly where this layer ends.
                dx += tml[b].Thickness * dof;
            }
        }

        /// <summary>
        /// Same Y-stacked slicing as the wall variant above: slice depth from each layer's
        /// thickness, with a margin added on the first and last slices.
        /// </summary>
        void clipOuEInsulationLayer(Solid solid,
            SolidHelper na,
            IfcThermalMaterialList tml,
            Dictionary<Solid, IfcThermalMaterial> dic)
        {
            var ifc = GetIfc(na.EntityRef);

            double dof = 1.0 / GetUnitFactor();

            var T44 = na.M44 * ifc.GlobalTransformation;

            var itrT = T44.Clone() as Transformation;
            itrT.Invert();

            var wall = solid.Clone() as Solid;
            wall.TransformBy(itrT);

            var ddelta = 0.1 * dof;

            double dstart = wall.BoxMin.Z;
            double _dx = wall.BoxMin.Y;
            double dh = wall.BoxSize.Z + 2 * ddelta;
            double ddh = wall.BoxSize.X + 2 * ddelta;

            double dx = _dx;
            for (int b = 0; b < tml.Count; b++)
            {
                double dd = tml[b].Thickness * dof;

                if (b == 0)
                    dd += ddelta;
                else
                {
                    if (b >= (tml.Count - 1))
                        dd += ddelta;
                }

                var boxT = Solid.CreateBox(ddh, dd, dh);

                if (b == 0)
                {
                    boxT.Translate(-ddelta, dx - ddelta, dstart - ddelta);
                }
                else
                {
                    if (b >= (tml.Count - 1))
                        boxT.Translate(-ddelta, dx, dstart - ddelta);
                    else
                        boxT.Translate(-ddelta, dx, dstart - ddelta);
                }

                var solids = Solid.Intersection(wall, boxT, 0);
                if (solids != null)
                {
                    for (int n = 0; n < solids.Length; n++)
                    {
                        solids[n].TransformBy(T44);

                        dic.Add(solids[n], tml[b]);
                    }
                }

                dx += tml[b].Thickness * dof;
            }
        }

        /// <summary>
        /// Slab variant: layers stack downward from the top face, BoxMax.Z, along local Z. Each
        /// slice spans the full X and Y with margin delta. Example (mm): layers 0.05 and 0.2 with
        /// delta = 100 give z from top-50 to top+100, then from top-350 to top-50.
        /// </summary>
        void clipDuCInsulationLayer(Solid solid,
            SolidHelper na,
            IfcThermalMaterialList tml,
            Dictionary<Solid, IfcThermalMaterial> dic)
        {
            var ifc = GetIfc(na.EntityRef);

            double dof = 1.0 / GetUnitFactor();

            var T44 = na.M44 * ifc.GlobalTransformation;

            var itrT = T44.Clone() as Transformation;
            itrT.Invert();

            var wall = solid.Clone() as Solid;
            wall.TransformBy(itrT);

            var delta = 0.1 * dof;

            double _dy = wall.BoxMin.Y;
            double dh = wall.BoxSize.X + 2 * delta;
            double ddh = wall.BoxSize.Y + 2 * delta;
            double dx = wall.BoxMin.X;
            double dz = wall.BoxMax.Z;

            for (int b = 0; b < tml.Count; b++)
            {
                double th = tml[b].Thickness * dof;

                if (b == 0)
                    th += delta;
                else
                {
                    if (b >= (tml.Count - 1))
                        th += delta;
                }

                var boxT = Solid.CreateBox(dh, ddh, th);

                if (b == 0)
                {
                    // Here th includes delta, so adding delta back raises only the top edge. The
                    // first slice then covers the slab's top face plus the margin above it.
                    boxT.Translate(dx - delta, _dy - delta, dz - th + delta);
                }
                else
                {
                    if (b >= (tml.Count - 1))
                        boxT.Translate(dx - delta, _dy - delta, dz - th);
                    else
                        boxT.Translate(dx - delta, _dy - delta, dz - th);
                }

                var solids = Solid.Intersection(wall, boxT, 0);
                if (solids != null)
                {
                    for (int n = 0; n < solids.Length; n++)
                    {
                        solids[n].TransformBy(T44);

                        dic.Add(solids[n], tml[b]);
                    }
                }

                dz -= tml[b].Thickness * dof;
            }
        }

        /// <summary>
        /// Maps solid pieces to their thermal material. Layers of 0.0001 m or less are dropped for
        /// slicing. Without layerClip, or with exactly one material, the whole solid gets the first
        /// material. With several materials, walls are sliced along Y, slabs along Z, and other
        /// types keep the whole solid. With an empty list, or at most one thick layer, the whole
        /// solid gets a new default material.
        /// </summary>
        Dictionary<Solid, IfcThermalMaterial> clipInsulationLayer(Solid solid,
            SolidHelper na, bool layerClip)
        {
            var dic = new Dictionary<Solid, IfcThermalMaterial>();

            var tml = getThermalMaterials(na);

            var tmlexp = new IfcThermalMaterialList();
            foreach (var tm in tml)
            {
                if (tm.Thickness > 0.0001)
                    tmlexp.Add(tm);
            }

            if (!layerClip)
            {
                if (tml.Count > 0)
                {
                    dic.Add(solid, tml[0]);
                    return dic;
                }
            }

            if (tml.Count == 1)
                dic.Add(solid, tml[0]);
            else
            {
                if (tmlexp.Count > 1)
                {
                    string type = GetSectionalEntityType(na);
                    switch (type)
                    {
                        default:
                            dic.Add(solid, tml[0]);
                            break;

                        case strIfcWall:
                            clipInsulationLayer(solid, na, tmlexp, dic);
                            break;

                        case strIfcWallStandardCase:
                            clipInsulationLayer(solid, na, tmlexp, dic);
                            break;

                        case strIfcSlab:
                            clipDuCInsulationLayer(solid, na, tmlexp, dic);
                            break;
                    }
                }
                else
                {
                    dic.Add(solid, new IfcThermalMaterial());
                }
            }

            return dic;
        }

        /// <summary>
        /// Overload for callers that need only the keyword, not the entity that carries it.
        /// </summary>
        internal static string GetSectionalEntityType(SolidHelper entry)
        {
            if (entry == null)
                return string.Empty;

            Entity dummy = null;

            return GetSectionalEntityType(entry, ref dummy);
        }

        /// <summary>
        /// Returns the first non-empty IFC keyword found from entry up through its ParentRef chain,
        /// and sets ent to the entity that has it. If none is found it returns empty and leaves ent
        /// unchanged. Example: a mesh with no keyword inside a keyed block reference returns that
        /// reference's keyword.
        /// </summary>
        internal static string GetSectionalEntityType(SolidHelper entry, ref Entity ent)
        {
            if (entry == null)
                return string.Empty;

            string type = IfcModel.GetIfcKeyword(entry.EntityRef);
            if (type != string.Empty)
            {
                ent = entry.EntityRef;
                return type;
            }

            type = GetSectionalEntityType(entry.ParentRef, ref ent);
            if (type != string.Empty)
                return type;

            return string.Empty;
        }

        /// <summary>
        /// Builds the materials of one element. There is one entry per name/thickness pair in the
        /// keyed entity's IFC Materials, each filled from the preset for that type. With no pairs
        /// but a known type, a single zero-thickness entry is added. Keys are renumbered "Layer 1",
        /// "Layer 2" in list order. Any exception gives an empty list.
        /// </summary>
        internal IfcThermalMaterialList getThermalMaterials(SolidHelper par)
        {
            try
            {
                // A factor this close to zero is taken as not yet computed, so it is worked out
                // before any thickness is scaled.
                if (ifcModel.UnitConversionFactor < 1e-8)
                {
                    ifcModel.CalcUnitFactor();
                }

                var qa = new MaterialPreset();
                qa.Typ = "1732313P";
                qa.Name = "beton";
                qa.Lamb = 2.3;
                qa.colo = Color.Gray;

                var tml = new IfcThermalMaterialList();

                Entity ip = null;
                var et = GetSectionalEntityType(par, ref ip);

                setMatValue(qa, et);

                var ip1 = GetIfc(ip);
                if (ip1 != null)
                {
                    if (ip1.Materials.Count > 0)
                    {
                        foreach (var kv in ip1.Materials)
                        {
                            var tm = new IfcThermalMaterial();

                            tm.ElementKeyWord = et;
                            tm.ElementType = qa.Typ;
                            tm.Name = kv.Key;

                            // Thickness is the raw value times UnitConversionFactor: 240 with
                            // 0.001 gives 0.24. NaN or infinite values become zero, which later
                            // drops the layer from slicing.
                            if (!double.IsNaN(kv.Value) && !double.IsInfinity(kv.Value))
                                tm.Thickness = kv.Value * ifcModel.UnitConversionFactor;
                            else
                                tm.Thickness = 0;

                            tm.C1MaterialName = qa.Name;
                            tm.Lambda = qa.Lamb;
                            tm.HeatColor = qa.colo;

                            tml.Add(tm);
                        }
                    }
                }

                if (tml.Count < 1)
                {
                    if (et != string.Empty)
                    {
                        var tm = new IfcThermalMaterial();

                        tm.ElementKeyWord = et;
                        tm.ElementType = qa.Typ;
                        tm.Name = "";
                        tm.Thickness = 0;
                        tm.C1MaterialName = qa.Name;
                        tm.Lambda = qa.Lamb;
                        tm.HeatColor = qa.colo;

                        tml.Add(tm);
                    }
                }

                int n = 1;
                foreach (var tm in tml)
                    tm.Key = string.Format("Layer {0}", n++);

                return tml;
            }
            catch
            {
                return new IfcThermalMaterialList();
            }
        }

        /// <summary>
        /// Overrides the preset by IFC keyword. Some cases change only the type code; others also
        /// change name, conductivity and color. Keywords that match no case, and null, keep the
        /// defaults.
        /// </summary>
        private void setMatValue(MaterialPreset qa, string _et)
        {
            if (_et != null)
            {
                switch (_et)
                {
                    case strIfcFurnishingElement:
                        qa.Typ = "9123985V";
                        break;

                    case strIfcBeam:
                    case strIfcBuildingElementProxy:
                        qa.Typ = "3162638P";
                        break;

                    case strIfcColumn:
                    case strIfcCurtainWall:
                        qa.Typ = "3120980R";
                        break;

                    case strIfcWall:
                    case strIfcWallStandardCase:
                        qa.Typ = "9812776A";
                        qa.Name = "Styropor";
                        qa.Lamb = 0.56;
                        qa.colo = Color.LightGray;
                        break;

                    case strIfcCoveringCOLLECTORS:
                        qa.Typ = "7120179V";
                        qa.Name = "Styrodur";
                        qa.Lamb = 0.040;
                        qa.colo = Color.LightGreen;
                        break;

                    case strIfcStair:
                        qa.Typ = "10239706F";
                        break;

                    case strIfcSlab:
                    case strIfcSpace:
                        qa.Typ = "7865959T";
                        break;

                    case strIfcMember:
                        qa.Typ = "2310199M";
                        qa.Name = "Holz";
                        qa.Lamb = 1;
                        qa.colo = Color.DarkKhaki;
                        break;

                    case strIfcSlabStandardCase:
                    case strIfcCurtainWallCOLLECTOR:
                        qa.Typ = "9816513G";
                        qa.Name = "Glas";
                        qa.Lamb = 0.13;
                        qa.colo = Color.LightBlue;
                        break;

                    case strIfcWindow:
                        qa.Typ = "9817836W";
                        qa.Name = "Glas";
                        qa.Lamb = 0.13;
                        qa.colo = Color.LightBlue;
                        break;

                    case strIfcDoor:
                        qa.Typ = "3445945D";
                        qa.Name = "Glas";
                        qa.Lamb = 0.13;
                        qa.colo = Color.LightBlue;
                        break;
                }
            }
        }

        /// <summary>
        /// Produces the 2D section for one marker. It keeps helpers whose box overlaps the marker
        /// box, splits each into material pieces and intersects every piece with the box. Loops are
        /// mapped into the section frame and kept where they lie on the cut face. Each piece's
        /// segments are chained into contours tagged with the helper and a copy of its global
        /// material. Returns null for no block, no box mesh or any exception.
        /// </summary>
        internal IfcSectional.Results createSectionalLines(IfcModel.SectionEntityHelper ply)
        {
            try
            {
                if (ply.Block == null)
                    return null;

                var result = new IfcSectional.Results();
                result.Lines = new List<Line2>();
                result.YAxis = new List<Line2>();
                result.ZAxis = new List<Line2>();
                result.Origin = new Vector2();
                result.Contours = new List<IfcSectional.PsiThermContour>();

                var msec = createSectionalEntityList(ply.Properties)[2] as Mesh;
                if (msec == null)
                {
                    return null;
                }

                // sol0 is the marker's box in world space, so it can be tested and intersected
                // against the world-space helper solids.
                var sol0 = msec.ConvertToSolid();
                sol0.TransformBy(ply.Block.Transformation);

                var ssecT = ply.Block.Transformation.Clone() as Transformation;

                var invT = ply.Block.Transformation.Clone() as Transformation;
                invT.Invert();

                var toCenter = new Transformation();
                toCenter.Rotation(Math.PI / 2, Vector3D.AxisY);

                // tFull undoes the marker transformation, then turns a quarter about Y so the
                // box's face x = 0 lands on z = 0. Local Z becomes the drawing's X and local Y
                // stays Y. The far face at x = t lands at z = -t and is filtered out below.
                var tFull = toCenter * invT;

                var scale = GetUnitFactor();
                // eps is 0.0001 m in model units; scale turns model units into metres for the 2D
                // output.
                var eps = 0.0001 / scale;

                // 2d geo result

                var envelopesList = new List<SolidHelper>();
                // Broad-phase step: only helpers whose world box overlaps the section box get the
                // costly solid work. SolidHelpers must already be filled here.
                foreach (var env in SolidHelpers)
                {
                    if (env.FitInWithBoxMaxMin(sol0))
                        envelopesList.Add(env);
                }

                foreach (var env in envelopesList)
                {
                    var sol1 = env.getSolid();

                    var dic = clipInsulationLayer(sol1, env, ply.Properties.withLayer);

                    foreach (var kp in dic)
                    {
                        sol1 = kp.Key;
                        // Skips pieces with no X extent, which slicing can leave behind.
                        if (sol1.BoxSize.X <= 0.0001)
                        {
                            continue;
                        }
                        var segs = Solid.IntersectionLoops(sol1, sol0, 0);
                        if (segs == null || segs.Length == 0)
                        {
                            continue;
                        }

                        var lines = new List<Line2>();

                        foreach (var l3d in segs)
                        {
                            // Endpoints are moved in place, so each segment is now in section
                            // coordinates.
                            l3d.P0.TransformBy(tFull);
                            l3d.P1.TransformBy(tFull);

                            // remove not needed Z
                            if (Math.Abs(l3d.P0.Z) >= eps)
                                continue;
                            if (Math.Abs(l3d.P1.Z) >= eps)
                                continue;

                            var v0 = new Vector2(l3d.P0.X * scale,
                                l3d.P0.Y * scale);
                            var v1 = new Vector2(l3d.P1.X * scale,
                                l3d.P1.Y * scale);

                            // Drops segments shorter than 1e-7 m, which would give degenerate
                            // chains.
                            if (v0.GetDistanceTo(v1) <= 1e-07)
                                continue;

                            lines.Add(new Line2(v0, v1));
                        }

                        var tml = kp.Value;
                        // The matching global entry is cloned so that the result can be edited
                        // without changing GlobalThermalMaterials. It is null when no entry
                        // matches.
                        var tmlD = GlobalThermalMaterials.FindItemSameIfcData(tml);

                        if (tmlD != null)
                            tmlD = tmlD.Clone() as IfcThermalMaterial;

                        var plys = new List<Poly2>();
                        var lis = new List<Line2>();

                        // Chains the segments: closed polygons go to plys, leftovers to lis. A
                        // contour is added only when Process succeeds and finds at least one
                        // polygon.
                        var tlo = new MelviZa.Core.LineChainBuilder(lines);
                        if (tlo.Process(plys, lis))
                        {
                            if (plys.Count > 0)
                            {
                                result.Contours.Add(new IfcSectional.PsiThermContour
                                {
                                    Tag = env,
                                    PolyList = plys,
                                    Material = tmlD
                                });
                            }
                        }

                        // When there are leftovers only they go to Lines; otherwise every raw
                        // segment of this piece is added, so the closed outlines are drawn as
                        // lines as well.
                        if (lis.Count > 0)
                        {
                            result.Lines.AddRange(lis);
                        }
                        else
                        {
                            result.Lines.AddRange(lines);
                        }
                    }
                }

                // sort Contour List

                var contL = new List<IfcSectional.PsiThermContour>();
                // Stable split that moves beam and proxy contours behind all others while keeping
                // the relative order within each group.
                var cont1 = new List<IfcSectional.PsiThermContour>();
                foreach (var pst in result.Contours)
                {
                    var pp = pst;
                    var type = GetSectionalEntityType(pp.Tag as SolidHelper);
                    if (type == strIfcBeam || type == strIfcBuildingElementProxy)
                        contL.Add(pp);
                    else 
                        cont1.Add(pp);
                }
                result.Contours = cont1;
                result.Contours.AddRange(contL);

                // coordinate system lines

                var pnt0 = new Point3D(0, 0, 0);
                pnt0.TransformBy(ssecT);
                pnt0.TransformBy(tFull);

                result.Origin = new Vector2(pnt0.X * scale,
                    pnt0.Y * scale);

                // Axis glyph sizes in model units: a 0.4 m shaft, arrow heads starting at 0.3 m
                // and 0.03 m half-width. The first three segments draw the arrow along X, the last
                // three the arrow along Y.
                double dl0 = 0.4 / scale;
                double dh0 = 0.3 / scale;
                double ddh0 = 0.03 / scale;
                double dddh0 = -ddh0;

                var segl3ds = new Segment3D[6]
                {
                    new Segment3D(   0,    0, 0, dl0,    0, 0),
                    new Segment3D(dh0,  ddh0, 0, dl0,    0, 0),
                    new Segment3D(dh0, dddh0, 0, dl0,    0, 0),

                    new Segment3D(   0,    0, 0,    0,  dl0, 0),
                    new Segment3D(ddh0,  dh0, 0,    0,  dl0, 0),
                    new Segment3D(dddh0,  dh0, 0,    0,  dl0, 0)
                };

                // rT = toCenter * invT * ssecT * reToZY. invT cancels ssecT, and the two opposite
                // turns about Y cancel, so rT is the identity up to rounding. The glyph keeps Z =
                // 0 and passes the filter.
                var reToZY = new Transformation();
                reToZY.Rotation(-Math.PI / 2, Vector3D.AxisY);

                var rT = tFull * ssecT;
                rT = rT * reToZY;

                for (int m = 0; m < segl3ds.Length; m++)
                {
                    var l3d = segl3ds[m];

                    l3d.P0.TransformBy(rT);
                    l3d.P1.TransformBy(rT);

                    // remove not needed Z
                    if (Math.Abs(l3d.P0.Z) >= eps)
                        continue;
                    if (Math.Abs(l3d.P1.Z) >= eps)
                        continue;

                    var v0 = new Vector2(l3d.P0.X * scale,
                        l3d.P0.Y * scale);

                    var v1 = new Vector2(l3d.P1.X * scale,
                        l3d.P1.Y * scale);

                    // Segments 0-2 lie along X and are stored as YAxis; segments 3-5 lie along Y
                    // and are stored as ZAxis.
                    if (m < 3)
                    {
                        result.YAxis.Add(new Line2(v0, v1));
                        continue;
                    }

                    result.ZAxis.Add(new Line2(v0, v1));
                }

                return result;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Wraps the table in a single attribute whose CustomData Description holds the table XML.
        /// Returns an empty list on any exception.
        /// </summary>
        EntityList getGlobalThermalMaterialsMarkupEntityList(IfcThermalMaterialList tableMaterials)
        {
            try
            {
                double fact = Utility.GetLinearUnitsConversionFactor(ifcModel.CurrentBlock.Units,
                    linearUnitsType.Meters);

                var elist = new EntityList();

                var attr = new devDept.Eyeshot.Entities.Attribute(new Plane(new Vector3D(1, 0, 0)),
                    new Point3D(0, 0, 0), "h1", "0", 10);

                attr.Alignment = devDept.Eyeshot.Entities.Text.alignmentType.MiddleCenter;
                attr.Color = Color.Green;
                attr.ColorMethod = colorMethodType.byLayer;
                attr.EntityData = new MelviZa.Ifc.Helper.CustomData
                {
                    Description = tableMaterials.GetXmlString()
                };

                elist.Add(attr);

                return elist;
            }
            catch
            {
                return new EntityList();
            }
        }

        /// <summary>
        /// Uses the fixed table block name, so getGlobalThermalMaterialEntityRef can find the
        /// reference again by that name. The reference sits at the origin on no set layer.
        /// </summary>
        Entity createGlobalThermalMaterialsMarkupEntity(IfcThermalMaterialList tableMaterials)
        {
            int n = this.ifcModel.Blocks.Count;
            string nS = string.Format(strGlobalThermalMaterialTableBlockName);

            Block block = new Block(string.Format(nS, n));
            EntityList elist = getGlobalThermalMaterialsMarkupEntityList(tableMaterials);
            block.Entities.AddRange(elist);

            this.ifcModel.Blocks.Add(block);

            BlockReference bref = new BlockReference(0, 0, 0, nS, 0);

            this.ifcModel.Entities.Add(bref);

            return bref;
        }

        /// <summary>
        /// Linear scan of the top-level entities. Returns the first reference to the table block,
        /// or null.
        /// </summary>
        BlockReference getGlobalThermalMaterialEntityRef()
        {
            foreach (var e in ifcModel.Entities)
            {
                if (e is BlockReference &&
                    ((BlockReference)e).BlockName == strGlobalThermalMaterialTableBlockName)
                {
                    return e as BlockReference;
                }
            }

            return null;
        }

        /// <summary>
        /// With an existing table reference, rewrites the stored attribute's XML in place. Nothing
        /// is written if no attribute with CustomData is found. Without a reference, a new block
        /// and reference are made from GlobalThermalMaterials.
        /// </summary>
        public void SaveThermalMaterialTable()
        {
            var bref = getGlobalThermalMaterialEntityRef();
            if (bref != null)
            {
                var att = ifcModel.FindGlobalThermalMaterialsTable(bref).PatentEntity as devDept.Eyeshot.Entities.Attribute;
                if (att != null)
                {
                    var c1 = att.EntityData as CustomData;
                    if (c1 != null)
                    {
                        c1.Description = GlobalThermalMaterials.GetXmlString();
                    }
                }
            }
            else
            {
                createGlobalThermalMaterialsMarkupEntity(GlobalThermalMaterials);
            }
        }

        /// <summary>
        /// Returns null when the model has no table reference, which makes
        /// createSectionalHelperList build a new table.
        /// </summary>
        public IfcThermalMaterialList ReadIfcThermalMaterialTable()
        {
            var bref = getGlobalThermalMaterialEntityRef();
            if (bref != null)
            {
                return ifcModel.FindGlobalThermalMaterialsTable(bref);
            }

            return null;
        }

        /// <summary>
        /// Five-argument form: dd is passed for both dd and dh.
        /// </summary>
        internal Mesh createQuadArrow(double d1, double d2, double db, double dd, Plane pl)
        {
            return createQuadArrow(d1, d2, dd, dd, db, pl);
        }

        /// <summary>
        /// Outline in plane pl: a bar from x = 0 to dd, with an arm to ay1 and an arrow tip at ax1
        /// at each end, at +d1 and -d2. The outline is extruded by dd. Example with dd = 100, db =
        /// 200 and d1 = 1000: tip at (500, 1000), head spanning y = 800..1200, arm y = 950..1050.
        /// </summary>
        internal Mesh createQuadArrow(double d1, double d2, double dd, double dh,
            double db, Plane pl)
        {
            double fact = Utility.GetLinearUnitsConversionFactor(ifcModel.CurrentBlock.Units,
                    linearUnitsType.Meters);

            double ax = 0;
            double ay = dd;
            double ay1 = ay + db;
            double ax1 = ay1 + 2 * dd;
            double lx = d1 - 2 * dd;
            double lx1 = d1 - 1 * dd / 2;
            double lx2 = d1 - 0;
            double lx3 = d1 + 1 * dd / 2;
            double lx4 = d1 + 2 * dd;
            double ly = d2 - 2 * dd;
            double ly1 = d2 - 1 * dd / 2;
            double ly2 = d2 - 0;
            double ly3 = d2 + 1 * dd / 2;
            double ly4 = d2 + 2 * dd;

            devDept.Eyeshot.Entities.Region reg = new devDept.Eyeshot.Entities.Region(new LinearPath(pl,
                new Point2D(ax, lx3),
                new Point2D(ay1, lx3),
                new Point2D(ay1, lx4),
                new Point2D(ax1, lx2),
                new Point2D(ay1, lx),
                new Point2D(ay1, lx1),
                new Point2D(ay, lx1),
                new Point2D(ay, -ly1),
                new Point2D(ay1, -ly1),
                new Point2D(ay1, -ly),
                new Point2D(ax1, -ly2),
                new Point2D(ay1, -ly4),
                new Point2D(ay1, -ly3),
                new Point2D(ax, -ly3),
                new Point2D(ax, lx3)
            ), pl);

            double diGr = 1.0 / fact;
            // The extrusion's second argument is 0.0001 metres expressed in model units.
            var mesh = reg.ExtrudeAsMesh(ay, 0.0001 * diGr, Mesh.natureType.Smooth);

            return mesh;
        }

        /// <summary>
        /// Recursive flattening into elist. Meshes with an X extent of 0.0001 or less are skipped.
        /// References to section marker blocks are skipped so the markers are never cut. For any
        /// other found block, a mesh-less node becomes the parent of its children, and after
        /// recursion the reference's full transformation is added to every entry appended since
        /// nstart, nested ones included. Other entity kinds are ignored.
        /// </summary>
        static void createIfcSectional(Workspace ws, Entity enty, List<SolidHelper> elist, SolidHelper parent)
        {
            if (enty is Mesh)
            {
                var mesh = enty as Mesh;
                if (mesh != null)
                {
                    if (mesh.BoxSize.X <= 0.0001)
                        return;

                    elist.Add(new SolidHelper(mesh, enty, parent));
                }
            }
            else if (enty is BlockReference)
            {
                var bref = (BlockReference)enty;
                if (bref.BlockName.IndexOf(strSectionBlockName) >= 0)
                    return;

                Block block;
                if (ws.Blocks.TryGetValue(bref.BlockName, out block))
                {
                    var nap = new SolidHelper(null, enty, parent);
                    // Marks where this reference's entries start in elist, so only they receive
                    // its transformation.
                    int nstart = elist.Count;

                    foreach (var item in block.Entities)
                    {
                        createIfcSectional(ws, item, elist, nap);
                    }

                    var mt = bref.GetFullTransformation(ws.Blocks);
                    if (mt!=null)
                    {
                        for(int n = nstart; n<elist.Count; n++)
                        {
                            elist[n].AddTransformation(mt);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Flattens all top-level entities. It then drops entries whose resolved IFC type is one of
        /// the excluded keywords; entries with no type fall to default and are kept.
        /// </summary>
        static List<SolidHelper> getIfcSectional(Workspace ws)
        {
            var elist = new List<SolidHelper>();

            foreach (var e in ws.Entities)
            {
                createIfcSectional(ws, e, elist, null);
            }

            var elist1 = new List<SolidHelper>();

            foreach (var e in elist)
            {
                string type = IfcSectionalModeler.GetSectionalEntityType(e);
                switch (type)
                {
                    default:
                        elist1.Add(e);
                        break;

                    case strIfcInventory:
                    case strIfcOpeningElement:
                    case strIfcMechanical:
                    case strIfcElectrical:
                    case strIfcPlate:
                        break;
                }
            }
            return elist1;
        }

        /// <summary>
        /// Recomputes world boxes for all helpers. Above 50 entries a progress dialog is shown.
        /// Above 10000 it advances only every nK entries, so the bar has about 1000 steps: 25000
        /// gives nK = 25 and a maximum of 1001. Any exception clears SolidHelpers, so sections find
        /// nothing, and shows a warning. The dialog is closed in every case.
        /// </summary>
        void createSectionalBoxes()
        {
            CyProgressDialog dlj = null;
            try
            {
                if (SolidHelpers.Count > 50)
                {
                    dlj = new CyProgressDialog();
                    dlj.Text = "Bilde Box";
                    dlj.OverallText = "Anzahl Objekte = " + SolidHelpers.Count;
                    dlj.ShowBothBars = false;
                    dlj.Show();
                    dlj.BringToFront();

                    int n = 0;
                    int nK = 1;
                    if (SolidHelpers.Count > 10000)
                        nK = SolidHelpers.Count/1000;

                    dlj.OverallMaximum = SolidHelpers.Count / nK + 1;

                    foreach (var env in SolidHelpers)
                    {
                        env.CheckMaxMinBox();

                        if (n%nK ==0)
                        {
                            dlj.OverallText = "Anzahl Objekte = " + n;
                            dlj.OverallValue++;
                        }

                        n++;
                    }
                }
                else
                {
                    foreach (var env in SolidHelpers)
                    {
                        env.CheckMaxMinBox();
                    }
                }
            }
            catch(OutOfMemoryException)
            {
                SolidHelpers.Clear();
                DialogResult dr = MessageBox.Show("Not enough memory for optimal setup!", dlj != null ? dlj.Text : string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning);

            }
            catch(Exception)
            {
                SolidHelpers.Clear();
                DialogResult dr = MessageBox.Show("Error in building BoundBox for sectional optimal setup!", dlj != null ? dlj.Text : string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                if(dlj!=null)
                    dlj.Close();
            }
        }

        /// <summary>
        /// Order matters: helpers must exist before a new material table can be built from them,
        /// and the boxes are computed last. A table already stored in the model is preferred over a
        /// rebuilt one; a rebuilt one is saved at once.
        /// </summary>
        internal void createSectionalHelperList()
        {
            SolidHelpers = getIfcSectional(this.ifcModel);

            var gt = ReadIfcThermalMaterialTable();
            if (gt != null)
            {
                GlobalThermalMaterials = gt;
            }
            else
            {
                GlobalThermalMaterials = createGlobalThermalMaterialsList();
                SaveThermalMaterialTable();
            }

            createSectionalBoxes();
        }

        /// <summary>
        /// Union of all helpers' materials, de-duplicated by FindItemSameIfcData. The first
        /// occurrence wins and keeps its per-element "Layer n" key.
        /// </summary>
        internal IfcThermalMaterialList createGlobalThermalMaterialsList()
        {
            var tmlst = new IfcThermalMaterialList();

            foreach (var e in SolidHelpers)
            {
                var tml = getThermalMaterials(e);
                foreach (var tm in tml)
                {
                    var tmA = tmlst.FindItemSameIfcData(tm);
                    if (tmA ==null)
                    {
                        tmlst.Add(tm);
                    }
                }
            }

            return tmlst;
        }
}
}
