/*
 * Loads and edits an address catalog kept as XML files in an Addresses folder under the configured
 * database path. The constructor first reads categories, main categories and occupation names into
 * ID-to-name dictionaries, because the occupation-group reader resolves its ID lists through them;
 * federal states are read last. Reading turns each stored entry into AddressData by mapping stored
 * ID lists back to names. Writing does the reverse, looking names up in the same dictionaries and
 * storing their IDs joined by ';'. The add and change methods update the in-memory dictionaries
 * and then rewrite the matching XML file.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Xml;
using System.Xml.XPath;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CyCatalog.Addresses
{
    /// <summary>
    /// A class to read and save customer addresses from and to the database
    /// </summary>
    public class AddressDataHandler
    {
        #region constant members

        /// <summary>
        /// Separator character for lists of IDs and names
        /// </summary>
        private const char SEPERATOR_OCCUPATIONS = ';';

        #endregion

        #region private members

        /// <summary>
        /// Category ID to category name, read from the Category elements of Categories.xml;
        /// AddCategory also adds to it.
        /// </summary>
        private StringObjectDictionary para_categories = new StringObjectDictionary();

        /// <summary>
        /// Main category ID to name, read from the MainCategory elements of the same
        /// Categories.xml.
        /// </summary>
        private StringObjectDictionary para_mainCategories = new StringObjectDictionary();

        /// <summary>
        /// Occupation group ID to BusinessSegmentInfo; its Names, Categories and MainCategories
        /// hold names already resolved from IDs.
        /// </summary>
        private StringObjectDictionary para_occupationGroups = new StringObjectDictionary();

        /// <summary>
        /// Federal state ID to name, used to resolve and store the WorkingRadius ID lists of
        /// entries.
        /// </summary>
        private StringObjectDictionary para_federalStates = new StringObjectDictionary();

	    /// <summary>
	    /// Occupation ID to occupation name, read from the Occupations section of
	    /// OccupationGroups.xml rather than from a file of its own.
	    /// </summary>
	    private StringObjectDictionary para_occupations =
		    new StringObjectDictionary();

        /// <summary>
        /// Full path of Addresses.xml; it stays null when no database path is configured, and the
        /// read methods then return empty lists.
        /// </summary>
        private string _dataBasePath;

        /// <summary>
        /// Next candidate ID for AddCategory; it starts at 0 and is raised past every key already
        /// taken before it is used.
        /// </summary>
        private int _categoryID;

        /// <summary>
        /// Next candidate ID for AddOccupationGroup, raised the same way past every existing group
        /// key.
        /// </summary>
        private int _occupationGroupID;

        #endregion

        #region constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public AddressDataHandler()
        {
            // With no database path configured, every dictionary stays empty and _dataBasePath
            // stays null.
            if (GlobalConfig.DatabasePath != null)
            {
                _dataBasePath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\Addresses.xml");
                // The order matters: categories, main categories and occupations must be loaded
                // before CreateOccupationGroupsDictionary, which resolves each group's ID lists
                // through these three dictionaries.
                para_categories = GetCategories(false);
                para_mainCategories = GetCategories(true);
                para_occupations = CreateOccupationsDictionary();

                // Fills para_occupationGroups in place instead of returning a new dictionary like
                // the other loaders.
                CreateOccupationGroupsDictionary();

                para_federalStates = GetFederalStates();
            }        
        }

        #endregion

        #region public methods

        /// <summary>
        /// Reads the occupation groups from the database
        /// </summary>
        private void CreateOccupationGroupsDictionary()
        {
            var occupationGroupPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\OccupationGroups.xml");

            // A missing file leaves para_occupationGroups empty, and GetBusinessSegments then
            // returns an empty list.
            if (!string.IsNullOrEmpty(occupationGroupPath) && File.Exists(occupationGroupPath))
            {
                var doc = new XPathDocument(occupationGroupPath);
                var occupationGroupInfo = doc.CreateNavigator().Select("Professions/OccupationGroup");

                while (occupationGroupInfo.MoveNext())
                {
                    // Groups with no ID, or with an ID already seen, are skipped, so the first
                    // group with a given ID wins.
                    var ID = occupationGroupInfo.Current.GetAttribute("ID", "");

                    if (!string.IsNullOrEmpty(ID) && !para_occupationGroups.ContainsKey(ID))
                    {
                        // Names holds occupation IDs joined by ';'. For example "3;7" becomes
                        // ["3","7"], which is resolved to occupation names; IDs missing from
                        // para_occupations drop out.
                        var names = new List<string>(occupationGroupInfo.Current.GetAttribute("Names", "").Split(SEPERATOR_OCCUPATIONS));

                        var occGroup = new BusinessSegmentInfo(GetValuesFromDictionary(names, para_occupations), ID);

                        // Categories and MainCategories are stored as ID lists in the same form
                        // and are resolved through their own dictionaries.
                        occGroup.Categories = GetValuesFromDictionary(
                            new List<string>(occupationGroupInfo.Current.GetAttribute("Categories", "").Split(SEPERATOR_OCCUPATIONS)),
                            para_categories);

                        occGroup.MainCategories = GetValuesFromDictionary(new List<string>(occupationGroupInfo.Current.GetAttribute(@"MainCategories", "").Split(SEPERATOR_OCCUPATIONS)),
                            para_mainCategories);

                        para_occupationGroups.Add(ID, occGroup);
                    }
                }
            }
        }

        /// <summary>
        /// Gets Categories from the database
        /// </summary>
        /// <param name="mainCategories">defines if we want Main Categories or single categories</param>
        /// <returns>A list of the Categories in the database</returns>
        public static StringObjectDictionary GetCategories(bool mainCategories)
        {
            // Static, so it reads the file again on every call instead of using the instance
            // dictionaries.
            var result = new StringObjectDictionary();
            var categoriesPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\Categories.xml");

            if (!string.IsNullOrEmpty(categoriesPath) && File.Exists(categoriesPath))
            {
                var doc = new XPathDocument(categoriesPath);
                var nav = doc.CreateNavigator();
                XPathNodeIterator categInfo;

                // Main categories and plain categories are different element kinds under the same
                // Categories root of one file.
                if (mainCategories) categInfo = nav.Select("Categories/MainCategory");

                else categInfo = nav.Select("Categories/Category");

                while (categInfo.MoveNext())
                {
                    var ID = categInfo.Current.GetAttribute("ID", "");

                    // Entries without an ID are skipped and the first entry wins for a repeated
                    // ID; a missing Name attribute gives an empty-string value.
                    if (!string.IsNullOrEmpty(ID) && !result.ContainsKey(ID))
                        result.Add(ID, categInfo.Current.GetAttribute("Name", ""));
                }
            }

            return result;
        }

        /// <summary>
        /// Gets Occupations from database
        /// </summary>
        /// <returns>A Dictionary with ID and Occupations from the database</returns>
        private StringObjectDictionary CreateOccupationsDictionary()
        {
            var result = new StringObjectDictionary();
            // Occupations sit in the same OccupationGroups.xml file as the groups, under
            // Professions/Occupations.
            var occupationGroupPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\OccupationGroups.xml");

            if (!string.IsNullOrEmpty(occupationGroupPath) && File.Exists(occupationGroupPath))
            {
                var doc = new XPathDocument(occupationGroupPath);
                var occupationInfo =
                    doc.CreateNavigator().Select("Professions/Occupations/Occupation");

                while (occupationInfo.MoveNext())
                {
                    var ID = occupationInfo.Current.GetAttribute("ID", "");

                    if (!string.IsNullOrEmpty(ID) && !result.ContainsKey(ID))
                        result.Add(ID, occupationInfo.Current.GetAttribute("Name", ""));
                }
            }

            return result;
        }

        /// <summary>
        /// Gets FederalStates from database
        /// </summary>
        /// <returns>A Dictionary with ID and federal states from the database</returns>
        public StringObjectDictionary GetFederalStates()
        {
            var result = new StringObjectDictionary();
            var countriesPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\Countries.xml");

            if (!string.IsNullOrEmpty(countriesPath) && File.Exists(countriesPath))
            {
                var doc = new XPathDocument(countriesPath);
                // Only states stored under the Germany element are read, using the element name as
                // it is spelled in the file.
                var federalStateInfo =
                    doc.CreateNavigator().Select("Countries/Germany/FederaleState");

                while (federalStateInfo.MoveNext())
                {
                    var ID = federalStateInfo.Current.GetAttribute("ID", "");

                    if (!string.IsNullOrEmpty(ID) && !result.ContainsKey(ID))
                        result.Add(ID, federalStateInfo.Current.GetAttribute("Name", ""));
                }
            }

            return result;
        }

        /// <summary>
        /// Gets the data from the database addresses file
        /// </summary>
        /// <returns><see cref="AddressData"/></returns>
        public List<AddressData> ReadAddressData()
        {
            var result = new List<AddressData>();

            // A missing path or file gives an empty list rather than an exception.
            if (!string.IsNullOrEmpty(_dataBasePath) && File.Exists(_dataBasePath))
            {
                var doc = new XPathDocument(_dataBasePath);
                var entryInfo = doc.CreateNavigator().Select("CatalogEntries/Entries");
                // The first entry is read before the loop and the siblings afterwards. The
                // navigator moves to the first child of Entries and then steps through the
                // siblings with MoveToNext. A file without entries gives an empty list.
                if (!entryInfo.MoveNext() || !entryInfo.Current.MoveToFirstChild())
                    return result;

                result.Add(GetAddressDataFromNavigator(entryInfo.Current));

                while (entryInfo.Current.MoveToNext())
                {
                    result.Add(GetAddressDataFromNavigator(entryInfo.Current));
                }
            }

            return result;
        }

        /// <summary>
        /// Gets addresses data from database with a special filter
        /// </summary>
        /// <param name="filter">the filter with all the criteria for the search</param>
        /// <returns><see cref="AddressData"/></returns>
        public List<AddressData> ReadFilteredAddressData(AddressDataFilter filter)
        {
            // Same walk over the entries as ReadAddressData, but each entry is kept only if
            // GetAddressDataForCorrespondingFilter accepts it.
            var result = new List<AddressData>();

            if (!string.IsNullOrEmpty(_dataBasePath) && File.Exists(_dataBasePath))
            {
                var doc = new XPathDocument(_dataBasePath);
                var entryInfo = doc.CreateNavigator().Select("CatalogEntries/Entries");
                if (!entryInfo.MoveNext() || !entryInfo.Current.MoveToFirstChild())
                    return result;

                do
                {
                    // The first OccupationGroup child of the entry supplies the ID lists that the
                    // filter tests run against.
                    var businessInfo = entryInfo.Current.Select("OccupationGroup");
                    businessInfo.MoveNext();

                    // Matching entries are appended to result by the callee, so nothing is
                    // returned here.
                    GetAddressDataForCorrespondingFilter(businessInfo.Current, filter, entryInfo.Current, result);

                } while (entryInfo.Current.MoveToNext());

            }

            return result;
        }

        /// <summary>
        /// Gets addresses data from database with a special filter
        /// </summary>
        /// <param name="currentNavigator">Contains the complete address data info</param>
        /// <param name="filter">the filter with all the criteria for the search</param>
        /// <param name="returnNavigator">Contains the current navigator from which the address data information will be read </param>
        /// <param name="result">the queried result list of addresses</param>
        private void GetAddressDataForCorrespondingFilter(XPathNavigator currentNavigator, AddressDataFilter filter,
            XPathNavigator returnNavigator, List<AddressData> result)
        {
            // Proof for federalstates
            if (CheckIfFilteredInformationIsAlsoInDatabase(currentNavigator.Select("WorkingRadius"), filter.
                FederaleStates))
            {
                // Proof for names of occupation group
                if (CheckIfFilteredInformationIsAlsoInDatabase(currentNavigator.Select("Names"), filter.BusinessFilter.
                    Names))
                {
                    // Proof for categories
                    if (CheckIfFilteredInformationIsAlsoInDatabase(currentNavigator.Select("Category"), filter.
                        BusinessFilter.Categories))
                    {
                        // Proof for main categories
                        if (CheckIfFilteredInformationIsAlsoInDatabase(currentNavigator.Select("MainCategory"), filter.
                            BusinessFilter.MainCategories))
                        {
                            // Proof for name
                            var returnData = GetAddressDataFromNavigator(returnNavigator);

                            // The tests run in turn: federal states, occupation names, categories,
                            // main categories, then this name test, then postal code. The name
                            // test is a case-insensitive substring match on surname, first name or
                            // company, so "sch" matches "Schmidt", and an empty filter name
                            // matches every entry.
                            if (returnData.Name.ToLower().Contains(filter.Name.ToLower()) ||
                                returnData.FirstName.ToLower().Contains(filter.Name.ToLower()) ||
                                returnData.Company.ToLower().Contains(filter.Name.ToLower()))
                            {
                                // Proof for postal code
                                if (CheckPostalCode(returnData.PostalCode, filter))
                                {
                                    // Only entries that pass every test reach this line. Within
                                    // one list any single shared ID is enough to pass; across the
                                    // lists all tests must pass.
                                    result.Add(GetAddressDataFromNavigator(returnNavigator));
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Checks whether the postal code lies within the range of the filter
        /// </summary>
        /// <param name="postcode">the postal code to check</param>
        /// <param name="filter">the filter witch contains the information</param>
        /// <returns>true if it lies within the range otherwise false</returns>
        private bool CheckPostalCode(string postcode, AddressDataFilter filter)
        {
            // The All option skips the range test entirely, so entries with an empty postal code
            // pass as well.
            if (filter.PostalCodeSearchOptions == PostalCodeSearchOption.All)
                return true;

            //if you got more than 5 numbers the first five ones are shown
            if (string.IsNullOrEmpty(postcode))
                return false;

            // Short codes are padded with trailing zeros and long ones are cut to five digits:
            // "123" compares as 12300 and "123456" as 12345.
            while (postcode.Length < 5)
            {
                postcode = postcode.Insert(postcode.Length, "0");
            }

            string returnData = postcode.Substring(0, 5);

            try
            {
                // A code or bound that is not numeric makes Convert.ToInt32 throw, and the catch
                // below turns that into false.
                var postalCode = Convert.ToInt32(returnData);
                var min = Convert.ToInt32(filter.PostalCodeMin);
                var max = Convert.ToInt32(filter.PostalCodeMax);

                // && binds tighter than ||, so this is an inclusive range min <= code <= max. With
                // min 10000 and max 19999, 19999 passes through the equality test and 20000 fails.
                if (postalCode >= min && postalCode < max || postalCode == max)
                    return true;
            }
            catch
            {
                return false; // it's a mistake      
            }

            return false;
        }

        /// <summary>
        /// Checks if the filtered information is also available in the database
        /// </summary>
        /// <param name="currentFilteredData">the current filtered returnData</param>
        /// <param name="originData">the origin returnData</param>
        /// <returns>true if it is also in the database otherwise false</returns>
        private bool CheckIfFilteredInformationIsAlsoInDatabase(XPathNodeIterator currentFilteredData,
            List<string> originData)
        {
            // Only the first matching node is checked, and its ID attribute is split on ';'.
            currentFilteredData.MoveNext();
            // An empty filter list means no restriction, so the check starts as true. Otherwise at
            // least one stored ID must appear in the list: stored "2;5" with filter ["5"] passes,
            // and with filter ["4"] it fails.
            bool check = originData.Count > 0 ? false : true;

            foreach (var element in currentFilteredData.Current.GetAttribute("ID", "").Split(SEPERATOR_OCCUPATIONS))
            {
                if (originData.Contains(element))
                {
                    check = true;
                    break;
                }
            }

            return check;
        }

        /// <summary>
        /// Gets list of all <see cref="BusinessSegmentInfo"/> in the database
        /// </summary>
        /// <returns>A list of <see cref="BusinessSegmentInfo"/></returns>
        public List<BusinessSegmentInfo> GetBusinessSegments()
        {
            List<BusinessSegmentInfo> result = new List<BusinessSegmentInfo>();

            // Returns the groups in dictionary order, as live objects rather than copies.
            foreach (var element in para_occupationGroups)
            {
                BusinessSegmentInfo seg = element.Value as BusinessSegmentInfo;

                result.Add(seg);
            }

            return result;
        }

        /// <summary>
        /// Adds an <see cref="AddressData"/> object to the database
        /// </summary>
        /// <param name="data">The <see cref="AddressData"/> to add</param>
        /// <param name="doc">The XmlDocument with all addresses</param>
        public void AddAdressToDatabase(AddressData data, XmlDocument doc)
        {
            // The new Entry element is built before its container is found; it must come from this
            // same doc so it can be appended.
            XmlElement entryData = CreateElementFromAddressData(data, doc);
            XmlNode root = doc.SelectSingleNode("CatalogEntries");
            XmlNode node = null;

            // Uses the first Entries child of CatalogEntries. One is created when absent, which is
            // how the first address finds a home after ReplaceAddresses removes the old container.
            foreach (XmlNode element in root.ChildNodes)
            {
                if (element.Name == "Entries")
                {
                    node = element;
                    break;
                }

            }

            if (node == null)
            {
                node = doc.CreateNode(XmlNodeType.Element, "", "Entries", "");
                root.AppendChild(node);
            }

            node.AppendChild(entryData);

            // The whole document is written to disk on every call, so ReplaceAddresses saves once
            // for each address.
            doc.Save(_dataBasePath);
        }

        /// <summary>
        /// Replaces the comlete list of addresses with the current one in the database
        /// </summary>
        /// <param name="addresses">the list of <see cref="AddressData"/> to add</param>
        public void ReplaceAddresses(List<AddressData> addresses)
        {
            // The file is loaded fresh. The entire Entries element is removed, and the first
            // AddAdressToDatabase call then creates a new, empty one.
            var doc = new XmlDocument();
            doc.Load(_dataBasePath);

            var root = doc.SelectSingleNode("CatalogEntries");
            var node = root.SelectSingleNode("Entries");
            if (node != null)
                root.RemoveChild(node);

            foreach (AddressData data in addresses)
            {
                AddAdressToDatabase(data, doc);
            }
            // With an empty list the loop never saves, so this save is what writes the removal of
            // all entries to disk.
            if (addresses.Count == 0)
                doc.Save(_dataBasePath);
        }

        /// <summary>
        /// Adds an occupation group to database
        /// </summary>
        /// <param name="occupation">the name of new occupation group</param>
        /// <returns>the new <see cref="BusinessSegmentInfo"/> or null if it was not added</returns>
        public BusinessSegmentInfo AddOccupationGroup(string occupation)
        {
            BusinessSegmentInfo branchInfo = null;

            // Empty names and names that already exist as a category value are rejected, and the
            // method then returns null.
            if (!string.IsNullOrEmpty(occupation) && !para_categories.ContainsValue(occupation))
            {
                // A name equal to the first name of an existing group is also rejected with null.
                foreach (var element in para_occupationGroups)
                {
                    BusinessSegmentInfo branch = element.Value as BusinessSegmentInfo;

                    if(branch != null && branch.Names.Count > 0)
                        if (branch.Names[0] == occupation)
                            return null;
                }

                // Raises the counter to the first free key: with keys "0", "1" and "3" the new
                // group gets "2". The counter is kept, so later calls start searching from there.
                while (para_occupationGroups.ContainsKey(_occupationGroupID.ToString()))
                {
                    _occupationGroupID++;
                }

                branchInfo = new BusinessSegmentInfo(occupation, _occupationGroupID.ToString());

                para_occupationGroups.Add(_occupationGroupID.ToString(), branchInfo);

                var filePath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\OccupationGroups.xml");
                var doc = new XmlDocument();
                doc.Load(filePath);
                // The new element is appended to the root element of the file.
                var root = doc.DocumentElement;

                var occupationGroup = doc.CreateElement("OccupationGroup");
                occupationGroup.SetAttribute("ID", _occupationGroupID.ToString());
                // Names are written back as occupation IDs. A name that is not a known occupation
                // value is dropped, so the stored Names attribute can be empty.
                occupationGroup.SetAttribute("Names", GetOccupationGroupIDs(branchInfo.Names, para_occupations));
                root.AppendChild(occupationGroup);

                doc.Save(filePath);
            }

            return branchInfo;
        }

        /// <summary>
        /// Changes a existing Occupation Group
        /// </summary>
        /// <param name="newOccupation">The new occupation Group</param>
        public void ChangeOccupationGroup(BusinessSegmentInfo newOccupation)
        {
            // Groups are matched by Name, not by key, and only the first match is replaced, both
            // in memory and in the file.
            for(int i = 0; i < para_occupationGroups.Count; i++)
            {
                var data = para_occupationGroups[i];
                var occGroup = data.Value as BusinessSegmentInfo;
                if (occGroup != null && occGroup.Name == newOccupation.Name)
                {
                    occGroup = newOccupation;

                    // The existing key is kept, so stored entries that refer to this group ID
                    // still resolve.
                    para_occupationGroups[data.Key] = newOccupation;

                    var filePath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\OccupationGroups.xml");
                    var doc = new XmlDocument();
                    doc.Load(filePath);
                    var rootNav = doc.CreateNavigator();

                    // Builds the query for the group with this key; key "4" gives
                    // //Professions/OccupationGroup[@ID='4'].
                    var searchString = @"//Professions/OccupationGroup[@ID='$']".Replace("$", data.Key);

                    var matches = rootNav.Select(searchString);

                    // The old element is deleted and a new one is appended at the end of the root,
                    // so the changed group moves to the end of the file.
                    if (matches.MoveNext())
                        matches.Current.DeleteSelf();

                    var root = doc.DocumentElement;

                    var occupationGroup = doc.CreateElement("OccupationGroup");
                    occupationGroup.SetAttribute("ID", data.Key);
                    // All three lists are stored as IDs, and any value missing from its dictionary
                    // is left out.
                    occupationGroup.SetAttribute("Names", GetOccupationGroupIDs(newOccupation.Names, para_occupations));
                    occupationGroup.SetAttribute("Categories", GetOccupationGroupIDs(newOccupation.Categories, para_categories));
                    occupationGroup.SetAttribute("MainCategories", GetOccupationGroupIDs(newOccupation.MainCategories, para_mainCategories));
                    root.AppendChild(occupationGroup);

                    doc.Save(filePath);
                    break;
                }
            }
        }

        /// <summary>
        /// Adds a category to database
        /// </summary>
        /// <param name="category">The name of new category</param>
        public void AddCategory(string category)
        {
            // Empty names and names already present as a category are ignored without any signal
            // to the caller.
            if (!string.IsNullOrEmpty(category) && !para_categories.ContainsValue(category))
            {
                while (para_categories.ContainsKey(_categoryID.ToString()))
                {
                    _categoryID++;
                }

                para_categories.Add(_categoryID.ToString(), category);

                var filePath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\Categories.xml");
                var doc = new XmlDocument();
                doc.Load(filePath);
                var root = doc.DocumentElement;

                // New entries are always plain Category elements, never MainCategory.
                var newCategory = doc.CreateElement("Category");
                newCategory.SetAttribute("ID", _categoryID.ToString());
                newCategory.SetAttribute("Name", category);
                root.AppendChild(newCategory);

                doc.Save(filePath);
            }
        }

        #endregion

        #region private methods

        /// <summary>
        /// Picks the information from the XPathNavigator
        /// </summary>
        /// <param name="entryData">the entry information</param>
        /// <returns><see cref="AddressData"/></returns>
        private AddressData GetAddressDataFromNavigator(XPathNavigator entryData)
        {
            AddressData returnData = new AddressData();

            // GetAttribute returns an empty string for a missing attribute, so these text fields
            // are never null when read here.
            returnData.JobTitle = entryData.GetAttribute("Title", "");
            returnData.Company = entryData.GetAttribute("Company", "");
            returnData.FirstName = entryData.GetAttribute("FirstName", "");
            returnData.Name = entryData.GetAttribute("Name", "");
            returnData.Address = entryData.GetAttribute("Address", "");
            returnData.PostalCode = entryData.GetAttribute("PostalCode", "");
            returnData.Town = entryData.GetAttribute("Town", "");
            returnData.Phone = entryData.GetAttribute("Phone", "");
            returnData.Fax = entryData.GetAttribute("Fax", "");
            returnData.EMail = entryData.GetAttribute("EMail", "");
            returnData.Url = entryData.GetAttribute("Url", "");
            returnData.Comment = entryData.GetAttribute("Comment", "");

            // WorkingRadius on the entry holds federal state IDs joined by ';'. Empty parts and
            // IDs that are not in the federal states are skipped, so a missing attribute adds
            // nothing.
            var wrs = new List<string>(entryData.GetAttribute("WorkingRadius", "").Split(SEPERATOR_OCCUPATIONS));

            foreach (var element in wrs)
            {
                if (!string.IsNullOrEmpty(element) && para_federalStates.GetByKey(element) != null)
                    returnData.WorkingRadius.Add(para_federalStates.GetByKey(element).ToString());

            }

            // Only the first OccupationGroup child is used. Without it, or without its Names
            // child, BusinessesInfo keeps the default AddressData gives it.
            var businessInfo = entryData.Select("OccupationGroup");

            if (businessInfo.MoveNext())
            {
                var willRead = businessInfo.Current.Select("Names");

                if (willRead.MoveNext())
                {
                    // The group's occupation IDs are resolved to names, and the group keeps its
                    // stored ID.
                    var business = new BusinessSegmentInfo
                        (
                        GetValuesFromDictionary(new List<string>(willRead.Current.GetAttribute("ID", "").Split(SEPERATOR_OCCUPATIONS)), para_occupations),
                        businessInfo.Current.GetAttribute("ID", ""));

                    willRead = businessInfo.Current.Select("Category");


                    if (willRead.MoveNext())
                    {
                        business.Categories =
                            GetValuesFromDictionary(
                                new List<string>(willRead.Current.GetAttribute("ID", "").Split(SEPERATOR_OCCUPATIONS)),
                                para_categories);
                    }

                    willRead = businessInfo.Current.Select("MainCategory  ");

                    if (willRead.MoveNext())
                    {
                        business.MainCategories =
                            GetValuesFromDictionary(
                                new List<string>(willRead.Current.GetAttribute("ID", "").Split(SEPERATOR_OCCUPATIONS)),
                                para_mainCategories);
                    }

                    willRead = businessInfo.Current.Select("WorkingRadius ");

                    if (willRead.MoveNext())
                    {
                        returnData.WorkingRadius =
                             GetValuesFromDictionary(
                                 new List<string>(willRead.Current.GetAttribute("ID", "").Split(SEPERATOR_OCCUPATIONS)),
                                 para_federalStates);
                    }

                    returnData.BusinessesInfo = business;
                }
            }

            // WorkingStatus falls back to 0 when the attribute is missing or is not an integer;
            // the empty catch swallows parse errors, and the cast does not check that the value is
            // a defined member.
            var workingStatus = 0;
            var temp = entryData.GetAttribute("WorkingStatus", "");

            if(!string.IsNullOrEmpty(temp))
                try
                {
                    workingStatus = XmlConvert.ToInt32(temp);
                }
                catch { }
            returnData.WorkingStatus = (WorkingStatus)workingStatus;

            MemoryStream ms = null;
            // A clone is moved so that entryData stays on the entry. Without a Logo child the
            // clone stays on the entry itself, the attribute reads as "", which decodes to zero
            // bytes, and Logo stays unset.
            var businessInfoClone = entryData.Clone();
            businessInfoClone.MoveToChild("Logo", "");
            var imgData = businessInfoClone.GetAttribute("Logo", "");

            try
            {
                // Invalid base64 or image data is ignored. The image is copied into a new Bitmap
                // so it no longer depends on the stream closed in finally.
                ms = new MemoryStream(Convert.FromBase64String(imgData));
                if (ms.Length > 0)
                    using (var loaded = Image.FromStream(ms))
                        returnData.Logo = new Bitmap(loaded);
            }
            catch
            {
                // do nothing with it
            }
            finally
            {
                if (ms != null)
                    ms.Close();
            }


            return returnData;
        }

        /// <summary>
        /// Gets the value of the dictionary dependent of the given string data
        /// </summary>
        /// <param name="data">The string data</param>
        /// <param name="dictionary">the dictionary</param>
        /// <returns>A list of strings</returns>
        private List<string> GetValuesFromDictionary(List<string> data, StringObjectDictionary dictionary)
        {
            // Keeps input order and drops empty parts and unknown keys: "2;;9" with only "2" known
            // gives a single name.
            List<string> result = new List<string>();

            foreach (string s in data)
            {
                if (!string.IsNullOrEmpty(s))
                {
                    var temp = dictionary.GetByKey(s);

                    if (temp != null)
                        result.Add(temp.ToString());
                }
            }

            return result;
        }

        /// <summary>
        /// Gets the values for occupation groups by the ID of addresses
        /// </summary>
        /// <param name="value">the values string</param>
        /// <returns>A list of values</returns>
        private List<string> GetOccupationGroupsFromIds(string value)
        {
            // Looks up the name for each ';'-separated ID among the Categories descendants in
            // Addresses.xml, in input order.
            List<string> result = new List<string>();

            if (!string.IsNullOrEmpty(_dataBasePath) && File.Exists(_dataBasePath))
            {
                var doc = new XPathDocument(_dataBasePath);
                XPathNavigator nav = doc.CreateNavigator();
                nav.Select("CatalogEntries/Categories").MoveNext();

                var idStrings = value.Split(SEPERATOR_OCCUPATIONS);

                foreach (var idString in idStrings)
                {
                    // contains() only narrows the candidates; the exact comparison below picks the
                    // first exact match, so ID "1" does not take an element with ID "12".
                    var search = @"//CatalogEntries/Categories//*[contains(@ID,'$')]".Replace("$", idString);

                    var info = nav.Select(search);

                    while (info.MoveNext())
                    {
                        if (info.Current.GetAttribute("ID", "") == idString)
                        {
                            result.Add(info.Current.GetAttribute("Name", ""));
                            break;
                        }
                    }
                }

            }

            return result;
        }

        /// <summary>
        /// Creates an xmlElement for writing the address information
        /// </summary>
        /// <param name="addressData">the address Data</param>
        /// <param name="doc">the xml document</param>
        /// <returns><see cref="XmlElement"/></returns>
        private XmlElement CreateElementFromAddressData(AddressData addressData, XmlDocument doc)
        {
            // The attribute names match those read by GetAddressDataFromNavigator, so an entry
            // written here reads back with the same fields.
            var xmlElement = doc.CreateElement("Entry");

            xmlElement.SetAttribute("Title", addressData.JobTitle);
            xmlElement.SetAttribute("Company", addressData.Company);
            xmlElement.SetAttribute("Name", addressData.Name);
            xmlElement.SetAttribute("FirstName", addressData.FirstName);
            xmlElement.SetAttribute("Address", addressData.Address);
            xmlElement.SetAttribute("PostalCode", addressData.PostalCode);
            xmlElement.SetAttribute("Town", addressData.Town);
            xmlElement.SetAttribute("Phone", addressData.Phone);
            xmlElement.SetAttribute("Fax", addressData.Fax);
            xmlElement.SetAttribute("EMail", addressData.EMail);
            xmlElement.SetAttribute("Url", addressData.Url);
            xmlElement.SetAttribute("Comment", addressData.Comment);
            // The enum is stored as its integer value, which the reader parses back with
            // XmlConvert.
            xmlElement.SetAttribute("WorkingStatus", ((int)addressData.WorkingStatus).ToString());

            CreateBusinessInfoElement(addressData, doc, xmlElement);

            MemoryStream ms = new MemoryStream();

            // The logo is stored as base64 PNG in the Logo attribute of a Logo child element, the
            // shape GetAddressDataFromNavigator reads. Without a logo, no Logo child is written.
            if (addressData.Logo != null)
            {
                addressData.Logo.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                var imgData = Convert.ToBase64String(ms.ToArray());
                var logoNode = doc.CreateElement("Logo");
                logoNode.SetAttribute("Logo", imgData);
                xmlElement.AppendChild(logoNode);
                ms.Close();
            }

            return xmlElement;
        }

        /// <summary>
        /// Creates the business node
        /// </summary>
        /// <param name="addressData">the address Data</param>
        /// <param name="doc">the xml document</param>
        /// <param name="textNode">the textNode</param>
        private void CreateBusinessInfoElement(AddressData addressData, XmlDocument doc, XmlNode textNode)
        {
            var businessInfo = addressData.BusinessesInfo;
            var businessNode = doc.CreateElement("OccupationGroup");
            // Copies the key of the group whose ID matches. Without a match the element gets no ID
            // attribute; with several matches the last one wins.
            foreach (var data in para_occupationGroups)
            {
                if (((BusinessSegmentInfo)data.Value).ID == businessInfo.ID)
                    businessNode.SetAttribute("ID", data.Key);
            }

            // Names, categories, main categories and working radius are stored as IDs looked up
            // through their dictionaries.
            var value = GetOccupationGroupIDs(businessInfo.Names, para_occupations);
            var child = doc.CreateElement("Names");
            child.SetAttribute("ID", value);
            businessNode.AppendChild(child);

            child = doc.CreateElement("Category");
            value = GetOccupationGroupIDs(businessInfo.Categories, para_categories);
            child.SetAttribute("ID", value);
            businessNode.AppendChild(child);

            child = doc.CreateElement("MainCategory");
            value = GetOccupationGroupIDs(businessInfo.MainCategories, para_mainCategories);
            child.SetAttribute("ID", value);
            businessNode.AppendChild(child);

            // A null dictionary makes GetOccupationGroupIDs join the raw values, so further
            // education is stored as names in a Name attribute.
            value = GetOccupationGroupIDs(businessInfo.FurtherEducation, null);
            child = doc.CreateElement("FurtherEducation");
            child.SetAttribute("Name", value);
            businessNode.AppendChild(child);

            value = GetOccupationGroupIDs(addressData.WorkingRadius, para_federalStates);
            child = doc.CreateElement("WorkingRadius");
            child.SetAttribute("ID", value);
            businessNode.AppendChild(child);

            textNode.AppendChild(businessNode);
        }

        /// <summary>
        /// Gets the IDs from all values seperated by ';'
        /// </summary>
        /// <param name="toSeperate">All values to seperate</param>
        /// <param name="dict">the dictionary </param>
        /// <returns>A string with seperated IDs</returns>
        private string GetOccupationGroupIDs(List<string> toSeperate, StringObjectDictionary dict)
        {
            // Maps each value back to its key and joins the keys with ';'. For ["A","B"] stored
            // under keys "3" and "2" it gives "3;2"; values not found are dropped.
            string result = string.Empty;

            foreach (var element in toSeperate)
            {
                if (dict != null)
                {
                    var index = dict.IndexOfValue(element);
                    // IndexOfValue finds a position by value, so a value held under several keys
                    // is stored with the key found at that position.
                    if (index > -1) result = result + dict[index].Key + ';';
                }
                else
                    result = result + element + ';';
            }

            // Trims the trailing ';' left by the loop; an empty list, or one with no known values,
            // gives "".
            if (result != string.Empty)
                result = result.Remove(result.Length - 1, 1);

            return result;
        }

        #endregion

        #region public properties

        /// <summary>
        /// Gets the categories
        /// </summary>
        public StringObjectDictionary Categories
        {
            // Like the other properties, this returns the live dictionary, so changes made by
            // callers act on the handler's own data.
            get { return para_categories; }
        }

        /// <summary>
        /// Gets Main Categories
        /// </summary>
        public StringObjectDictionary MainCategories
        {
            get { return para_mainCategories; }
        }

        /// <summary>
        /// Gets occupation Groups
        /// </summary>
        public StringObjectDictionary OccupationGroups
        {
            get { return para_occupationGroups; }
        }

        /// <summary>
        /// Gets Federal States
        /// </summary>
        public StringObjectDictionary FederalStates
        {
            get { return para_federalStates; }
        }

        /// <summary>
        /// Gets Occupations
        /// </summary>
        public StringObjectDictionary Occupations
        {
            get { return para_occupations; }
        }

        #endregion
    }

}
