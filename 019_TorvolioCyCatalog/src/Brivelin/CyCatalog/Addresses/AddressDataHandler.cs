/*
 * Loads and maintains an XML-backed address catalogue and its lookup tables of categories, main
 * categories, occupations, occupation groups and federal states, all stored as files under
 * GlobalConfig.DatabasePath. The constructor reads every lookup table into an ID-to-value
 * dictionary. Those dictionaries are used in both directions: stored semicolon-separated ID lists
 * become display names when address nodes are read, and names become IDs again when addresses are
 * written. Reading uses XPathDocument snapshots, while every change loads an XmlDocument, edits it
 * and saves the whole file. The lookup dictionaries must be filled before any address is read or
 * written, because unknown IDs or names are silently dropped.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;
using Brivelin.PrilaZo;
using Brivelin.CyCore.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.Xml.Schema;

namespace Brivelin.CyCatalog.Addresses
{
	public class AddressDataHandler
	{
		/// <summary>
		/// Full path of Addresses.Xml. It stays null when no database path is configured, and then
		/// the address read methods return empty lists.
		/// </summary>
		private string _AddressFilePath;
		/// <summary>
		/// Search start for the next free category ID. AddCategory only moves it upward, past any
		/// key already taken.
		/// </summary>
		private int _LastIndex;
		/// <summary>
		/// Plays the same role as _LastIndex, but for the occupation group IDs handed out by
		/// AddOccupationGroup.
		/// </summary>
		private int _LastOccupationGroupIndex;
		/// <summary>
		/// Maps category IDs to display values loaded from Categories.Xml, and is used to resolve
		/// and reverse the semicolon ID lists.
		/// </summary>
		private StringObjectDictionary _Categories = new StringObjectDictionary();
		private StringObjectDictionary _MainCategories = new StringObjectDictionary();
		/// <summary>
		/// Maps occupation group IDs to BusinessSegmentInfo objects. ReadOccupationGroups builds
		/// it, and AddOccupationGroup and ChangeOccupationGroup change it both in memory and on
		/// disk.
		/// </summary>
		private StringObjectDictionary _OccupationsGroups = new StringObjectDictionary();
		private StringObjectDictionary _FederalStates = new StringObjectDictionary();
		/// <summary>
		/// Maps occupation IDs to names, read from the Occupation elements of
		/// OccupationsGroups.Xml.
		/// </summary>
		private StringObjectDictionary _Occupations = new StringObjectDictionary();
		
		public AddressDataHandler()
		{
			// With no database path nothing is loaded: the dictionaries stay empty and
			// _AddressFilePath stays null.
			if (GlobalConfig.DatabasePath != null)
			{
				// Read Addresses
				_AddressFilePath = Path.Combine(GlobalConfig.DatabasePath, "Addresses.Xml");
				// Order matters here. Categories, main categories and occupations must be loaded
				// before ReadOccupationGroups, because each group's index lists are resolved
				// through those three dictionaries at load time.
				_Categories = GetCategories(false);
				_MainCategories = GetCategories(true);
				_Occupations = GetOccupations();
				ReadOccupationGroups();
				// Federal states are only needed when address nodes are decoded, which happens in
				// later calls.
				_FederalStates = GetFederalStates();
			}
		}

		/// <summary>
		/// Separator used in every stored ID list attribute, for example "2;5;9".
		/// </summary>
		private const char SeparationChar = ';';

		#region BusinessSegment
		/// <summary>
		/// Builds _OccupationsGroups from the OccupationsGroup elements. A group's names come from
		/// its Occupation attribute, not a Value attribute, by resolving each index through
		/// _Occupations; CategoryIndices and MainCategoryIndices are resolved the same way. A
		/// missing attribute reads as an empty string, whose split gives one empty entry that
		/// GetElementsString skips, so that list ends up empty. When an ID is repeated, the first
		/// element wins.
		/// </summary>
		private void ReadOccupationGroups()
		{			
			string FilePath = Path.Combine(GlobalConfig.DatabasePath, "OccupationsGroups.Xml");
			if (!String.IsNullOrEmpty(FilePath))
			{				
				// A missing file leaves the group dictionary empty without raising an error.
				if (File.Exists(FilePath))
				{
					XPathDocument doc = new XPathDocument(FilePath);					
					XPathNodeIterator path = doc.CreateNavigator().Select("OccupationsGroups/OccupationsGroup");

					while (path.MoveNext())
					{                        
						string id = path.Current.GetAttribute("ID", "");
						if (!String.IsNullOrEmpty(id))
						{
							if (!_OccupationsGroups.ContainsKey(id))
							{
								List<string> occupationIndexList = new List<string>(path.Current.GetAttribute("Occupation", "").Split(SeparationChar));
								BusinessSegmentInfo newBusinessSegment = new BusinessSegmentInfo(GetElementsString(occupationIndexList, _Occupations), id);
								newBusinessSegment.Categories = GetElementsString(new List<string>(path.Current.GetAttribute("CategoryIndices", "").Split(SeparationChar)), _Categories);
								newBusinessSegment.MainCategories = GetElementsString(new List<string>(path.Current.GetAttribute("MainCategoryIndices", "").Split(SeparationChar)), _MainCategories);
								_OccupationsGroups.Add(id, newBusinessSegment);
							}
						}
					}
				}
			}
		}
		#endregion BusinessSegment
		#region Categories
		/// <summary>
		/// Reads either the MainCategory or the Category elements of Categories.Xml into a new
		/// ID-to-value dictionary. Elements without an ID are skipped, and for a repeated ID only
		/// the first value is kept. The method is static, so it can be called without a handler,
		/// but it still depends on GlobalConfig.DatabasePath.
		/// </summary>
		public static StringObjectDictionary GetCategories(bool mainCategories)
		{
			StringObjectDictionary ReturnValue = new StringObjectDictionary();
			string FilePath = Path.Combine(GlobalConfig.DatabasePath, "Categories.Xml");
			if (!String.IsNullOrEmpty(FilePath))
			{				
				if (File.Exists(FilePath))
				{
					XPathDocument doc = new XPathDocument(FilePath);
					XPathNavigator nav = doc.CreateNavigator();
					XPathNodeIterator path;

					if (mainCategories)
						path = nav.Select("Categories/MainCategory");
					else
						path = nav.Select("Categories/Category");					

					while (path.MoveNext())
					{
						string id = path.Current.GetAttribute("ID", "");
						if (!String.IsNullOrEmpty(id))
						{
							if (!ReturnValue.ContainsKey(id))
							{
								ReturnValue.Add(id, path.Current.GetAttribute("Value", ""));
							}
						}
					}
				}
			}
			return ReturnValue;
		}
		#endregion Categories
		#region Occupations
		/// <summary>
		/// Reads the Occupation elements, which share OccupationsGroups.Xml with the group
		/// elements, into an ID-to-name dictionary. It uses the same skip and first-wins rules as
		/// GetCategories.
		/// </summary>
		private StringObjectDictionary GetOccupations()
		{
			StringObjectDictionary ReturnValue = new StringObjectDictionary();
			string FilePath = Path.Combine(GlobalConfig.DatabasePath, "OccupationsGroups.Xml");
			if (!String.IsNullOrEmpty(FilePath))
			{				
				if (File.Exists(FilePath))
				{
					XPathDocument doc = new XPathDocument(FilePath);					
					XPathNodeIterator path = doc.CreateNavigator().Select("OccupationsGroups/Occupation");

					while (path.MoveNext())
					{                        
						string id = path.Current.GetAttribute("ID", "");
						if (!String.IsNullOrEmpty(id))
						{
							if (!ReturnValue.ContainsKey(id))
							{
								ReturnValue.Add(id, path.Current.GetAttribute("Value", ""));
							}
						}
					}
				}
			}
			return ReturnValue;
		}
		#endregion Occupations

		#region FederalStates
		/// <summary>
		/// Reads FederalStates.Xml into an ID-to-name dictionary with the same rules as
		/// GetCategories, and returns an empty dictionary when the file is absent.
		/// </summary>
		public StringObjectDictionary GetFederalStates()
		{
			StringObjectDictionary ReturnValue = new StringObjectDictionary();
			string FilePath = Path.Combine(GlobalConfig.DatabasePath, "FederalStates.Xml");
			if (!String.IsNullOrEmpty(FilePath))
			{				
				if (File.Exists(FilePath))
				{
					XPathDocument doc = new XPathDocument(FilePath);
					XPathNavigator nav = doc.CreateNavigator();
					XPathNodeIterator path = nav.Select("FederalStates/FederalState");
					while (path.MoveNext())
					{                        
						string id = path.Current.GetAttribute("ID", "");
						if (!String.IsNullOrEmpty(id))
						{
							if (!ReturnValue.ContainsKey(id))
							{
								ReturnValue.Add(id, path.Current.GetAttribute("Value", ""));
							}
						}
					}
				}
			}
			return ReturnValue;
		}
		#endregion FederalStates
		#region AddressData
		/// <summary>
		/// Returns every child of the first AddressList element as an AddressData, in document
		/// order and without any filtering.
		/// </summary>
		public List<AddressData> ReadAddressData()
		{
			List<AddressData> ReturnValue = new List<AddressData>();

			if (!String.IsNullOrEmpty(_AddressFilePath))
			{				
				if (File.Exists(_AddressFilePath))
				{
					XPathDocument doc = new XPathDocument(_AddressFilePath);					
					XPathNodeIterator path = doc.CreateNavigator().Select("Addresses/AddressList");					
					// An AddressList element without a child gives an empty list; otherwise that
					// child and all its following siblings are read as address nodes.
					if (!path.MoveNext() || !path.Current.MoveToFirstChild())
						return ReturnValue;
					ReturnValue.Add(GetAddressDataFromNode(path.Current));
					while (path.Current.MoveToNext())
					{
						ReturnValue.Add(GetAddressDataFromNode(path.Current));
					}
				}
			}
			return ReturnValue;
		}

        /// <summary>
        /// Walks the same address nodes as ReadAddressData, but hands each one to AddFilteredData,
        /// which appends only the addresses that pass every filter.
        /// </summary>
        public List<AddressData> ReadFilteredAddressData(AddressDataFilter filter)
        {
            List<AddressData> ReturnValue = new List<AddressData>();

            if (!String.IsNullOrEmpty(_AddressFilePath))
            {
                if (File.Exists(_AddressFilePath))
                {
                    XPathDocument doc = new XPathDocument(_AddressFilePath);
                    XPathNodeIterator path = doc.CreateNavigator().Select("Addresses/AddressList");
                    // The do-while processes the first child before testing for siblings, so a
                    // list without an address node gives an empty result first.
                    if (!path.MoveNext() || !path.Current.MoveToFirstChild())
                        return ReturnValue;
                    do
                    {                        
                        // The BusinessesInfo child holds the stored ID lists that the filter is
                        // checked against. The address node itself is passed along, so it is
                        // decoded only when those ID checks pass.
                        XPathNodeIterator pathCurrent = path.Current.Select("BusinessesInfo");
                        pathCurrent.MoveNext();                        
                        AddFilteredData(pathCurrent.Current, filter, path.Current, ReturnValue);
                    }
                    while (path.Current.MoveToNext());
                }
            }
            return ReturnValue;
        }

        /// <summary>
        /// Applies the filters in a fixed order. Stored work-radius IDs are checked against
        /// filter.FederaleStates, then business, category and main category IDs against the
        /// business filter. Next comes a case-insensitive substring match of filter.Name in the
        /// last name, first name or company, and finally the postal code range. The ID checks
        /// compare raw stored IDs, so the filter lists must hold IDs rather than display names. An
        /// empty filter list or an empty name lets every address through that check.
        /// </summary>
        private void AddFilteredData(XPathNavigator metadataNav, AddressDataFilter filter, XPathNavigator addressDataNav, List<AddressData> list)
        {
            // Federal States
            if (CheckOccupation(metadataNav.Select("WorkRadius"), filter.FederaleStates))
            {
                // Business Indices
                if (CheckOccupation(metadataNav.Select("BusinessIndices"), filter.BusinessFilter.Names))
                {
                    //Kategorien
                    if (CheckOccupation(metadataNav.Select("Categories"), filter.BusinessFilter.Categories))
                    {
                        //Hauptkategorien
                        if (CheckOccupation(metadataNav.Select("MainCategories"), filter.BusinessFilter.MainCategories))
                        {
                            AddressData address = GetAddressDataFromNode(addressDataNav);
                            if (address.Name.ToLower().Contains(filter.Name.ToLower()) || address.FirstName.ToLower().Contains(filter.Name.ToLower()) || address.Company.ToLower().Contains(filter.Name.ToLower()))
                            {
                                if (CheckPostalCode(address.PostalCode, filter))
                                {
                                    // A second AddressData is built from the same node for the
                                    // result list, so the object used for the name and postal
                                    // tests is not the one returned.
                                    list.Add(GetAddressDataFromNode(addressDataNav));
                                }
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Accepts any address when postal code searching is off, and otherwise rejects empty
        /// codes. Shorter codes are padded with zeros on the right, and only the first five digits
        /// count: "123" becomes "12300" and "1234567" becomes "12345". A non-numeric code or bound
        /// makes Convert.ToInt32 throw, which is caught and treated as no match.
        /// </summary>
        private bool CheckPostalCode(string postalCode, AddressDataFilter filter)
        {
            if (filter.PostalCodeSearchOptions == PostalCodeSearchOptions.None)
            {
                return true;
            }
            if (postalCode == null || postalCode.Length == 0)
            {
                return false;
            }

            while (postalCode.Length < 5)
            {
                postalCode = postalCode.Insert(postalCode.Length, "0");
            }

            string temp = postalCode.Substring(0, 5);
            
            try
            {
                int tempInt = Convert.ToInt32(temp);
                int min = Convert.ToInt32(filter.PostalCodeMin);
                int max = Convert.ToInt32(filter.PostalCodeMax);
                // The first test excludes max and the second adds it back, so together they accept
                // min through max inclusive: with min 10000 and max 19999, both 10000 and 19999
                // pass.
                if ((tempInt >= min && tempInt < max) || tempInt == max)
                {
                    return true;
                }
            }
            catch
            {
                return false;
            }
            return false;
        }

        /// <summary>
        /// Returns true when the list is empty, or when any of the semicolon-separated IDs in the
        /// first node's ID attribute is in the list. For example, a stored "3;8" passes a list
        /// containing "8" but fails a list holding only "4". The iterator is advanced here, so each
        /// caller passes a fresh Select result.
        /// </summary>
        private bool CheckOccupation(XPathNodeIterator metadataIterator, List<string> list)
        {
            metadataIterator.MoveNext();
            bool found = list.Count <= 0;
            
            string[] ids = metadataIterator.Current.GetAttribute("ID", "").Split(SeparationChar);

            foreach (string id in ids)
            {
                if (list.Contains(id))
                {
                    found = true;
                    break;
                }
            }
            return found;
        }

		/// <summary>
		/// Copies the group values into a new list in dictionary order. Changing the list leaves
		/// the dictionary alone, but the BusinessSegmentInfo objects themselves are the same
		/// instances.
		/// </summary>
		public List<BusinessSegmentInfo> GetBusinessSegments()
		{
			List<BusinessSegmentInfo> businessInfos = new List<BusinessSegmentInfo>();
			foreach (StringObjectPair item in _OccupationsGroups)
			{
				BusinessSegmentInfo info = item.Value as BusinessSegmentInfo;
				businessInfos.Add(info);
			}
			return businessInfos;
		}
		/// <summary>
		/// Appends one Address element to the first AddressList under the top-level Addresses
		/// element, creating that list when it is missing, then saves the whole document to
		/// _AddressFilePath. The caller supplies the loaded document so several calls can share it,
		/// but each call still writes the file once.
		/// </summary>
		public void AddAdressToDatabase(AddressData data, XmlDocument doc)
		{
			System.Xml.XmlElement addressElement = GetDataPackageNode(data, doc);
			
			XmlNode root = doc.SelectSingleNode("Addresses");
			
			XmlNode list = null;
			
			foreach (XmlNode child in root.ChildNodes)
			{
				if(child.Name == "AddressList")
				{
					list = child;
					break;
				}
			}

			if (list == null)
			{
				// The list is created without a namespace, matching the unqualified names the
				// readers select.
				list = doc.CreateNode(XmlNodeType.Element, "", "AddressList", "");
				XmlNode nod = root.AppendChild(list);
			}

			XmlNode result = list.AppendChild(addressElement);
			
			doc.Save(_AddressFilePath);
		}
		/// <summary>
		/// Removes the existing AddressList and rebuilds it from the given addresses. The file is
		/// saved after the removal and again once per address.
		/// </summary>
		public void ReplaceAddresses(List<AddressData> addresses)
		{
			// After the removal, the first AddAdressToDatabase call recreates an empty
			// AddressList. With an empty input list the file is left with no AddressList, which
			// ReadAddressData reads as no addresses.
			XmlDocument xmlDoc = new XmlDocument();
			xmlDoc.Load(_AddressFilePath);
			XmlNode addressesNode = xmlDoc.SelectSingleNode("Addresses");
			XmlNode addressListNode = addressesNode.SelectSingleNode("AddressList");
			if (addressListNode != null)
			{
				XmlNode removed = addressesNode.RemoveChild(addressListNode);
				xmlDoc.Save(_AddressFilePath);
			}
			
			foreach (AddressData address in addresses)
			{
				this.AddAdressToDatabase(address, xmlDoc);
			}

		}
		/// <summary>
		/// Creates a new occupation group named after the given occupation and writes it to
		/// OccupationsGroups.Xml. It returns null for an empty name, for a name equal to an
		/// existing category value, and for a name that is already the first name of a group. The
		/// new ID is the first unused number from _LastOccupationGroupIndex upward: with keys "0"
		/// and "1" taken and the index at 0, the group gets "2".
		/// </summary>
		public BusinessSegmentInfo AddOccupationGroup(string occupation)
		{
			BusinessSegmentInfo info = null;
			if (!string.IsNullOrEmpty(occupation))
			{
				if (!_Categories.ContainsValue(occupation))
				{
					foreach (StringObjectPair item in _OccupationsGroups)
					{
						BusinessSegmentInfo currInfo = item.Value as BusinessSegmentInfo;
						if (currInfo != null)
						{
							if (currInfo.Names.Count > 0 && currInfo.Names[0] == occupation)
								return null;
						}
					}

					while (_OccupationsGroups.ContainsKey(_LastOccupationGroupIndex.ToString()))
						_LastOccupationGroupIndex++;

					info = new BusinessSegmentInfo(occupation, _LastOccupationGroupIndex.ToString());
					int add = _OccupationsGroups.Add(_LastOccupationGroupIndex.ToString(), info);
                    string filepath = Path.Combine(GlobalConfig.DatabasePath, "OccupationsGroups.Xml");
					XmlDocument doc = new XmlDocument();
					doc.Load(filepath);
					// New elements are appended to the document's root element.
					XmlNode occupations = doc.DocumentElement;
					System.Xml.XmlElement occupationElement = doc.CreateElement("OccupationsGroup");
					occupationElement.SetAttribute("ID", _LastOccupationGroupIndex.ToString());
					occupationElement.SetAttribute("Value", occupation);
					// The Occupation attribute holds the ID of the matching occupation name, or an
					// empty string when no occupation has that name. No category attributes are
					// written, so after a reload this group has no names in that case and empty
					// category lists either way.
					occupationElement.SetAttribute("Occupation", GetElementsIDString(new List<string>(new string[] { occupation }), _Occupations));
					XmlNode nod = occupations.AppendChild(occupationElement);
					doc.Save(filepath);
				}
			}
			return info;
		}
		#endregion AddressData
		/// <summary>
		/// Replaces the first stored group whose Name equals newOccupation.Name, keeping its
		/// dictionary key, and rewrites its XML element. Nothing happens when no group has that
		/// name.
		/// </summary>
		public void ChangeOccupationGroup(BusinessSegmentInfo newOccupation)
		{
			for (int i = 0; i < _OccupationsGroups.Count; ++i )
			{				
				StringObjectPair element = _OccupationsGroups[i];
				BusinessSegmentInfo info = element.Value as BusinessSegmentInfo;
				if (info != null)
				{
					if (info.Name == newOccupation.Name)
					{
						info = newOccupation;						
						_OccupationsGroups[element.Key] = newOccupation;
						string filepath = Path.Combine(GlobalConfig.DatabasePath, "OccupationsGroups.Xml");
						XmlDocument xmlDoc = new XmlDocument();
						xmlDoc.Load(filepath);
						XPathNavigator nav = xmlDoc.CreateNavigator();
						string path = "OccupationsGroups/OccupationsGroup[@ID='GROUPID']";
						// The group's ID is inserted as a quoted value into the predicate.
						path = path.Replace("GROUPID", info.ID);
						XPathNodeIterator groupIterator = nav.Select(path);
						if (groupIterator.MoveNext())
							groupIterator.Current.DeleteSelf();
						XmlNode response = xmlDoc.DocumentElement;
						System.Xml.XmlElement resp = xmlDoc.CreateElement("OccupationsGroup");
						// info now refers to newOccupation, so the element takes newOccupation's
						// ID and lists, converted back to IDs through the lookup dictionaries.
						// Names missing from those dictionaries are dropped.
						resp.SetAttribute("ID", info.ID);
						resp.SetAttribute("Occupation", GetElementsIDString(info.Names, _Occupations));
						resp.SetAttribute("CategoryIndices", GetElementsIDString(info.Categories, _Categories));
						resp.SetAttribute("MainCategoryIndices", GetElementsIDString(info.MainCategories, _MainCategories));
						XmlNode newUser = response.AppendChild(resp);
						xmlDoc.Save(filepath);
						return;
					}
				}
			}
		}

		/// <summary>
		/// Adds a category to memory and to Categories.Xml unless the text is empty or already a
		/// category value. The new ID is the first unused number from _LastIndex upward. The
		/// element is written as a Category element under the document's root, so
		/// GetCategories(false) loads it and it never becomes a main category.
		/// </summary>
		public void AddCategory(string category)
		{
			if (!string.IsNullOrEmpty(category))
			{
				if (!_Categories.ContainsValue(category))
				{
					while (_Categories.ContainsKey(_LastIndex.ToString()))
						_LastIndex++;

					int add = _Categories.Add(_LastIndex.ToString(), category);
					string filepath = Path.Combine(GlobalConfig.DatabasePath, "Categories.Xml");
					XmlDocument doc = new XmlDocument();
					doc.Load(filepath);
					XmlNode categories = doc.DocumentElement;
					System.Xml.XmlElement categoryElement = doc.CreateElement("Category");
					categoryElement.SetAttribute("ID", _LastIndex.ToString());
					categoryElement.SetAttribute("Value", category);
					XmlNode nod = categories.AppendChild(categoryElement);
					doc.Save(filepath);
				}
			}
		}

        /// <summary>
        /// Decodes one Address element into an AddressData. Plain attributes are copied, ID lists
        /// are turned into names through the lookup dictionaries, and the working status and logo
        /// are parsed with any failure swallowed. Missing attributes become empty strings rather
        /// than null.
        /// </summary>
        private AddressData GetAddressDataFromNode(XPathNavigator nav)
        {
            AddressData Retval = new AddressData();

            Retval.JobTitle = nav.GetAttribute("JobTitle", "");
            Retval.Company = nav.GetAttribute("Company", "");
            Retval.FirstName = nav.GetAttribute("FirstName", "");
            Retval.Name = nav.GetAttribute("Name", ""); ;
            Retval.Address = nav.GetAttribute("Address", "");
            Retval.PostalCode = nav.GetAttribute("PostalCode", "");
            Retval.Town = nav.GetAttribute("Town", "");
            Retval.Phone = nav.GetAttribute("Phone", "");
            Retval.Fax = nav.GetAttribute("Fax", "");
            Retval.EMail = nav.GetAttribute("EMail", "");
            Retval.Url = nav.GetAttribute("Url", "");
            Retval.Comment = nav.GetAttribute("Comment", "");

            // Stored region IDs are turned into region names through the federal-state lookup;
            // empty entries from a trailing or doubled separator and unknown IDs are skipped.
            List<string> workingRadiusIndicies = new List<string>(nav.GetAttribute("WorkingRadius", "").Split(SeparationChar));
            foreach (string wrIndex in workingRadiusIndicies)
            {
                if (!String.IsNullOrEmpty(wrIndex) && _FederalStates.GetByKey(wrIndex) != null)
                {
                    Retval.WorkingRadius.Add(_FederalStates.GetByKey(wrIndex).ToString());
                }
            }
            // When a BusinessesInfo child with BusinessIndices exists, a WorkRadius child inside
            // it replaces the WorkingRadius list built from the attribute above.
            XPathNodeIterator pathNav = nav.Select("BusinessesInfo");
            if (pathNav.MoveNext())
            {
                XPathNodeIterator nodeIterator = pathNav.Current.Select("BusinessIndices");
                if (nodeIterator.MoveNext())
                {
                    // The segment's ID is the ID attribute of BusinessesInfo, which
                    // AddBusinessInfo writes as the group's dictionary key.
                    BusinessSegmentInfo info = new BusinessSegmentInfo(GetElementsString(new List<string>(nodeIterator.Current.GetAttribute("ID", "").Split(SeparationChar)), this._Occupations), pathNav.Current.GetAttribute("ID", ""));
                    nodeIterator = pathNav.Current.Select("Categories");
                    if (nodeIterator.MoveNext())
                    {
                        info.Categories = GetElementsString(new List<string>(nodeIterator.Current.GetAttribute("ID", "").Split(SeparationChar)), this._Categories);
                    }
                    nodeIterator = pathNav.Current.Select("MainCategories");
                    if (nodeIterator.MoveNext())
                    {
                        info.MainCategories = GetElementsString(new List<string>(nodeIterator.Current.GetAttribute("ID", "").Split(SeparationChar)), this._MainCategories);
                    }
                    nodeIterator = pathNav.Current.Select("WorkRadius");
                    if (nodeIterator.MoveNext())
                    {
                        Retval.WorkingRadius = GetElementsString(new List<string>(nodeIterator.Current.GetAttribute("ID", "").Split(SeparationChar)), this._FederalStates);
                    }
                    Retval.BusinessesInfo = info;
                }
            }

            // A missing or non-integer WorkingStatus falls back to 0 before the cast to the enum.
            int workStat = 0;
            string nodeEntry = nav.GetAttribute("WorkingStatus", "");
            if (!string.IsNullOrEmpty(nodeEntry))
            {
                try
                {
                    workStat = XmlConvert.ToInt32(nodeEntry);
                }
                catch {}
            }
            Retval.WorkingStatus = (WorkingStatus)workStat;
            
            MemoryStream memStr = null;
            // A clone is moved so that nav stays on the address node. Without a Logo child the
            // clone stays on the address node, whose Logo attribute is normally absent; the empty
            // string then decodes to zero bytes and no image is loaded.
            XPathNavigator logoNavigator = nav.Clone();
            bool foundLogo = logoNavigator.MoveToChild("Logo", "");
						
            string nodeEntry2 = logoNavigator.GetAttribute("Logo", "");
            try
            {
                memStr = new MemoryStream(Convert.FromBase64String(nodeEntry2));
                // The image is copied into a new Bitmap so it no longer depends on the memory
                // stream, which the finally block closes. Bad Base64 or image data is ignored, and
                // Logo is not set.
                if (memStr.Length > 0)
                    using (Image loaded = Image.FromStream(memStr))
                        Retval.Logo = new Bitmap(loaded);
            }
            catch {}
            finally
            {
                if (memStr != null)
                    memStr.Close();
            }

            return Retval;
        }
		/// <summary>
		/// Maps each ID to its dictionary value, keeping input order and skipping empty or unknown
		/// IDs. For example, ["2", "", "99"] with only "2" known gives a single name.
		/// </summary>
		private List<string> GetElementsString(List<string> IDs, StringObjectDictionary dictionary)
		{
			List<string> returnValue = new List<string>();
			foreach (string id in IDs)
			{
				if (!String.IsNullOrEmpty(id))
				{					
					object key = dictionary.GetByKey(id);
                    if (key != null)
                    {
                        returnValue.Add(key.ToString());
                    }
				}
			}
			return returnValue;
		}

		/// <summary>
		/// For each semicolon-separated part of value, selects the OccupationsGroup elements under
		/// Addresses/OccupationsGroups in the address file whose Occupation attribute matches that
		/// part. It then adds the Value of the first one whose own ID attribute also equals the
		/// part.
		/// </summary>
		private List<string> GetIDsString(string value)
		{
			List<string> retVal = new List<string>();
			if (!String.IsNullOrEmpty(_AddressFilePath))
			{
				if (File.Exists(_AddressFilePath))
				{
					XPathNavigator nav = new XPathDocument(this._AddressFilePath).CreateNavigator();
					bool result = nav.Select("Addresses/AddressList").MoveNext();
					foreach (string str in value.Split(SeparationChar))
					{
						string path = "Addresses/OccupationsGroups/OccupationsGroup[@Occupation=ID]";
						path = path.Replace("ID", str);
						XPathNodeIterator iterator = nav.Select(path);
						while (iterator.MoveNext())
						{
							if (iterator.Current.GetAttribute("ID", "") == str)
							{
								retVal.Add(iterator.Current.GetAttribute("Value", ""));
								break;
							}
						}
					}
				}
			}
			return retVal;
		}		
		
		/// <summary>
		/// Builds a detached Address element using the same attribute names GetAddressDataFromNode
		/// reads. It adds the BusinessesInfo child and, when there is a logo, a Logo child holding
		/// the PNG bytes as Base64. AddAdressToDatabase attaches the element.
		/// </summary>
		private XmlElement GetDataPackageNode(AddressData data, XmlDocument doc)
		{
			System.Xml.XmlElement element = doc.CreateElement("Address");
			element.SetAttribute("JobTitle", data.JobTitle);
			element.SetAttribute("Company", data.Company);
			element.SetAttribute("Name", data.Name);
			element.SetAttribute("FirstName", data.FirstName);
			element.SetAttribute("Address", data.Address);
			element.SetAttribute("PostalCode", data.PostalCode);
			element.SetAttribute("Town", data.Town);
			element.SetAttribute("Phone", data.Phone);
			element.SetAttribute("Fax", data.Fax);
			element.SetAttribute("EMail", data.EMail);
			element.SetAttribute("Url", data.Url);
			element.SetAttribute("Comment", data.Comment);
			// The enum is stored as its integer value, which the reader parses back with
			// XmlConvert.
			element.SetAttribute("WorkingStatus", ((int)data.WorkingStatus).ToString());
			this.AddBusinessInfo(data, doc, element);

            // Logo Code
            MemoryStream memStr = new MemoryStream();
            if (data.Logo != null)
            {
                data.Logo.Save(memStr, System.Drawing.Imaging.ImageFormat.Png);
                string buffer = Convert.ToBase64String(memStr.ToArray());
                XmlElement element2 = doc.CreateElement("Logo");
                element2.SetAttribute("Logo", buffer);
                XmlNode ChildNode = element.AppendChild(element2);
                memStr.Close();
            }
			return element;
		}
		/// <summary>
		/// Writes the BusinessesInfo child. Its ID is the key of the group whose ID matches the
		/// address's segment, with no ID attribute when none matches. Its child elements hold the
		/// names, categories, main categories and work radius, converted back to semicolon ID
		/// lists. FurtherEducation has no lookup table, so its values are joined unchanged and
		/// stored in a Value attribute.
		/// </summary>
		private void AddBusinessInfo(AddressData data, XmlDocument doc, XmlNode parent)
		{
			BusinessSegmentInfo businessesInfo = data.BusinessesInfo;
            XmlElement element = doc.CreateElement("BusinessesInfo");

            foreach (StringObjectPair pair in this._OccupationsGroups)
            {
                if (((BusinessSegmentInfo)pair.Value).ID == businessesInfo.ID)
                {
                    element.SetAttribute("ID", pair.Key);
                }
            }
            
            string str = this.GetElementsIDString(businessesInfo.Names, this._Occupations);
            XmlElement element2 = doc.CreateElement("BusinessIndices");
            element2.SetAttribute("ID", str);
            XmlNode newChild = element.AppendChild(element2);
            string currVal = this.GetElementsIDString(businessesInfo.Categories, this._Categories);
            XmlElement element3 = doc.CreateElement("Categories");
            element3.SetAttribute("ID", currVal);
            XmlNode node2 = element.AppendChild(element3);
            string str3 = this.GetElementsIDString(businessesInfo.MainCategories, this._MainCategories);
            XmlElement element4 = doc.CreateElement("MainCategories");
            element4.SetAttribute("ID", str3);
            XmlNode node3 = element.AppendChild(element4);
            string str4 = this.GetElementsIDString(businessesInfo.FurtherEducation, null);
            XmlElement element5 = doc.CreateElement("FurtherEducation");
            element5.SetAttribute("Value", str4);
            XmlNode node4 = element.AppendChild(element5);
            string str5 = this.GetElementsIDString(data.WorkingRadius, this._FederalStates);
            XmlElement element6 = doc.CreateElement("WorkRadius");
            element6.SetAttribute("ID", str5);
            XmlNode node5 = element.AppendChild(element6);
            XmlNode node6 = parent.AppendChild(element);
		}
		
		/// <summary>
		/// Reverses GetElementsString: each value is replaced by its key, and the keys are joined
		/// with ';' with no trailing separator. With a null dictionary the values themselves are
		/// joined. For example, ["Bakery", "Unknown"] where Bakery has key "4" gives "4", and an
		/// empty list gives an empty string.
		/// </summary>
		private string GetElementsIDString(List<string> list, StringObjectDictionary dictionary)
		{
			string str = string.Empty;
			foreach (string str2 in list)
			{
                if (dictionary != null)
                {
                    int index = dictionary.IndexOfValue(str2);
                    if (index > -1)
                    {
                        str = str + dictionary[index].Key + ";";
                    }
                }
                else
                {
                    str = str + str2 + ";";
                }
			}
			if (!(str == string.Empty))
			{
				str = str.Remove(str.Length - 1, 1);
			}
			return str;
		}
		/// <summary>
		/// These properties hand out the live dictionaries, so changes made by callers affect this
		/// handler's later lookups and writes.
		/// </summary>
		public StringObjectDictionary Categories
		{
			get
			{
				return this._Categories;
			}
		}
		public StringObjectDictionary MainCategories
		{
			get
			{
				return this._MainCategories;
			}
		}
		public StringObjectDictionary OccupationGroups
		{
			get
			{
				return this._OccupationsGroups;
			}
		}
		public StringObjectDictionary FederalStates
		{
			get
			{
				return this._FederalStates;
			}
		}
		public StringObjectDictionary Occupations
		{
			get
			{
				return this._Occupations;
			}
		}
	}
}
