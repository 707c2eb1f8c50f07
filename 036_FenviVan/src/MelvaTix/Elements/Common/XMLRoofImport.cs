/*
 * Lets the user pick an XML file and turns it into roof and wall elements on the story of the
 * given foil. OpenAndCreate loads the file, and ReadContent walks an element named root. Its roof
 * children go down through section, crease, surface and point elements, each level read by its own
 * method, while walls elements at root or roof level become walls collected in m_WallList. Several
 * roofs are joined under one merge group, and a single roof stands alone. The result is read
 * through RoofObject and WallList after OpenAndCreate returns true. The readers catch and log
 * their own exceptions and return null, so a broken child is skipped while its siblings are kept,
 * except that a failed crease drops its whole section.
 */
using System;
using System.Globalization;
using System.Xml;
using System.Diagnostics;
using System.Collections.Generic;

using Infragistics.Win;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements.Roof;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Model;
using Torvolio.CaltaRa.Elements;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Collections;

using Torvolio.CyRoof;

using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CaltaRa.Elements.Wall;
using Torvolio.CaltaRa.Elements.Layer;


using FenviVan.MelvaTix.Elements.Roof;
using FenviVan.MelvaTix.IxreTia;


namespace FenviVan.MelvaTix.Elements.Common
{
    public class XMLRoofImport
    {
        /// <summary>
        /// The import result stays null until ReadContent finds at least one roof. It then holds
        /// either that roof or a merge group of all the roofs.
        /// </summary>
        AECElement m_element = null;
        Document m_document = null;
        BFoil m_foil = null;
        /// <summary>
        /// Defaults from the registered roof shape properties. Each roof gets its own Clone of
        /// them, and m_PropCrease gives every crease its starting values before the file's
        /// attributes overwrite some of them.
        /// </summary>
        RoofShapeProperties m_RoofShapeProperties;
        Section m_PropSection;
        Crease m_PropCrease;
        /// <summary>
        /// Walls from every walls element in the file, at root level or inside a roof. Only
        /// AddRange touches this list, so a second OpenAndCreate on the same instance appends to
        /// it.
        /// </summary>
        List<BaseWall> m_WallList = new List<BaseWall>();


        public XMLRoofImport(Document document, BFoil foil)
        {
            m_document = document;
            m_foil = foil;
            // Exceptions here are swallowed, which can leave the fields below unset. m_PropCrease
            // is null when the default crease is not a Crease, and ReadRoofCrease handles that by
            // skipping the copy.
            try
            {
                // When the lookup for BaseRoofShape returns nothing, a new RoofShapeProperties
                // supplies the defaults instead.
                m_RoofShapeProperties = (RoofShapeProperties)Application.BaseProps.FindBaseProperties(typeof(BaseRoofShape), 0);
                if (m_RoofShapeProperties == null)
                {
                    m_RoofShapeProperties = new RoofShapeProperties();
                }
                m_PropSection = m_RoofShapeProperties.DefaultSection;
                m_PropCrease = m_RoofShapeProperties.DefaultCrease as Crease;
                m_PropSection.CalcCreases();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Returns the named attribute from the reader, or an empty string when GetAttribute
        /// throws.
        /// </summary>
        private string AttributeValue(XmlTextReader r, string sValue)
        {
            try
            {
                return r.GetAttribute(sValue);
            }
            catch
            {
                return "";
            }
        }

        private bool ReadContent(XmlDocument xmlDoc)
        {
            try
            {
                if (xmlDoc.HasChildNodes)
                {
                    foreach (XmlNode xmlRootNode in xmlDoc.ChildNodes)
                    {
                        if (xmlRootNode.NodeType == XmlNodeType.Element)
                        {
                            // Only element children named root are read. The first one that yields
                            // at least one roof sets m_element and returns true, and a root with
                            // no usable roof ends in false.
                            if (xmlRootNode.Name == "root")
                            {
                                // BaseRoofShape
                                List<BaseRoofShape> roofList = ReadBaseRoofShapes(xmlRootNode);
                                if (roofList != null)
                                {

                                    // With two or more roofs, all of them go under one merge group
                                    // on the foil's story, and the group becomes the result. For
                                    // example, three roof elements give one group with three
                                    // children.
                                    if (roofList.Count > 1)
                                    {
                                        BStory story = AECManager.GetStoryFromFoil(m_document, m_foil);
                                        BaseRoofMergeGroup group = new BaseRoofMergeGroup(m_document, story);
                                        foreach (BaseRoofShape roof in roofList)
                                        {
                                            group.AddChildElement(roof, false);
                                        }
                                        m_element = group;
                                        return true;
                                    }
                                    else if (roofList.Count > 0)
                                    {
                                        m_element = roofList[0];
                                        return true;
                                    }
                                }
                            }
                        }
                    }
                }
                return false;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return false;
            }

        }
        private List<BaseRoofShape> ReadBaseRoofShapes(XmlNode xmlRootNode)
        {
            try
            {
                List<BaseRoofShape> roofList = new List<BaseRoofShape>();

                // Roof elements become shapes, with failed ones dropped, and walls elements feed
                // m_WallList as a side effect. An exception returns null, which ReadContent treats
                // like an empty result.
                foreach (XmlNode xmlRoofNode in xmlRootNode.ChildNodes)
                {
                    if ((xmlRoofNode.NodeType == XmlNodeType.Element) && (xmlRoofNode.Name == "roof"))
                    {
                        // BaseRoofShape
                        BaseRoofShape roof = ReadRoofShape(xmlRoofNode);
                        if (roof != null)
                        {
                            roofList.Add(roof);
                        }
                    }
                    else if (xmlRoofNode.Name == "walls")
                    {
                        List<BaseWall> wallList = ReadWallListWalls(xmlRoofNode);
                        if (wallList != null && wallList.Count > 0)
                        {
                            m_WallList.AddRange(wallList);
                        }
                    }
                }
                return roofList;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }
        private BaseRoofShape ReadRoofShape(XmlNode xmlRoofNode)
        {
            try
            {
                Trace.WriteLine("Roof");

                BStory story = AECManager.GetStoryFromFoil(m_document, m_foil);

                // Each roof gets its own clone of the default shape properties, so imported roofs
                // don't share one properties instance.
                BaseRoofShape xRoofElement = new BaseRoofShape(m_document, story, m_RoofShapeProperties.Clone() as RoofShapeProperties);

if (xRoofElement == null)
{
    Trace.WriteLine("ERROR : BaseRoofShape is null!");
    return null;
}

                // sectionPolygon gets one point per accepted section, in document order, so point
                // i belongs to sectionList[i]. A section that fails to read adds neither a section
                // nor a point.
                List<BaseRoofSection> sectionList = new List<BaseRoofSection>();
                Poly3 sectionPolygon = new Poly3();
                foreach (XmlNode xmlRoofShapeNode in xmlRoofNode.ChildNodes)
                {
                    if (xmlRoofShapeNode.NodeType == XmlNodeType.Element)
                    {
                        if (xmlRoofShapeNode.Name == "section")
                        {
                            // BaseRoofSection
                            BaseRoofSection xSectionElement = ReadRoofSection(xmlRoofShapeNode);
                            if (xSectionElement != null)
                            {
                                // The section's x and y attributes give the start corner of its
                                // reference edge. A missing attribute leaves 0, and z stays 0, so
                                // the outline lies in the plane z = 0.
                                double sectionPolygonX = 0.0;
                                double sectionPolygonY = 0.0;
                                double sectionPolygonZ = 0.0;

                                XmlNode xmlSectionPolygonX = xmlRoofShapeNode.Attributes.GetNamedItem("x");
                                // double.Parse uses the invariant culture, so a dot is the decimal
                                // separator. A value that is no number throws, and the catch below
                                // then drops the whole roof.
                                if (xmlSectionPolygonX != null) sectionPolygonX = double.Parse(xmlSectionPolygonX.Value, CultureInfo.InvariantCulture);

                                XmlNode xmlSectionPolygonY = xmlRoofShapeNode.Attributes.GetNamedItem("y");
                                if (xmlSectionPolygonY != null) sectionPolygonY = double.Parse(xmlSectionPolygonY.Value, CultureInfo.InvariantCulture);

                                sectionPolygon.Points.Add(new Vector3(sectionPolygonX, sectionPolygonY, sectionPolygonZ));

                                sectionList.Add(xSectionElement);
                            }
                        }
                        else if (xmlRoofShapeNode.Name == "walls")
                        {
                            List<BaseWall> wallList = ReadWallListWalls(xmlRoofShapeNode);
                            if (wallList != null && wallList.Count > 0)
                            {
                                m_WallList.AddRange(wallList);
                            }
                        }
                    }
                }
                // Each section's reference edge runs from its own corner to the next corner, and
                // the last edge wraps back to the first, which closes the outline. For example,
                // sections at (0,0), (10,0) and (10,8) get edges (0,0) to (10,0), (10,0) to
                // (10,8), and (10,8) to (0,0). A single section gets an edge from its point to the
                // same point.
                for (int i = 0; i < sectionList.Count; ++i)
                {
                    if ((i + 1) < sectionList.Count)
                    {
                        sectionList[i].SectionProperties.Data.ReferenceEdge.p1 = sectionPolygon.Points[i];
                        sectionList[i].SectionProperties.Data.ReferenceEdge.p2 = sectionPolygon.Points[i + 1];
                    }
                    else
                    {
                        sectionList[i].SectionProperties.Data.ReferenceEdge.p1 = sectionPolygon.Points[i];
                        sectionList[i].SectionProperties.Data.ReferenceEdge.p2 = sectionPolygon.Points[0];
                    }

                    xRoofElement.AddChildElement(sectionList[i], false);
                }

                // This runs once, after all sections are attached, so the copy into the shape
                // properties sees the complete set of sections.
                xRoofElement.ShapeProps.ClearBuffer();
                xRoofElement.CopySectionPropertiesToTheRoofShapeStructure(xRoofElement.ShapeProps);

                return xRoofElement;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }
        private List<BaseWall> ReadWallListWalls(XmlNode xmlNode)
        {
            try
            {
                Trace.WriteLine("WallCollection >>");
                List<BaseWall> wallList = new List<BaseWall>();

                // Only element children named wall are read. Walls that fail come back null and
                // are left out, and an exception here returns null, which both callers treat like
                // an empty list.
                foreach (XmlNode xmlWallNode in xmlNode.ChildNodes)
                {
                    if ((xmlWallNode.NodeType == XmlNodeType.Element) && (xmlWallNode.Name == "wall"))
                    {
                        BaseWall xBaseWall = ReadBaseWall(xmlWallNode);
                        if (xBaseWall != null)
                        {
                            wallList.Add(xBaseWall);
                        }
                    }
                }
                Trace.WriteLine("<< WallCollection");
                return wallList;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }
        private BaseWall ReadBaseWall(XmlNode xmlWallNode)
        {
            try
            {
                Trace.WriteLine("BaseWall");

                // Coordinates default to 0 when their attribute is missing, orientation defaults
                // to left and type to Exterior. Orientation and walltype are parsed as integers
                // and cast directly to the enums, so the file must use the enums' numeric values.
                Vector2 p1 = new Vector2();
                Vector2 p2 = new Vector2();
                eWallOrientation eOrientation = eWallOrientation.left;
                WallType eWallType = WallType.Exterior;

                XmlNode xmlWallX1 = xmlWallNode.Attributes.GetNamedItem("x1");
                if (xmlWallX1 != null) p1.x = double.Parse(xmlWallX1.Value, CultureInfo.InvariantCulture);

                XmlNode xmlWallY1 = xmlWallNode.Attributes.GetNamedItem("y1");
                if (xmlWallY1 != null) p1.y = double.Parse(xmlWallY1.Value, CultureInfo.InvariantCulture);

                XmlNode xmlWallX2 = xmlWallNode.Attributes.GetNamedItem("x2");
                if (xmlWallX2 != null) p2.x = double.Parse(xmlWallX2.Value, CultureInfo.InvariantCulture);

                XmlNode xmlWallY2 = xmlWallNode.Attributes.GetNamedItem("y2");
                if (xmlWallY2 != null) p2.y = double.Parse(xmlWallY2.Value, CultureInfo.InvariantCulture);

                XmlNode xmlWallWidth = xmlWallNode.Attributes.GetNamedItem("width");
                if (xmlWallWidth != null) double.Parse(xmlWallWidth.Value, CultureInfo.InvariantCulture);

                XmlNode xmlWallOrientation = xmlWallNode.Attributes.GetNamedItem("orientation");
                if (xmlWallOrientation != null) eOrientation = (eWallOrientation)int.Parse(xmlWallOrientation.Value);

                XmlNode xmlWallType = xmlWallNode.Attributes.GetNamedItem("walltype");
                if (xmlWallType != null) eWallType = (WallType)int.Parse(xmlWallType.Value);

                BStory story = AECManager.GetStoryFromFoil(m_document, m_foil);
                // A missing story throws, and the catch turns that into a logged null wall.
                if (story == null)
                {
                    throw new BaseNullReferenceException("No current story available!");
                }

                /////////////////////////////////////////////
                BasePropertiesCollList xPropertyBaseCollList = Application.BaseProps.FindBasePropertiesList(typeof(BaseWall), (int)eWallType);
                // When nothing is registered for this wall type, new wall and layout properties
                // objects are added to the list. This same list is later passed to the BaseWall
                // constructor.
                if (xPropertyBaseCollList.Count == 0)
                {
                    xPropertyBaseCollList.Add(new BaseWallProperties(typeof(BaseWall), (int)eWallType, false));
                    xPropertyBaseCollList.Add(new BaseLayoutProperties(typeof(BaseWall), (int)eWallType, false));
                }

                BaseWallProperties xPropertyBase = xPropertyBaseCollList.GetTypedObject(typeof(BaseWallProperties)) as BaseWallProperties;
                BaseLayoutProperties xBaseLayoutProperties = xPropertyBaseCollList.GetTypedObject(typeof(BaseLayoutProperties)) as BaseLayoutProperties;

                // If no wall properties come out of the list, a new instance is built with
                // defaults read from the global AEC configuration category named for it. The
                // layout branch below does the same for layout properties.
                if (xPropertyBase == null)
                {
                    xPropertyBase = new BaseWallProperties(typeof(BaseWall), (int)eWallType, true);
                    CyDialogDefaultsEventArgs eventArg = new CyDialogDefaultsEventArgs();
                    eventArg.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.AEC, xPropertyBase)];
                    xPropertyBase.ReadDefaults(eventArg);

                }
                // Wall properties without materials get default materials before their visual
                // materials are instantiated.
                if (xPropertyBase.Materials.Count == 0)
                {
                    xPropertyBase.CreateDefaultMaterials();
                }
                xPropertyBase.Materials.InstantiateVisuMaterials(true);

                if (xBaseLayoutProperties == null)
                {
                    xBaseLayoutProperties = new BaseLayoutProperties(typeof(BaseWall), (int)eWallType, true);
                    CyDialogDefaultsEventArgs eventArg = new CyDialogDefaultsEventArgs();
                    eventArg.ConfigCategory = GlobalConfig.Categories[GlobalConfig.GetCategoryName(CyConfigCategoryType.AEC, xBaseLayoutProperties)];
                    xBaseLayoutProperties.ReadDefaults(eventArg);

                }

                xBaseLayoutProperties.Materials.InstantiateVisuMaterials(true);
                /////////////////////////////////////////////

                double dH = xPropertyBase.Thickness * 0.5;
                // The file gives the wall's reference line, which is shifted by half the wall
                // thickness toward the side named by orientation. For a thickness of 0.24, a left
                // wall is offset by -0.12 and a right wall by +0.12, and any other orientation
                // keeps the line as given.
                Line2 xLine = new Line2(p1, p2);
                if (eOrientation == eWallOrientation.left)
                {
                    xLine = xLine.CreateParallel(-dH);

                }
                else if (eOrientation == eWallOrientation.right)
                {
                    xLine = xLine.CreateParallel(dH);
                }

                // The 2D end points become 3D points, and the wall takes the property list found
                // or filled above.
                return new BaseWall(m_document, story, new Vector3(xLine.p1),
                                    new Vector3(xLine.p2), 0.0, 0.0, xPropertyBaseCollList);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }
        private BaseRoofSection ReadRoofSection(XmlNode xmlIn)
        {
            try
            {
                Trace.WriteLine("RoofSection");

                RoofSectionProperties xSectionOptions = new RoofSectionProperties(typeof(BaseRoofSection), new Line3(), 0);
                BaseRoofSection xRoofSectionElement = new BaseRoofSection(m_document, xSectionOptions);

                // Keeps the data of the first crease read, and only that crease decides the purlin
                // height below.
                Crease xRoofCrease = null;

                foreach (XmlNode xmlNodeIn in xmlIn.ChildNodes)
                {
                    if (xmlNodeIn.NodeType == XmlNodeType.Element)
                    {
                        if (xmlNodeIn.Name == "crease")
                        {
                            // RoofCrease
                            BaseRoofCrease xCreaseElement = ReadRoofCrease(xmlNodeIn, xRoofSectionElement.SectionProperties.Data);
                            if (xCreaseElement != null)
                            {
                                if (xRoofCrease == null)
                                {
                                    xRoofCrease = xCreaseElement.CreaseProperties.Data;
                                }
                                xRoofSectionElement.AddChildElement(xCreaseElement, false);
                            }
                            else
                            {
                                // A crease that fails to read throws here, and the catch then
                                // drops the whole section, so ReadRoofShape skips both the section
                                // and its corner point.
                                throw new Exception("wrong crease");
                            }
                        }
                    }
                }


                // When the first crease is not a verge and its eaves height is fixed, the
                // section's inferior purlin support height is taken from that crease.
                // ReadRoofCrease sets EavesHeightFix to true on each crease it builds.
                if (xRoofCrease != null && !xRoofCrease.IsVerge)
                {
                    Section xSection = xRoofSectionElement.SectionProperties.Data;
                    if (xRoofCrease.EavesHeightFix)
                    {
                        xSection.InferiorPurlin.SuppHeight = xRoofCrease.GetSuppHeight(xSection.InferiorPurlin);
                    }
                }
                return xRoofSectionElement;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }
        private BaseRoofCrease ReadRoofCrease(XmlNode xmlCreaseNode, Section xSection)
        {
            try
            {
                Trace.WriteLine("RoofCrease");

                double dOverhang = 0.0;
                double dPitch = 0.0;
                double dHeight = 0.0;

                XmlNode xmlCreaseOverhang = xmlCreaseNode.Attributes.GetNamedItem("overhang");
                if (xmlCreaseOverhang != null) dOverhang = double.Parse(xmlCreaseOverhang.Value, CultureInfo.InvariantCulture);

                XmlNode xmlCreasePitch = xmlCreaseNode.Attributes.GetNamedItem("pitch");
                if (xmlCreasePitch != null) dPitch = double.Parse(xmlCreasePitch.Value, CultureInfo.InvariantCulture);

                XmlNode xmlCreaseHeight = xmlCreaseNode.Attributes.GetNamedItem("height");
                if (xmlCreaseHeight != null) dHeight = double.Parse(xmlCreaseHeight.Value, CultureInfo.InvariantCulture);

                // The crease starts from the default crease values, if there are any. Only
                // overhang, pitch, height and the derived eaves height come from the file, and
                // missing attributes count as 0.
                Crease xPropCrease = new Crease(xSection);
                if (m_PropCrease != null)
                {
                    xPropCrease.CopyValuesFrom(m_PropCrease);
                }
                RoofCreaseProperties xCreaseOptions = new RoofCreaseProperties(typeof(BaseRoofCrease), xPropCrease, 0);
                // Reads Data back from the properties object, so the values below land on the
                // crease it actually holds, whether its constructor kept the passed instance or
                // copied it.
                xPropCrease = xCreaseOptions.Data;

                xPropCrease.Overhang = dOverhang;
                // The file gives pitch in degrees, and the crease stores radians, so 45 becomes
                // 45·π/180 ≈ 0.785.
                xPropCrease.Pitch = dPitch * Math.PI / 180.0;
                xPropCrease.Height = dHeight;
                // The crease derives its eaves height from the file's height, after pitch and
                // overhang have been assigned.
                xPropCrease.EavesHeight = xPropCrease.GetEavesHeight(dHeight);

                xPropCrease.EavesHeightFix = true;

                BaseRoofCrease xRoofCreaseElement = new BaseRoofCrease(m_document, xCreaseOptions);

                // Each surface child becomes a child of this crease, and surfaces that fail to
                // read are left out.
                foreach (XmlNode xmlCreasePropNode in xmlCreaseNode.ChildNodes)
                {
                    if ((xmlCreasePropNode.NodeType == XmlNodeType.Element) && (xmlCreasePropNode.Name == "surface"))
                    {
                        BaseRoofSurface xSurfaceElement = ReadRoofSurface(xmlCreasePropNode);
                        if (xSurfaceElement != null)
                        {
                            xRoofCreaseElement.AddChildElement(xSurfaceElement, false);
                        }
                    }
                }

                return xRoofCreaseElement;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }

        private BaseRoofSurface ReadRoofSurface(XmlNode xmlNode)
        {
            try
            {
                Trace.WriteLine("RoofSurface");

                RoofSurfaceProperties SurfaceOptions = new RoofSurfaceProperties(typeof(BaseRoofSurface), 0);
                CyRoofSurface roof = new CyRoofSurface();
                // Each point element becomes one edge of the surface, appended in document order,
                // so the order of points in the file sets the outline order. Points that fail to
                // read are skipped, and other child elements are ignored.
                foreach (XmlNode xmlEdgeNode in xmlNode.ChildNodes)
                {
                    if ((xmlEdgeNode.NodeType == XmlNodeType.Element) && (xmlEdgeNode.Name == "point"))
                    {
                        CyRoofEdge edge = ReadRoofEdge(xmlEdgeNode, roof);
                        if (edge != (Vector3)null)
                        {
                            roof.Add(edge);
                        }
                    }
                }
                BaseRoofSurface xSurfaceElement = new BaseRoofSurface(m_document, SurfaceOptions, roof);
if (xSurfaceElement == null)
{
    Trace.WriteLine("ERROR : BaseRoofSurface is null!");
    return null;
}
                return xSurfaceElement;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }
        private CyRoofEdge ReadRoofEdge(XmlNode xmlNode, CyRoofSurface parent)
        {
            try
            {
                Trace.WriteLine("RoofSurfaceEdge");

                double dx = 0.0;
                double dy = 0.0;
                double dz = 0.0;
                int iEdgeType = 0;

                XmlNode xmlX = xmlNode.Attributes.GetNamedItem("x");
                if (xmlX != null) dx = double.Parse(xmlX.Value, CultureInfo.InvariantCulture);

                XmlNode xmlY = xmlNode.Attributes.GetNamedItem("y");
                if (xmlY != null) dy = double.Parse(xmlY.Value, CultureInfo.InvariantCulture);

                XmlNode xmlZ = xmlNode.Attributes.GetNamedItem("z");
                if (xmlZ != null) dz = double.Parse(xmlZ.Value, CultureInfo.InvariantCulture);

                // The type attribute is an integer edge type and is 0 when missing, and x, y and z
                // also default to 0. The parent surface goes into the edge info, which links each
                // edge to the surface it is added to.
                XmlNode xmlType = xmlNode.Attributes.GetNamedItem("type");
                if (xmlType != null) iEdgeType = int.Parse(xmlType.Value);

                return new CyRoofEdge(dx, dy, dz, new CyRoofEdgeInfo(parent, iEdgeType));
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.Error);
                return null;
            }
        }



        ////////////////////////////////////////////////////
        public bool OpenAndCreate()
        {
            // Cancelling the dialog returns false and leaves results from earlier imports
            // untouched.
            try
            {
                // Aufrufen des Dialoges      
                System.Windows.Forms.OpenFileDialog dlgSearch = new System.Windows.Forms.OpenFileDialog();
                dlgSearch.Filter = "XML Datei (*.xml)|*.xml|All files (*.*)|*.*";
                dlgSearch.RestoreDirectory = true;
                if (dlgSearch.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                {
                    return false;
                }

                // einlesen der XML Datei
                XmlDocument xmlDoc = new XmlDocument();
                // With no resolver, loading does not fetch external DTDs or entities that the file
                // refers to.
                xmlDoc.XmlResolver = null;
                xmlDoc.Load(dlgSearch.FileName);

                // Returns true only when at least one roof was read. Any exception while choosing
                // or loading the file is shown in a message box prefixed with "Fehler: ", and the
                // method returns false.
                return ReadContent(xmlDoc);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Fehler: " + ex.Message);
                return false;
            }
        }
        /// <summary>
        /// Null until OpenAndCreate succeeds. After that it holds a BaseRoofShape or, when there
        /// were several roofs, a BaseRoofMergeGroup.
        /// </summary>
        public AECElement RoofObject
        {
            get
            {
                return m_element;
            }
        }
        /// <summary>
        /// Returns the importer's own list, so callers that change it change the list the importer
        /// keeps appending to.
        /// </summary>
        public List<BaseWall> WallList
        {
            get
            {
                return m_WallList;
            }
        }

    }

}
