using System;
using System.Xml.XPath;
using System.Collections;
using System.Windows.Forms;
using System.IO;
using ICSharpCode.SharpZipLib.Zip;
using Torvolio.CyGUI.Controls.CatalogTreeView;
using Torvolio.PrilaZo;
using PCDataFiltering = Torvolio.CyCatalog.ProducerCatalogHandler;

namespace Torvolio.CyCatalog.ProducerCatalog
{
    /// <summary>
    /// Internally used class to unzip zip files.
    /// </summary>
    ///*************************************************************
    internal class PCZipFileHandler
    {
        //Flag indicating whether the instance is initialized
        private bool isInit;
        //Filename of the zip file
        private string fullZipFileName = string.Empty;
        //Directory which will contain the unzipped files
        private string targetDir = string.Empty;

        public PCZipFileHandler()
        {
        }

        /// <summary>
        /// IsInit becomes true only when both strings are non-empty. A null argument throws on
        /// Length instead.
        /// </summary>
        public PCZipFileHandler(string theFullZipFileName, string theTargetDir)
        {
            fullZipFileName = theFullZipFileName;
            targetDir = theTargetDir;
            if (theFullZipFileName.Length > 0 && theTargetDir.Length > 0)
            {
                isInit = true;
            }
        }

        //***************************************************************
        //                      Public properties                       *
        //***************************************************************
        public string FullZipFileName
        {
            get => fullZipFileName;
            set
            {
                fullZipFileName = value;
                // CheckInit only ever sets the flag. Once IsInit is true it stays true even if a
                // property is later set back to an empty string.
                CheckInit();
            }
        }

        public string TargetDir
        {
            get => targetDir;
            set
            {
                targetDir = value;
                CheckInit();
            }
        }

        public bool IsInit => isInit;

        //***************************************************************
        //                      Public methods                          *
        //***************************************************************

        /// <summary>
        /// Unzips the initialized zip file in the given target directory.
        /// </summary>
        public bool UnzipZipFile()
        {
            // An uninitialized handler, a missing zip file and any extraction error all return
            // false. Only the catch writes a log entry.
            if (isInit)
            {
                if (FileExists(fullZipFileName))
                {
                    // The target directory must exist before any entry is written, because
                    // File.Create does not create parent folders.
                    if (!DirectoryExists(targetDir))
                    {
                        CreateDirectory(targetDir);
                    }
                    //Use the class ZipInputStream to unzip the files
                    try
                    {
                        using (ZipInputStream zipInputStream = new ZipInputStream(File.OpenRead(fullZipFileName)))
                        {
                            ZipEntry zipEntry;
                            string strPath;
                            int numBytes;
                            byte[] buf;
                            while ((zipEntry = zipInputStream.GetNextEntry()) != null)
                            {
                                // Entry names come straight from the archive and may contain ".."
                                // or rooted paths. The two checks below drop such entries before
                                // anything is written.
                                strPath = Path.GetDirectoryName(zipEntry.Name);
                                string strFileName = Path.GetFileName(zipEntry.Name);
                                //Entries resolving to a location outside the target directory are skipped
                                if (strPath.Length > 0 && !IsInsideTargetDir(Path.Combine(targetDir, strPath)))
                                {
                                    continue;
                                }
                                // The full target file is checked again because the folder check
                                // is skipped when the entry has no folder part.
                                string strTargetFile = Path.Combine(targetDir, zipEntry.Name.Replace("/", "\\\\"));
                                if (strFileName != string.Empty && !IsInsideTargetDir(strTargetFile))
                                {
                                    continue;
                                }
                                //If directory name is not empty, create a directory
                                if (strPath.Length > 0)
                                {
                                    // Directory.CreateDirectory does nothing if the folder already
                                    // exists, so entries that share a folder are fine.
                                    Directory.CreateDirectory(Path.Combine(targetDir, strPath));
                                }
                                //Create file if the filename is given
                                if (strFileName != string.Empty)
                                {
                                    // File.Create overwrites an existing file of the same name, so
                                    // unpacking again replaces earlier files.
                                    using (FileStream fileStream = File.Create(strTargetFile))
                                    {
                                        numBytes = 2048;
                                        buf = new byte[2048];
                                        while (true)
                                        {
                                            // Read returns 0 at the end of the current entry. The
                                            // next GetNextEntry call then moves on, so each file
                                            // receives only its own bytes.
                                            numBytes = zipInputStream.Read(buf, 0, buf.Length);
                                            if (numBytes <= 0)
                                            {
                                                break;
                                            }
                                            fileStream.Write(buf, 0, numBytes);
                                        }
                                    }
                                }
                            }
                        }
                        // Reaching this line means every entry was either written or skipped.
                        // Skipped entries do not make the method return false.
                        return true;
                    }
                    catch (Exception e)
                    {
                        Logging.Log(this, "ProducerCatalogZipFileHandler.UnzipZipFile", e.ToString(), LoggingType.Error);
                        e = null;
                        return false;
                    }
                }
                return false;
            }
            return false;
        }

        //***************************************************************
        //                     Private methods                          *
        //***************************************************************

        /// <summary>
        /// Checks whether the given path lies within the target directory.
        /// </summary>
        private bool IsInsideTargetDir(string thePath)
        {
            // Both paths end with a separator so that "C:\cat" does not match "C:\catalog\x" as a
            // prefix.
            string separator = Path.DirectorySeparatorChar.ToString();
            string fullBase = Path.GetFullPath(targetDir);
            if (!fullBase.EndsWith(separator))
            {
                fullBase += separator;
            }
            string fullPath = Path.GetFullPath(thePath);
            if (!fullPath.EndsWith(separator))
            {
                fullPath += separator;
            }
            // The comparison ignores case because Windows paths are case-insensitive.
            return fullPath.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Checks whether zip filename and target directory are nonempty strings and sets
        /// the init flag.
        /// </summary>
        private void CheckInit()
        {
            if (fullZipFileName.Length > 0 && targetDir.Length > 0)
            {
                isInit = true;
            }
        }

        /// <summary>
        /// Checks whether this file exists.
        /// </summary>
        private bool FileExists(string theStrFileName)
        {
            // A null name throws on Length instead of returning false.
            if (theStrFileName.Length > 0)//check wether the file name is nonempty
            {
                FileInfo thisFileInfo = new FileInfo(theStrFileName);//create new file info
                if (thisFileInfo.Exists)
                {
                    return true;
                }
                return false;//file does not exist
            }
            return false;
        }

        /// <summary>
        /// Checks whether this directory exists.
        /// </summary>
        private bool DirectoryExists(string theStrDirName)
        {
            if (theStrDirName.Length > 0)
            {
                DirectoryInfo thisDirInfo = new DirectoryInfo(theStrDirName);
                if (thisDirInfo.Exists)
                {
                    return true;
                }
                return false;
            }
            return false;
        }

        /// <summary>
        /// Creates the given directory.
        /// </summary>
        private bool CreateDirectory(string theStrDirName)
        {
            if (theStrDirName.Length > 0)
            {
                DirectoryInfo directoryInfo = new DirectoryInfo(theStrDirName);
                // Create succeeds without error when the directory already exists.
                directoryInfo.Create();
                return true;
            }
            return false;
        }
    }
    /// <summary>
    /// This class contains the description and the type of the different categories. It is only
    /// a container class for tree nodes (category nodes, product nodes, media nodes).
    /// </summary>
    /// ************************************************************
    internal class PCCategoryInformation
    {
        //Id of the category
        private string categoryID = string.Empty;
        //Description of the category
        private string categoryDescription = string.Empty;
        //Type of the category (TopLevel, Sublevel)
        private CategoryItemType itemType;
        //***********************************************************
        //                      Public properties                    *
        //***********************************************************

        /// <summary>
        /// Unique ID of the category
        /// </summary>
        /// <value>Id of the cat</value>
        public string CategoryID
        {
            get => categoryID;
            set => categoryID = value;
        }

        /// <summary>
        /// Description of the category
        /// </summary>
        /// <value>The Description</value>
        public string CategoryDescription
        {
            get => categoryDescription;
            set => categoryDescription = value;
        }

        /// <summary>
        /// Type of the category (Sublevel, Toplevel)
        /// </summary>
        public CategoryItemType ItemType
        {
            get => itemType;
            set => itemType = value;
        }
    }
    /// <summary>
    /// This class contains all necessary methods for handling the catalog categories.
    /// </summary>
    ///**************************************************************
    internal class PCCategoriesHandler
    {
        //File name of the categories file
        private string categoryFileName = "categories.xml";

        //Flag indicating whether the handler class is initialized
        private bool isInit;
        //ArrayList containing all VICABO top categories 
        private ArrayList firstLevelCategoriesUnfiltered;
        //ArrayList containing all supported VICABO top categories 
        private ArrayList firstLevelCategoriesFiltered;
        //ArrayList containing all supported VICABO sub categories 
        private ArrayList supportedSubCategories;
        //Flag indicating whether all VICABO top category infos already have been read
        private bool firstLevelUnfilteredRead;
        //Flag indicating whether all supported VICABO top category infos already have been read
        private bool firstLevelFilteredRead;
        //Flag indicating whether all supported VICABO sub category infos already have been read
        private bool supportedSubCategoriesRead;
        //String containing the path to the category file
        private string pathToCategoryFile = string.Empty;
        //String containing the attribute value of the category ids
        private string categoryIdAttribute = "categoryID";
        //String containing the attribute value of the category descriptions
        private string captionElement = "Caption";

        //Xpath expression for getting a first level node
        private string xPathFirstLevel = @"/CategoriesFile/Category";

        //Xpath expression for getting a sub level node
        private string xPathSubLevel = "/CategoriesFile/Category[@categoryID='$']/Category";
        //***********************************************************
        //                      Constructors                        *
        //***********************************************************

        /// <summary>
        /// Empty constructor. The class must be initialized later by calling one
        /// of the init methods.
        /// </summary>
        public PCCategoriesHandler()
        {
        }

        /// <summary>
        /// Constructor which gets the path of the category file and takes the default file name
        /// (categories.xml) as the name of the categories file.
        /// </summary>
        public PCCategoriesHandler(string strPathToRoot)
        {
            // Only a non-empty path marks the handler as initialized. A null path is accepted but
            // leaves IsInit false.
            if (strPathToRoot != string.Empty)
            {
                pathToCategoryFile = strPathToRoot;
                isInit = true;
            }
        }

        //***********************************************************
        //                      Public properties                    *
        //***********************************************************

        /// <summary>
        /// Flag indicating whether this instance is initialized or not.
        /// </summary>
        public bool IsInit => isInit;

        /// <summary>
        /// Name of the categories file
        /// </summary>
        public string CategoryFileName => categoryFileName;

        /// <summary>
        /// Path to the category file (the hard disk path to the directory containing
        /// the categories file (usually the directory where the application resides))
        /// </summary>
        public string PathToCategoryFile
        {
            get => pathToCategoryFile;
            set
            {
                pathToCategoryFile = value;
                // Unlike the constructor, this setter marks the handler initialized even for an
                // empty value. Cached category lists are not cleared when the path changes.
                isInit = true;
            }
        }

        //***********************************************************
        //                      Public methods                      *
        //***********************************************************

        /// <summary>
        /// Get all supported VICABO sub categories
        /// </summary>
        public ArrayList GetAllSupportedVicaboSubCategories()
        {
            //Use the class variable if the information already has been read from the catalog
            if (supportedSubCategoriesRead)
            {
                return supportedSubCategories;
            }
            ArrayList allSubCategories = new ArrayList();
            //Get the second level categories for each first level category
            foreach (PCCategoryInformation categoryInformation in GetVicaboFirstLevelCategoriesFiltered())
            {
                ArrayList subItemsArrayList = GetAllVicaboSubCategoriesFiltered(categoryInformation.CategoryID);
                foreach (PCCategoryInformation subCategoryInformation in subItemsArrayList)
                {
                    // Contains uses reference equality because PCCategoryInformation does not
                    // override Equals. Sub-categories read again for another parent are new
                    // objects and are not removed as duplicates.
                    if (!allSubCategories.Contains(subCategoryInformation))//Check whether this sub category already is in the category list
                    {
                        allSubCategories.Add(subCategoryInformation);
                    }
                }
            }
            supportedSubCategoriesRead = true;//set the flag indicating that the second level information already has been read
            supportedSubCategories = allSubCategories;//set the class variable with this category information
            return allSubCategories;
        }

        /// <summary>
        /// This method searches all the Vicabo second level categories below the category with the
        /// given category ID.
        /// </summary>
        /// <param name="strCategoryID">The Id of the partent category</param>
        /// <returns>An ArrayList with PCCategoryInformation objects or an empty ArrayList in case of an exception</returns>
        public ArrayList GetAllVicaboSubCategoriesUnfiltered(string strCategoryID)
        {
            ArrayList arrayList = new ArrayList();//create Array list containing the PCCategoryInformation objects
            //Create Xpath expression for the specific categoryID
            string strXPathExpr = xPathSubLevel;
            string strTemp = string.Empty;
            strTemp = strXPathExpr.Replace("$", strCategoryID);
            if (isInit)
            {
                try
                {
                    // The XML file is parsed again on every call because sub-categories are not
                    // cached.
                    XPathDocument doc = new XPathDocument(Path.Combine(pathToCategoryFile, categoryFileName));
                    XPathNodeIterator iterElems = doc.CreateNavigator().Select(strTemp);
                    while (iterElems.MoveNext())
                    {
                        string strCategoryIDValue = string.Empty;
                        string strCategoryDescriptionValue = string.Empty;
                        strCategoryIDValue = iterElems.Current.GetAttribute(categoryIdAttribute, "");//get category id
                        // The caption is matched against the exact culture name, for example
                        // "de-DE". A category with no caption in that culture is left out
                        // entirely.
                        XPathNodeIterator iterSubElem =
                            iterElems.Current.Select(captionElement + "[@cultureInfoName='" +
                                                     Application.CurrentCulture.Name + "']");//get description in current language
                        if (iterSubElem.MoveNext())
                        {
                            //now we have the categoryID, the current culture and description and add this info to the array list
                            strCategoryDescriptionValue = iterSubElem.Current.Value;//get description from this node
                            PCCategoryInformation thisCategoryInformation = new PCCategoryInformation();
                            thisCategoryInformation.CategoryID = strCategoryIDValue;
                            thisCategoryInformation.CategoryDescription = strCategoryDescriptionValue;
                            thisCategoryInformation.ItemType = CategoryItemType.Sublevel;
                            arrayList.Add(thisCategoryInformation);
                        }
                    }//while
                    return arrayList;
                }
                catch (Exception e)
                {
                    Logging.Log(this,
                        "GetAllVicaboSubCategoriesUnfiltered", e.ToString(),
                        LoggingType.Error);
                    return arrayList;
                }
            }
            return arrayList;//empty array list
        }

        /// <summary>
        /// Retrieves a filtered list of all available VICABO subcategories for a given category ID.
        /// </summary>
        /// <param name="strCategoryID">
        /// The ID of the category for which to retrieve all subcategories.
        /// </param>
        /// <returns>An ArrayList containing PCCategoryInformation objects that match the filter criteria.</returns>
        public ArrayList GetAllVicaboSubCategoriesFiltered(string strCategoryID)
        {
            ArrayList unfilteredArray = new ArrayList();
            ArrayList producerProfiles = new ArrayList();
            ArrayList producerArray = new ArrayList();
            unfilteredArray = GetAllVicaboSubCategoriesUnfiltered(strCategoryID);
            // The producer list is read from the database on every call. Exceptions from this step
            // are not caught here.
            PCDataFiltering PCDataFiltering = new PCDataFiltering(GlobalConfig.DatabasePath);
            producerProfiles = PCDataFiltering.GetProducerAscending();
            if (unfilteredArray.Count > 0)
            {
                foreach (PCCategoryInformation thisCategoryInformation in unfilteredArray)
                {
                    if (producerProfiles.Count > 0)
                    {
                        // A category is kept when at least one producer supports it. The Contains
                        // check stops the same category being added once per supporting producer.
                        foreach (CatalogTreeNodeProducerInfo producerDescription in producerProfiles)
                        {
                            if (PCDataFiltering.SupportProducerCategory(producerDescription, thisCategoryInformation.CategoryID) &&
                                !producerArray.Contains(thisCategoryInformation))
                            {
                                producerArray.Add(thisCategoryInformation);
                            }
                        }
                    }
                }
            }
            return producerArray;
        }

        /// <summary>
        /// Retrieves the first level of Vicabo categories without applying any filters.
        /// </summary>
        /// <returns>An ArrayList containing PCCategoryInformation objects for the top-level categories.</returns>
        public ArrayList GetVicaboFirstLevelCategoriesUnFiltered()
        {
            // Once read, the list is returned from the cache even if the first read failed and the
            // cached list is empty.
            if (firstLevelUnfilteredRead)
            {
                return firstLevelCategoriesUnfiltered;
            }
            ArrayList categoryArray = new ArrayList();
            if (isInit)
            {
                try
                {
                    XPathDocument doc = new XPathDocument(Path.Combine(pathToCategoryFile, categoryFileName));
                    XPathNodeIterator iterElemsTop = doc.CreateNavigator().Select(xPathFirstLevel);
                    while (iterElemsTop.MoveNext())
                    {
                        string strCategoryIDValue = string.Empty;
                        string strCategoryDescriptionValue = string.Empty;
                        strCategoryIDValue = iterElemsTop.Current.GetAttribute(categoryIdAttribute, "");//get category id
                        XPathNodeIterator iterSubElem =
                            iterElemsTop.Current.Select(captionElement + "[@cultureInfoName='" +
                                                        Application.CurrentCulture.Name + "']");//get description in current language
                        if (iterSubElem.MoveNext())
                        {
                            // The description comes from the caption matched above.
                            strCategoryDescriptionValue = iterSubElem.Current.Value;//get category description
                            //now we have the categoryID, the current culture and description and add this info to the array list
                            PCCategoryInformation thisCategoryInformation = new PCCategoryInformation();
                            thisCategoryInformation.CategoryID = strCategoryIDValue;
                            thisCategoryInformation.CategoryDescription = strCategoryDescriptionValue;
                            thisCategoryInformation.ItemType = CategoryItemType.TopLevel;
                            categoryArray.Add(thisCategoryInformation);
                        }
                    }//while
                }
                catch (Exception e)
                {
                    Logging.Log(this,
                        "GetVicaboFirstLevelCategoriesUnFiltered",
                        e.ToString(), LoggingType.Error);
                    return categoryArray;
                }
            }
            // The flag is set even when the handler is not initialized, so an empty result is
            // cached permanently.
            firstLevelUnfilteredRead = true;
            firstLevelCategoriesUnfiltered = categoryArray;
            return categoryArray;
        }

        /// <summary>
        /// Retrieves the first level of Vicabo categories, filtered based on the producer's criteria.
        /// </summary>
        /// <returns>An ArrayList containing the first level categories that are relevant to the producer.</returns>
        public ArrayList GetVicaboFirstLevelCategoriesFiltered()
        {
            // An empty filtered result is cached just like a full one, and so is a result from an
            // uninitialized handler.
            if (firstLevelFilteredRead)
            {
                return firstLevelCategoriesFiltered;
            }
            ArrayList unfilteredArray = new ArrayList();
            ArrayList filteredProducerArray = new ArrayList(); //filtered array containing the categories
            ArrayList producerArray = new ArrayList(); //array containing the producer profiles
            if (isInit)
            {
                try
                {
                    PCDataFiltering PCDataFiltering = new PCDataFiltering(GlobalConfig.DatabasePath);
                    producerArray = PCDataFiltering.GetProducerAscending();
                    // This reuses the cached unfiltered list, so the filtered list stays in line
                    // with what was first read.
                    unfilteredArray = GetVicaboFirstLevelCategoriesUnFiltered(); //we want to filter these categories

                    if (unfilteredArray.Count > 0)
                    {
                        foreach (PCCategoryInformation thisCategoryInformation in unfilteredArray)
                        {
                            if (producerArray.Count > 0)
                            {
                                foreach (CatalogTreeNodeProducerInfo producerDescription in producerArray)
                                {
                                    if (PCDataFiltering.SupportProducerCategory(producerDescription, thisCategoryInformation.CategoryID) &&
                                        !filteredProducerArray.Contains(thisCategoryInformation))
                                    {
                                        filteredProducerArray.Add(thisCategoryInformation);
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception e)
                {
                    Logging.Log(this,
                        "GetVicaboFirstLevelCategoriesFiltered",
                        e.ToString(), LoggingType.Error);
                }
            }
            // After an exception partway through, the partly filtered list is cached as final.
            firstLevelFilteredRead = true;
            firstLevelCategoriesFiltered = filteredProducerArray;
            return filteredProducerArray;
        }
    }
}
