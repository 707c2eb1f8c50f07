/*
 * Builds an XML report of every thermal-bridge element in a document's 2D views and saves it to a
 * chosen path. Alongside it, a binary side file holds the pictures that the XML refers to. The
 * constructor creates the XML tree once with its declaration, root and application entry.
 * Export_XML finds the elements, writes one position per element and one calculation per collected
 * item through WriteCalculation, saves the XML, and then drains the images list into the side
 * file. Every AddPicture call puts an id into the XML and queues the matching bitmap under the
 * same id, so a reader can pair them. Export_XML does not reset the tree, so positions from
 * earlier calls on the same instance stay in it.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using System.IO;  //Für Verzeichnise & Files
using System.Drawing.Imaging;

using Torvolio.PrilaZo;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Brivelin.PlugIns.PsiTherm;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Items;
using Brivelin.PlugIns.PsiTherm.L2DMatrix;

namespace A
{
    /// <summary>
    /// Writes the XML export for one Document. All nodes come from the single xmlDoc field, because
    /// XmlDocument only accepts nodes created by the same document.
    /// </summary>
    class XmlExport
    {
        /// <summary>
        /// Source document; LastProjektDocuments reads its document group to find the elements to
        /// export.
        /// </summary>
        private Document document;
        /// <summary>
        /// Tree being built; the constructor fills its header and Export_XML adds positions to
        /// rootElement.
        /// </summary>
        private XmlDocument xmlDoc;
        /// <summary>
        /// Document element "psiTherm"; every position node is appended here.
        /// </summary>
        private XmlElement rootElement;
        /// <summary>
        /// Pictures queued by AddPicture during one export, in XML order, and written to the side
        /// file after the XML is saved.
        /// </summary>
        private List<ImageEntry> images = new List<ImageEntry>();

        /// <summary>
        /// legt das XML-Dokument für den Export an
        /// </summary>
        /// <param name="document"></param>
        public XmlExport(Document document) : base()

        {
            // Creates the declaration, the root and its Application child; Export_XML relies on
            // rootElement existing.
            this.document = document;
            xmlDoc = new XmlDocument();
            // The declaration is appended before the root so that it becomes the first node of the
            // saved file.
            XmlNode xmldecNode = xmlDoc.CreateXmlDeclaration("1.0", "utf-8", null);
            xmlDoc.AppendChild(xmldecNode);
            // The root gets its Application child first and is appended to the document
            // afterwards; XmlDocument allows only one document element.
            rootElement = xmlDoc.CreateElement("psiTherm");

            XmlElement xmlAppl = xmlDoc.CreateElement("Application");
            // A fixed version text, written as an attribute and not read from the running program.
            xmlAppl.SetAttribute("version", "10.0.0");
            rootElement.AppendChild(xmlAppl);
            xmlDoc.AppendChild(rootElement);
        }

        /// <summary>
        /// exportiert alle Positionen als XML und die Bilder in eine Zusatzdatei
        /// </summary>
        /// <param name="path"></param>
        public bool Export_XML(string path)
        {


            // Any exception not handled inside is logged by its stack trace, and the method
            // returns false.
            try
            {
                // Empties the picture queue, so the side file holds only pictures referenced by
                // this run.
                images.Clear();

                //Projektname ohne Dateiendung
                string projectName = Path.GetFileName(path);
                // The directory is passed on to WriteCalculation together with the project name.
                string directory = Path.GetDirectoryName(path);

                // Extension of the file name, e.g. ".xml" for "Haus.xml", used below to cut the
                // project name.
                string extension = Path.GetExtension(projectName);

                // For "Haus.xml", LastIndexOf(".xml") gives 4 and Remove(4) leaves "Haus", which
                // becomes the prefix of every picture id.
                int k = projectName.LastIndexOf(extension);

                // The test needs k above 0, so a name that is only an extension, such as ".xml"
                // with k = 0, stays whole.
                if (0 < k)
                    projectName = projectName.Remove(k);



                // Elements from the document's 2D views, in the order LastProjektDocuments finds
                // them.
                BaseObjectCollList elements = LastProjektDocuments();


                // Counts calculations across all positions and is never reset per element, so each
                // number is unique within one export. For example, if element A has two items and
                // element B has one, they get 1, 2 and 3. The number also goes into the picture
                // ids.
                int calcNumber = 0;

                // A) für alle Positionen 
                foreach (PsiDetailElement element in elements)
                {
                    // An exception inside one element skips that element only. Its position node
                    // is appended to the root only after all its calculations, so no partial
                    // position reaches the XML. Pictures already queued for that element stay in
                    // images, and calcNumber keeps the values already counted.
                    try
                    {
                        XmlNode position = xmlDoc.CreateElement("position");
                        // Stored as an attribute of the position; the three child elements below
                        // hold enum or bool values as their ToString text.
                        Attrib(position, "nameExtended", element.Foil.NameExtended);
                        //Berechnungsart

                        AddElement(position, "calculationType", element.PsiProps.CalcType.ToString());
                        // The element named "isIsothermen" holds the CalcWithMultiTemp flag as
                        // "True" or "False".
                        AddElement(position, "isIsothermen", element.PsiProps.CalcWithMultiTemp.ToString());
                        AddElement(position, "moduleType", element.PsiProps.ModuleCalcType.ToString());


                        // One calculation node is written per item collected for this element.
                        List<PsiThermItem> items = PsiThermItemCollector.CollectItems(element);

                        foreach (PsiThermItem item in items)
                        {
                            calcNumber++;

                            XmlNode calculation = xmlDoc.CreateElement("calculation");
                            // The running calculation number is written as an attribute and passed
                            // to WriteCalculation for the picture ids.
                            Attrib(calculation, "number", calcNumber.ToString());

                            // Fills the calculation node with the component, pictures, results and
                            // input data.
                            WriteCalculation(projectName, directory, calcNumber, element, item, calculation);
                            calculation.ParentNode?.ToString();
                            position.AppendChild(calculation);
                        }

                        // Appended last, after its calculations are complete (see the catch
                        // below).
                        rootElement.AppendChild(position);



                    }
                    catch
                    {
                        continue;
                    }
                }

                // The XML is saved before any picture is written. If saving fails, the outer catch
                // returns false and no side file is written.
                xmlDoc.Save(path);

                // Side file name, e.g. "C:\p\Haus.xml.tif". Despite the suffix, it holds the
                // binary layout written below, not a TIFF image.
                string qTIF = path + ".tif";

                // Failures while writing pictures are caught here and ignored, so the method still
                // returns true after a successful XML save.
                try
                {
                    // The using statement disposes the stream even when writing throws.
                    using (FileStream fs = new FileStream(qTIF, FileMode.OpenOrCreate, FileAccess.Write))
                    {
                        // BinaryWriter writes little-endian values. The layout is an Int32 count,
                        // then for each picture: the id as a length-prefixed string, an Int32 byte
                        // count and the PNG bytes.
                        BinaryWriter bw = new BinaryWriter(fs);
                        int len = images.Count;
                        // The count comes first, so a reader knows how many entries follow. If the
                        // loop below fails part way, the count still states the full number.
                        bw.Write(len);

                        foreach (ImageEntry image in images)
                        {
                            // The id matches the text placed in the XML element by AddPicture;
                            // this pairing links XML entries to images.
                            bw.Write(image.id);
                            using (MemoryStream ms = new MemoryStream())
                            {
                                // Each bitmap is encoded as PNG in memory, so its size is known
                                // before its bytes are written. A null bitmap throws here and ends
                                // the loop through the ignored catch.
                                image.bmp.Save(ms, ImageFormat.Png);
                                // The byte length precedes the data, so a reader can allocate the
                                // buffer before reading the PNG.
                                int intBytes = ms.ToArray().Length;
                                bw.Write(intBytes);
                                bw.Write(ms.ToArray());
                            }
                        }


                        // Flushes the writer's buffer to the file before the stream closes.
                        bw.Flush();
                        bw.Close();
                        fs.Close();
                    }
                }
                catch
                {
                }


                // Reached after a successful XML save, whether or not the side file was written.
                return true;

            }
            catch (System.Exception ex)
            {
                // Only the stack trace is logged, not the exception message.
                Logging.Log(null, ex.StackTrace, LoggingType.Error);
                return false;
            }
        }

        /// <summary>
        /// schreibt eine Berechnung mit Bauteil, Bildern, Ergebnissen und Eingabedaten
        /// </summary>
        /// <param name="projectName"></param>
        /// <param name="directory"></param>
        /// <param name="calcNumber"></param>
        /// <param name="foil"></param>
        /// <param name="item"></param>
        /// <param name="parent"></param>
        private void WriteCalculation(string projectName, string directory, int calcNumber, PsiDetailElement foil, PsiThermItem item, XmlNode parent)

        {

            //Position
            XmlNode component = xmlDoc.CreateElement("bauteil");
            // The component section copies the item's position number, name and four remarks.
            // AddElement leaves an element empty when its text is null or empty.
            AddElement(component, "number", item.PositionNum);
            AddElement(component, "name", item.PositionName);

            AddElement(component, "bemerkung1", item.Remark1);
            AddElement(component, "bemerkung2", item.Remark2);
            AddElement(component, "bemerkung3", item.Remark3);
            AddElement(component, "bemerkung4", item.Remark4);
            parent.AppendChild(component);



            // Six fixed pictures are written per calculation. With project "Haus" and calculation
            // 3, the first id is "Haus_Temperaturfeld.png_3", and the XML element is named after
            // the picture file.
            XmlNode pictures = xmlDoc.CreateElement("bilder");
            AddPicture("Temperaturfeld.png", item.PictureBoundary, projectName, directory, calcNumber, pictures);
            AddPicture("Temperaturstreifen.png", item.PictureGradient, projectName, directory, calcNumber, pictures);
            AddPicture("verteilung.png", item.PictureHatched, projectName, directory, calcNumber, pictures);
            AddPicture("Waermestroeme.png", item.PictureHeatFlow, projectName, directory, calcNumber, pictures);
            AddPicture("Isothermen.png", item.PictureIsotherm, projectName, directory, calcNumber, pictures);
            AddPicture("Innentemperatur.png", item.PictureTemTable, projectName, directory, calcNumber, pictures);

            parent.AppendChild(pictures);



            //Randbedingungen U
            XmlNode uValues = xmlDoc.CreateElement("rbUwerte");
            // U-value boundary rows. Numbers are cast to Double and formatted with ToString, which
            // uses the current culture, so the decimal separator depends on the machine's
            // settings.
            foreach (UValueItem uValue in item.UValueList)
            {
                XmlNode row = xmlDoc.CreateElement("row");
                AddElement(row, "factor", ((Double)uValue.Fx).ToString());
                AddElement(row, "fxlongname", uValue.FxLongName);
                AddElement(row, "fxselection", uValue.FxName);
                AddElement(row, "name", uValue.Name);
                AddElement(row, "position", uValue.ShortName.ToString());
                AddElement(row, "valuelength", ((Double)uValue.ValueLength).ToString());
                AddElement(row, "valueu", ((Double)uValue.ValueU).ToString());
                uValues.AppendChild(row);
            }
            parent.AppendChild(uValues);




            //Module
            XmlNode modules = xmlDoc.CreateElement("ResultsModuleList");
            // One module element per module item, with its number, description, attachment flag,
            // lengths, name and type.
            foreach (ModuleItem module in item.ModuleList)
            {
                XmlNode moduleNode = xmlDoc.CreateElement("module");
                AddElement(moduleNode, "number", module.Nr.ToString());
                AddElement(moduleNode, "description", module.Description);
                AddElement(moduleNode, "attachment", module.IsAttachment.ToString());

                AddElement(moduleNode, "length", module.L_mod.ToString());
                AddElement(moduleNode, "lengthcenter", module.L_x.ToString());
                AddElement(moduleNode, "line2d", module.L2D_mod.ToString());

                AddElement(moduleNode, "name", module.Name);
                AddElement(moduleNode, "type", module.TypeName);
                modules.AppendChild(moduleNode);
            }
            parent.AppendChild(modules);




            //Material
            XmlNode materials = xmlDoc.CreateElement("materiallist");
            foreach (MaterialItem material in item.MaterialList)
            {
                // IndexOf plus one gives the 1-based list position, used as the material number
                // and in the picture id.
                int materialNumber = item.MaterialList.IndexOf(material) + 1;
                XmlNode materialNode = xmlDoc.CreateElement("material");
                Attrib(materialNode, "number", materialNumber.ToString());
                AddElement(materialNode, "brush", material.GetBrush().ToString());
                AddElement(materialNode, "lambda", material.Lambda.ToString());
                AddElement(materialNode, "lambday", material.LambdaY.ToString());
                AddElement(materialNode, "name", material.Name);

                // For project "Haus", calculation 3 and material 2, the id is "Haus_3_2\",
                // including the trailing backslash. The same pattern is used for input areas and
                // L2D matrix rows, so equal numbers give equal ids.
                string picturePath = string.Format(@"{0}_{1}_{2}\", projectName, calcNumber, materialNumber);

                // This overload uses the given path text directly as the picture id, without
                // adding the picture name.
                AddPicture("material.png", material.PictureMaterial, picturePath, materialNode);
                materials.AppendChild(materialNode);
            }
            parent.AppendChild(materials);


            // The PicturePathList child is always added first and stays empty; the rest of the L2D
            // section is filled only when the matrix has rows.
            XmlNode l2dCalculation = xmlDoc.CreateElement("ResultsL2DCalculation");
            XmlNode picturePaths = xmlDoc.CreateElement("PicturePathList");
            l2dCalculation.AppendChild(picturePaths);

            L2DMatrixItem matrix = item.L2dCalculation.L2dMatrix;

            // With no matrix rows, the header, matrix, psi calculations and scaling pictures are
            // all left out.
            if (matrix.L2dMatrixLineList.Count > 0)
            {
                string picturePath = string.Format(@"{0}_{1}\", projectName, calcNumber);
                // Room definition picture with id "{project}_{calc}\", attached to the L2D
                // calculation node.
                AddPicture("Skalierung.png", item.L2dCalculation.PictureRoomDefiniton, picturePath, l2dCalculation);


                XmlNode header = xmlDoc.CreateElement("l2dmatrixheader");
                AddElement(header, "name", matrix.L2dMatrixHeader.Name);
                AddElement(header, "value1", matrix.L2dMatrixHeader.Value1);
                AddElement(header, "value2", matrix.L2dMatrixHeader.Value2);
                AddElement(header, "value3", matrix.L2dMatrixHeader.Value3);
                AddElement(header, "value4", matrix.L2dMatrixHeader.Value4);
                AddElement(header, "value5", matrix.L2dMatrixHeader.Value5);
                AddElement(header, "value6", matrix.L2dMatrixHeader.Value6);
                AddElement(header, "value7", matrix.L2dMatrixHeader.Value7);
                AddElement(header, "value8", matrix.L2dMatrixHeader.Value8);
                l2dCalculation.AppendChild(header);

                // Same id pattern as the room definition picture above, so both pictures carry the
                // same id in the side file.
                picturePath = string.Format(@"{0}_{1}\", projectName, calcNumber);
                AddPicture("Skalierung.png", matrix.L2dMatrixHeader.PictureGradientColor, picturePath, header);

                XmlNode matrixNode = xmlDoc.CreateElement("l2dmatrix");
                foreach (L2DMatrixLine line in matrix.L2dMatrixLineList)
                {
                    XmlNode row = xmlDoc.CreateElement("row");
                    AddElement(row, "name", line.Name);
                    AddElement(row, "value1", line.Value1);
                    AddElement(row, "value2", line.Value2);
                    AddElement(row, "value3", line.Value3);
                    AddElement(row, "value4", line.Value4);
                    AddElement(row, "value5", line.Value5);
                    AddElement(row, "value6", line.Value6);
                    AddElement(row, "value7", line.Value7);
                    AddElement(row, "value8", line.Value8);
                    // 1-based row position, used only to build this row's picture id.
                    int lineNumber = matrix.L2dMatrixLineList.IndexOf(line) + 1;

                    picturePath = string.Format(@"{0}_{1}_{2}\", projectName, calcNumber, lineNumber);
                    AddPicture("Skalierung.png", line.PictureGradientColor, picturePath, row);
                    matrixNode.AppendChild(row);
                }
                l2dCalculation.AppendChild(matrixNode);


                // Each psi calculation holds two nested lists: room-to-room lines and per-position
                // U-value lines.
                XmlNode psiCalcList = xmlDoc.CreateElement("l2dcalculation");
                foreach (L2DPsiCalcLine psiCalc in item.L2dCalculation.L2dPsiCalcList)
                {
                    XmlNode psiCalcNode = xmlDoc.CreateElement("psicalc");
                    AddElement(psiCalcNode, "name", psiCalc.Name);
                    AddElement(psiCalcNode, "number", psiCalc.Number.ToString());
                    AddElement(psiCalcNode, "psivalue", psiCalc.PsiValue.ToString());
                    AddElement(psiCalcNode, "suml2d", psiCalc.Suml2D.ToString());
                    AddElement(psiCalcNode, "sumq", psiCalc.SumQ.ToString());
                    AddElement(psiCalcNode, "sumuvalue", psiCalc.SumUValue.ToString());
                    XmlNode roomToRoomList = xmlDoc.CreateElement("l2droomtoroomlist");
                    foreach (L2DRoomToRoomLine roomToRoom in psiCalc.L2dRoomToRoomList)
                    {
                        XmlNode roomToRoomNode = xmlDoc.CreateElement("l2droomtoroom");
                        AddElement(roomToRoomNode, "deltat", roomToRoom.DeltaT.ToString());
                        AddElement(roomToRoomNode, "factor", roomToRoom.Factor.ToString());
                        AddElement(roomToRoomNode, "l2dvalue", roomToRoom.L2dValue.ToString());
                        AddElement(roomToRoomNode, "l2dvaluemultfactor", roomToRoom.L2dValueMultFactor.ToString());
                        AddElement(roomToRoomNode, "name", roomToRoom.Name);
                        AddElement(roomToRoomNode, "q", roomToRoom.Q.ToString());
                        roomToRoomList.AppendChild(roomToRoomNode);
                    }
                    psiCalcNode.AppendChild(roomToRoomList);
                    XmlNode psiPosList = xmlDoc.CreateElement("l2dpsixposlist");
                    foreach (L2DUValueLine uValueLine in psiCalc.L2dUValueList)
                    {
                        XmlNode psiPos = xmlDoc.CreateElement("l2dpsixpos");
                        AddElement(psiPos, "factor", uValueLine.Factor.ToString());
                        AddElement(psiPos, "l2dresult", uValueLine.L2dResult.ToString());
                        // The element "length" is filled from the Lenght property.
                        AddElement(psiPos, "length", uValueLine.Lenght.ToString());
                        AddElement(psiPos, "name", uValueLine.Name);
                        // The element named "row" holds the line's UValue.
                        AddElement(psiPos, "row", uValueLine.UValue.ToString());
                        psiPosList.AppendChild(psiPos);
                    }
                    psiCalcNode.AppendChild(psiPosList);
                    psiCalcList.AppendChild(psiCalcNode);
                }
                l2dCalculation.AppendChild(psiCalcList);
            }

            parent.AppendChild(l2dCalculation);


            //Innentemperatur
            XmlNode fValues = xmlDoc.CreateElement("ResultsfValuesCalculation");
            // The node is always appended, but it is filled only for f-value calculations; for
            // other types it stays empty.
            if (foil.PsiProps.CalcType == ePsiThermTypeOfCalculation.fValue)
            {
                ResultFValuesClass fResult = item.ResultsFValueCalculation;
                AddElement(fValues, "convergenzinpercent", ((Double)fResult.ConvergenzInPerCent).ToString());
                AddElement(fValues, "criticaltemperature", ((Double)fResult.CriticalTemperature).ToString());
                AddElement(fValues, "minroomtemperature", ((Double)fResult.MinTemperatureInside).ToString());
                AddElement(fValues, "minoutsidetemperature", ((Double)fResult.MinTemperatureOutside).ToString());
                AddElement(fValues, "outsidetemperature", ((Double)fResult.OutsideTemperature).ToString());
                AddElement(fValues, "roomtemperature", ((Double)fResult.RoomTemperature).ToString());
                AddElement(fValues, "textkindofheatflows", fResult.TextKindOfHeatflows.ToString());
                AddElement(fValues, "totalheatflowbase", ((Double)fResult.TotalHeatFlowBase).ToString());
                AddElement(fValues, "totalheatflowconvergence", ((Double)fResult.TotalHeatFlowConvergence).ToString());
                AddElement(fValues, "value_f_RSi", ((Double)fResult.Value_f_Rsi).ToString());
                AddElement(fValues, "value_min_f_RSi", ((Double)fResult.Value_min_f_Rsi).ToString());
                AddElement(fValues, "value_tab1", ((Double)fResult.Value_Tab1).ToString());
                AddElement(fValues, "str_tab1_corr", fResult.Str_Tab1Corr);
                AddElement(fValues, "str_tab1_mate", fResult.Str_Tab1Mate);
                AddElement(fValues, "str_tab1_place", fResult.Str_Tab1Place);
                // The boundary rows of the f-value result are written through WriteBoundaryList.
                WriteBoundaryList(fValues, "boundarylistfvalues", fResult.BoundaryListFValues);
            }
            parent.AppendChild(fValues);



            XmlNode psiValues = xmlDoc.CreateElement("resultspsivalues");
            // Psi results are written only for psi-value calculations without multiple
            // temperatures. For any other setting, the node holds just the psilenght element added
            // below.
            if (foil.PsiProps.CalcType == ePsiThermTypeOfCalculation.psivalue)
            {
                if (false == foil.PsiProps.CalcWithMultiTemp)
                {
                    ResultPsiValuesClass psiResult = item.ResultsPsiValueCalculation;
                    AddElement(psiValues, "convergenzinpercent", ((Double)psiResult.ConvergenzInPerCent).ToString());
                    AddElement(psiValues, "maxdeltatemperature", ((Double)psiResult.MaxDeltaTemperature).ToString());
                    AddElement(psiValues, "textkindofheatflows", psiResult.TextKindOfHeatflows.ToString());
                    AddElement(psiValues, "totalheatflowbase", ((Double)psiResult.TotalHeatFlowBase).ToString());
                    AddElement(psiValues, "totalheatflowconvergence", ((Double)psiResult.TotalHeatFlowConvergence).ToString());
                    AddElement(psiValues, "value_f_l2d", ((Double)psiResult.Value_f_L2D).ToString());
                    AddElement(psiValues, "value_l2d", ((Double)psiResult.Value_L2D).ToString());
                    AddElement(psiValues, "value_psi", ((Double)psiResult.Value_Psi).ToString());
                    AddElement(psiValues, "value_psi_rechn_ers", ((Double)psiResult.Value_Psi_rechn_ers).ToString());
                    AddElement(psiValues, "value_psi_ref_det", ((Double)psiResult.Value_Psi_ref_det).ToString());
                    AddElement(psiValues, "value_psi_ref_ers", ((Double)psiResult.Value_Psi_ref_Ers).ToString());
                    WriteBoundaryList(psiValues, "boundarylistpsivalues", psiResult.BoundaryListPsiValues);
                    // Adds the calculation settings table for the item, written by
                    // WritePsiValueTable.
                    WritePsiValueTable(psiValues, "calcsettings", item);
                }
            }
            // Written for every calculation type.
            AddElement(psiValues, "psilenght", ((Double)item.ValuePsiLenght).ToString());
            parent.AppendChild(psiValues);



            // Input material areas, each numbered by its 1-based list position, with colour,
            // conductivities, picture and outline coordinates.
            XmlNode areas = xmlDoc.CreateElement("inputdataareas");
            foreach (InputDataMaterialArea area in item.InputData_AreaList)
            {
                int areaNumber = item.InputData_AreaList.IndexOf(area) + 1;
                XmlNode areaNode = xmlDoc.CreateElement("inputdataarea");
                Attrib(areaNode, "number", areaNumber.ToString());
                System.Drawing.Brush color = area.GetBrush();
                AddElement(areaNode, "materialcolor", color.ToString());
                // Only a SolidBrush has a single colour, so materialcolorextended is written only
                // for solid brushes. Other brush kinds get only the materialcolor text.
                if (color as System.Drawing.SolidBrush != null)
                {
                    System.Drawing.Color solidColor = ((System.Drawing.SolidBrush)color).Color;
                    // ToArgb packs alpha, red, green and blue into one signed Int32; opaque red
                    // (FF,FF,00,00) becomes -65536.
                    AddElement(areaNode, "materialcolorextended", string.Format("{0}", solidColor.ToArgb()));
                }
                AddElement(areaNode, "lambda", ((Double)area.Lambda).ToString());
                AddElement(areaNode, "lambday", ((Double)area.LambdaY).ToString());
                AddElement(areaNode, "name", area.Name);
                AddElement(areaNode, "position", area.ShortName);
                string picturePath = string.Format(@"{0}_{1}_{2}\", projectName, calcNumber, areaNumber);
                AddPicture("material.png", area.PictureMaterial, picturePath, areaNode);
                // The area node is appended before its geometry is added. The nodes are live, so
                // the geometry still ends up inside the area, after the picture element.
                areas.AppendChild(areaNode);
                XmlNode geometry = xmlDoc.CreateElement("geometry");
                foreach (GeometryCoordinate coordinate in area.InputData_AreaGeometryList)
                {
                    XmlNode geometryValue = xmlDoc.CreateElement("geometryvalue");
                    AddElement(geometryValue, "name", coordinate.Name);
                    AddElement(geometryValue, "number", coordinate.Number.ToString());
                    AddElement(geometryValue, "xcoord", coordinate.XCoord.ToString());
                    AddElement(geometryValue, "ycoord", coordinate.YCoord.ToString());
                    geometry.AppendChild(geometryValue);
                }
                areaNode.AppendChild(geometry);
            }
            parent.AppendChild(areas);
            XmlNode boundaries = xmlDoc.CreateElement("inputdataboundaries");
            // Input boundaries, each numbered by list position, with outline coordinates first and
            // then their properties. The element "number" also carries the boundary's own Number.
            foreach (InputDataBoundary boundary in item.InputData_BoundaryList)
            {
                int boundaryNumber = item.InputData_BoundaryList.IndexOf(boundary) + 1;
                XmlNode boundaryNode = xmlDoc.CreateElement("inputdataboundary");
                Attrib(boundaryNode, "number", boundaryNumber.ToString());
                XmlNode geometry = xmlDoc.CreateElement("geometry");
                foreach (GeometryCoordinate coordinate in boundary.InputData_BoundaryGeometryList)
                {
                    XmlNode geometryValue = xmlDoc.CreateElement("geometryvalue");
                    AddElement(geometryValue, "name", coordinate.Name);
                    AddElement(geometryValue, "number", coordinate.Number.ToString());
                    AddElement(geometryValue, "xcoord", coordinate.XCoord.ToString());
                    AddElement(geometryValue, "ycoord", coordinate.YCoord.ToString());
                    geometry.AppendChild(geometryValue);
                }
                boundaryNode.AppendChild(geometry);
                AddElement(boundaryNode, "adiabat", boundary.IsAdiabat.ToString());
                AddElement(boundaryNode, "isinside", boundary.IsInside.ToString());
                AddElement(boundaryNode, "linecolorextended", string.Format("{0}", boundary.BoundaryColor.ToArgb()));
                AddElement(boundaryNode, "length", boundary.Length.ToString());
                AddElement(boundaryNode, "name", boundary.Name);
                AddElement(boundaryNode, "rs", boundary.Rs.ToString());
                AddElement(boundaryNode, "rsonlyforpsi", boundary.RsOnlyForPsi.ToString());
                AddElement(boundaryNode, "rsonlyforfrsi", boundary.RsOnlyForFRSI.ToString());
                AddElement(boundaryNode, "position", boundary.ShortName.ToString());
                AddElement(boundaryNode, "temperature", boundary.Temperature.ToString());
                AddElement(boundaryNode, "temperatureonlyforpsi", boundary.TemperatureOnlyForPsi.ToString());
                AddElement(boundaryNode, "temperatureonlyforfrsi", boundary.TemperatureOnlyForFRSI.ToString());
                AddElement(boundaryNode, "number", boundary.Number.ToString());
                AddElement(boundaryNode, "type", boundary.Typ);
                // Psi-value calculations with multiple temperatures get the fixed text "nicht
                // ermittelt" instead of a heat flow value; all other cases write HeatFlow.
                if ((foil.PsiProps.CalcType == ePsiThermTypeOfCalculation.psivalue) && foil.PsiProps.CalcWithMultiTemp)
                {
                    AddElement(boundaryNode, "heatflow", "nicht ermittelt");
                }
                else
                {
                    AddElement(boundaryNode, "heatflow", boundary.HeatFlow.ToString());
                }
                boundaries.AppendChild(boundaryNode);
            }
            parent.AppendChild(boundaries);
            XmlNode uValueList = xmlDoc.CreateElement("uvaluelist");
            // Input U-value rows: the position geometry (direction and x/y position) first, then
            // the same fields as the rbUwerte rows.
            foreach (InputDataUValue inputUValue in item.InputData_UValueList)
            {
                int uValueNumber = item.InputData_UValueList.IndexOf(inputUValue) + 1;
                XmlNode row = xmlDoc.CreateElement("row");
                Attrib(row, "number", uValueNumber.ToString());
                XmlNode geometry = xmlDoc.CreateElement("geometry");
                foreach (GeometryUValuePosition uValuePosition in inputUValue.InputData_UValueGeometryList)
                {
                    XmlNode geometryValue = xmlDoc.CreateElement("geometryvalue");
                    AddElement(geometryValue, "direction", ((Double)uValuePosition.Direction).ToString());
                    AddElement(geometryValue, "xpos", ((Double)uValuePosition.XPos).ToString());
                    AddElement(geometryValue, "ypos", ((Double)uValuePosition.YPos).ToString());
                    geometry.AppendChild(geometryValue);
                }
                row.AppendChild(geometry);
                AddElement(row, "factor", ((Double)inputUValue.Fx).ToString());
                AddElement(row, "fxlongname", inputUValue.FxLongName.ToString());
                AddElement(row, "fxselection", inputUValue.FxName);
                AddElement(row, "name", inputUValue.Name);
                AddElement(row, "position", inputUValue.ShortName);
                AddElement(row, "valuelength", ((Double)inputUValue.ValueLength).ToString());
                AddElement(row, "valueu", ((Double)inputUValue.ValueU).ToString());
                uValueList.AppendChild(row);
            }
            parent.AppendChild(uValueList);
            XmlNode protocol = xmlDoc.CreateElement("ProtocolText");
            // One "line" element per protocol entry, in list order.
            foreach (ProtocolText protocolText in item.ProtocolTextList)
            {
                AddElement(protocol, "line", protocolText.Line);
            }
            parent.AppendChild(protocol);
        }

        /// <summary>
        /// Writes the named list element with one row per boundary result (heat flow q, adiabat
        /// flag, length, number, Rs, temperature, type). It is used for both the f-value and the
        /// psi-value results.
        /// </summary>
        private void WriteBoundaryList(XmlNode parent, string name, Torvolio.PrilaZo.Collections.BaseList<BoundaryItem> boundaryItems)
        {
            XmlNode list = xmlDoc.CreateElement(name);
            foreach (BoundaryItem boundaryItem in boundaryItems)
            {
                XmlNode row = xmlDoc.CreateElement("row");
                AddElement(row, "heatflow", boundaryItem.HeatFlow_q.ToString());
                AddElement(row, "adiabat", boundaryItem.IsAdiabat.ToString());
                AddElement(row, "length", boundaryItem.Length.ToString());
                AddElement(row, "number", boundaryItem.Number.ToString());
                AddElement(row, "rs", boundaryItem.Rs.ToString());
                AddElement(row, "temperature", boundaryItem.Temperature.ToString());
                AddElement(row, "type", boundaryItem.Typ);
                list.AppendChild(row);
            }
            parent.AppendChild(list);
        }

        /// <summary>
        /// Writes the item's psi calculation table under the given element name. Each row's formula
        /// goes into the element "name".
        /// </summary>
        private void WritePsiValueTable(XmlNode parent, string name, PsiThermItem item)
        {
            XmlNode table = xmlDoc.CreateElement(name);
            foreach (PsiValueCalcRow psvr in item.PsiValueCalcTable)
            {
                XmlNode row = xmlDoc.CreateElement("row");
                AddElement(row, "number", psvr.Nr.ToString());
                AddElement(row, "name", psvr.Formula);
                AddElement(row, "position", psvr.ShortName);
                AddElement(row, "value", psvr.Value.ToString());
                table.AppendChild(row);
            }
            parent.AppendChild(table);
        }

        /// <summary>
        /// Builds the id as "{project}_{pictureName}_{calc}", writes it as the text of an element
        /// named after the picture, and queues the bitmap under the same id. The directory argument
        /// plays no part in the id.
        /// </summary>
        private void AddPicture(string pictureName, System.Drawing.Bitmap bitmap, string projectName, string directory, int calcNumber, XmlNode parent)
        {
            string pictureId = string.Format("{0}_{1}_{2}", projectName, pictureName, calcNumber);
            AddElement(parent, pictureName, pictureId);
            images.Add(new ImageEntry(pictureId, bitmap));
        }

        /// <summary>
        /// Uses the given id as is. Callers pass path-like ids such as "Haus_3_2\".
        /// </summary>
        private void AddPicture(string pictureName, System.Drawing.Bitmap bitmap, string pictureId, XmlNode parent)
        {
            AddElement(parent, pictureName, pictureId);
            images.Add(new ImageEntry(pictureId, bitmap));
        }

        /// <summary>
        /// Collects at most one element per 2D view: only top-level objects of the document group
        /// that are BView2D are searched, and views where Find returns null are skipped. The order
        /// follows BaseObjectList.
        /// </summary>
        private BaseObjectCollList LastProjektDocuments()
        {
            BaseObjectCollList list = new BaseObjectCollList();


            foreach (BaseObject baseObject in document.DocumentGroup.BaseObjectList)
            {
                BView2D view = baseObject as BView2D;
                if (view != null)
                {
                    PsiDetailElement element = PsiDetailElement.Find(view.BaseObjectList);
                    if (element != null)
                    {
                        list.Add(element);
                    }
                }
            }
            return list;
        }

        /// <summary>
        /// Always creates and appends the element, even for null or empty text, so the reader sees
        /// the field as empty rather than missing. It returns the new node, which no caller here
        /// uses.
        /// </summary>
        private XmlNode AddElement(XmlNode parent, string name, string text)
        {
            XmlNode element = xmlDoc.CreateElement(name);
            parent.AppendChild(element);
            if (text != null && text.Length > 0)
            {
                XmlNode textNode = xmlDoc.CreateTextNode(text);
                element.AppendChild(textNode);
            }
            return element;
        }

        /// <summary>
        /// Expects an element node; only elements have a non-null Attributes collection in
        /// System.Xml.
        /// </summary>
        private void Attrib(XmlNode node, string name, string value)
        {
            XmlAttribute attrib = xmlDoc.CreateAttribute(name);
            attrib.Value = value;
            node.Attributes.Append(attrib);
        }

        /// <summary>
        /// Pairs a picture id with its bitmap until the side file is written; the id is written in
        /// front of the PNG bytes.
        /// </summary>
        private class ImageEntry
        {
            public string id = "";
            public System.Drawing.Bitmap bmp;

            public ImageEntry(string id, System.Drawing.Bitmap bmp)
            {
                this.id = id;
                this.bmp = bmp;
            }
        }


    }
}
