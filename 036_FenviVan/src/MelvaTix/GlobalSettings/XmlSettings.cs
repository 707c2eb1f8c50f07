namespace FenviVan.MelvaTix.GlobalSettings
{
    using System;
    using System.IO;
    using System.Xml;
    using Torvolio.PrilaZo;

    /// <summary>
    /// Class of collecting xml settings data.
    /// </summary>
    public class XmlSettings
    {
        /// <summary>
        /// Flag for activating beta panel element.
        /// </summary>
        public bool beta_activatePanel;

        /// <summary>
        /// Flag for activating beta panel output.
        /// </summary>
        public bool beta_activatePanelOutput;

        /// <summary>
        /// Flag for activating beta panel switcher.
        /// </summary>
        public bool beta_activatePanelSwitcher;

        /// <summary>
        /// Flag for activating beta panel quality symbols.
        /// </summary>
        public bool beta_activatePanelQualitySymbols;

        /// <summary>
        /// Flag for activating beta double roof.
        /// </summary>
        public bool beta_activateDoubleRoof;

        /// <summary>
        /// Flag for activating beta tenon joint.
        /// </summary>
        public bool beta_activateTennonJoint;

        /// <summary>
        /// Flag for activating beta dovetail joint.
        /// </summary>
        public bool beta_activateDovetailJoint;

        /// <summary>
        /// Flag for activating beta cantilever joint.
        /// </summary>
        public bool beta_activateCantileverJoint;

        /// <summary>
        /// Flag for activating beta scarf joint.
        /// </summary>
        public bool beta_activateScarfJoint;

        /// <summary>
        /// Initializes a new instance of the <see cref="XmlSettings"/> class.
        /// </summary>
        public XmlSettings()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="XmlSettings" /> class.
        /// </summary>
        /// <param name="readSettings">Flag for reading settings from file.</param>
        public XmlSettings(bool readSettings)
        {
            // The parameterless constructor leaves every flag false, and no file is read.
            if (readSettings)
            {
                this.ReadXmlSettings();
            }
        }

        /// <summary>
        /// Iterates through the child nodes of the parent node.
        /// </summary>
        /// <param name="doc">Xml document to iterate.</param>
        /// <returns><c>true</c> if the operation was successful; otherwise, <c>false</c>.</returns>
        private bool iterateThroughChildNodesOfParent(XmlDocument doc)
        {
            try
            {
                // Only top-level elements named "root" are read; any other top-level node is
                // ignored.
                if (doc.HasChildNodes)
                {
                    foreach (XmlNode currNode in doc.ChildNodes)
                    {
                        if (currNode.NodeType == XmlNodeType.Element && currNode.Name == "root")
                        {
                            this.iterateThroughRootNode(currNode);
                        }
                    }
                }

                // The result is true even when no root or beta node was found. Only an exception
                // gives false.
                return true;
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.LOGEXCEPTION);
                return false;
            }
        }

        /// <summary>
        /// Iterates through the root node of the xml document.
        /// </summary>
        /// <param name="parent">Node to be iterated.</param>
        private void iterateThroughRootNode(XmlNode parent)
        {
            try
            {
                // Several "betafunctions" blocks are allowed, and their flags add up.
                foreach (XmlNode currNode in parent.ChildNodes)
                {
                    if (currNode.NodeType == XmlNodeType.Element && currNode.Name == "betafunctions")
                    {
                        this.iterateThroughBetaFunctions(currNode);
                    }
                }
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.LOGEXCEPTION);
            }
        }

        /// <summary>
        /// Iterates through all beta functions.
        /// </summary>
        /// <param name="parent">Node to be iterated.</param>
        private void iterateThroughBetaFunctions(XmlNode parent)
        {
            try
            {
                // A flag is switched on just by the presence of an element with that exact,
                // case-sensitive name. Attributes and content are not read, and unknown names are
                // skipped.
                foreach (XmlNode currNode in parent.ChildNodes)
                {
                    // Comments and text nodes are skipped, so only elements can switch on a flag.
                    if (currNode.NodeType == XmlNodeType.Element)
                    {
                        if (currNode.Name == "panelelement")
                        {
                            this.beta_activatePanel = true;
                        }
                        else if (currNode.Name == "paneloutput")
                        {
                            this.beta_activatePanelOutput = true;
                        }
                        else if (currNode.Name == "panelswitcher")
                        {
                            this.beta_activatePanelSwitcher = true;
                        }
                        else if (currNode.Name == "panelqualitysymbols")
                        {
                            this.beta_activatePanelQualitySymbols = true;
                        }
                        else if (currNode.Name == "doubleroof")
                        {
                            this.beta_activateDoubleRoof = true;
                        }
                        else if (currNode.Name == "tennonJoint")
                        {
                            this.beta_activateTennonJoint = true;
                        }
                        else if (currNode.Name == "dovetailJoint")
                        {
                            this.beta_activateDovetailJoint = true;
                        }
                        else if (currNode.Name == "cantilerJoint" || currNode.Name == "cantileverJoint")
                        {
                            this.beta_activateCantileverJoint = true;
                        }
                        else if (currNode.Name == "scarfJoint")
                        {
                            beta_activateScarfJoint = true;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception only stops further reading. Flags already set stay true.
                Logging.Log(this, ex.StackTrace, LoggingType.LOGEXCEPTION);
            }
        }

        /// <summary>
        /// Reads the Xml-File.
        /// </summary>
        /// <returns><c>true</c> if the operation was successful; otherwise, <c>false</c>.</returns>
        public bool ReadXmlSettings()
        {
            try
            {
                // The file is looked for only in the plug-in folder, under a fixed name.
                var path = GlobalConfig.AppPlugInPath;
                var fileName = "fenvivan.xml";
                var myPath = path + "\\" + fileName;
                // A missing file is not an error: the result is false and every flag stays at its
                // default of false.
                if (!File.Exists(myPath))
                {
                    return false;
                }

                var myXML = new XmlDocument();
                // With no resolver, external entities and DTDs in the file are not fetched while
                // loading.
                myXML.XmlResolver = null;
                myXML.Load(myPath);
                return this.iterateThroughChildNodesOfParent(myXML);
            }
            catch (Exception ex)
            {
                Logging.Log(this, ex.StackTrace, LoggingType.LOGEXCEPTION);
                return false;
            }
        }
    }
}
