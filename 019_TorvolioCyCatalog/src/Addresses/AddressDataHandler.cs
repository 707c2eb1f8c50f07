/*
 * Loads and saves a catalog of address entries kept in XML files under the configured database
 * folder. The constructor first fills lookup dictionaries that map ID strings to names for
 * categories, main categories, occupations, occupation groups and federal states. Entries on disk
 * store only semicolon-joined ID lists, so reading translates IDs to names through these lookups
 * and writing translates names back to IDs. Reading walks the children of the Entries element one
 * sibling at a time and turns each into an AddressData. Writing builds an Entry element and saves
 * the whole document. New categories and occupation groups are added both to the in-memory
 * dictionaries and to their own XML files.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;
using System.Drawing;
using System.IO;
using Torvolio.CyCore.Collections;
using Torvolio.PrilaZo;

namespace Torvolio.CyCatalog.Addresses
{
	public class AddressDataHandler
	{
		#region variables

		/// <summary>
		/// Separator inside ID-list attributes; for example "3;7" splits into "3" and "7", and
		/// GetConcatValues joins IDs back with it.
		/// </summary>
		private const char delimiter = ';';
		/// <summary>
		/// ID-to-name lookups keyed by the ID attribute strings. While loading, empty IDs are
		/// skipped, and for a repeated ID the first element wins.
		/// </summary>
		private StringObjectDictionary categories = new StringObjectDictionary();
		private StringObjectDictionary mainCategories = new StringObjectDictionary();
		private StringObjectDictionary occupationGroups = new StringObjectDictionary();
		private StringObjectDictionary federalStates = new StringObjectDictionary();
		private StringObjectDictionary occupations = new StringObjectDictionary();
		/// <summary>
		/// Full path of Addresses.xml. It stays null when no database path is configured, and the
		/// read methods then return empty lists.
		/// </summary>
		private string adressesPath;
		/// <summary>
		/// Counters for new IDs. They only grow and are advanced past keys in use. With keys "0",
		/// "1" and "3", the first add takes 2 and the next one skips 3 and takes 4.
		/// </summary>
		private int _iCateogriesID;
		private int _iOccupationsID;
		#endregion

		#region constructor

		/// <summary>
		/// Order matters here: categories, main categories and occupations must be loaded before
		/// GetOccupationGroups, which translates its ID lists through them. With no database path,
		/// every dictionary stays empty.
		/// </summary>
		public AddressDataHandler()
		{
			if (GlobalConfig.DatabasePath != null)
			{
				adressesPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\Addresses.xml");
				this.categories = GetCategories(false);
				this.mainCategories = GetCategories(true);
				this.occupations = GetOccupations();
				// Fills the occupationGroups field directly instead of returning a dictionary.
				this.GetOccupationGroups();
				this.federalStates = this.GetFederalStates();
			}
		}

		#endregion

		#region public methods and properties

		public StringObjectDictionary Categories
		{
			get { return categories; }
		}

		public StringObjectDictionary MainCategories
		{
			get { return mainCategories; }
		}

		public StringObjectDictionary OccupationGroups
		{
			get { return occupationGroups; }
		}

		public StringObjectDictionary FederalStates
		{
			get { return federalStates; }
		}

		public StringObjectDictionary Occupations
		{
			get { return occupations; }
		}

	
		/// <summary>
		/// Reads and returns all address data
		/// </summary>
		public List<AddressData> ReadAddressData()
		{
			List<AddressData> dataList = new List<AddressData>();
			if (!string.IsNullOrEmpty(adressesPath) && File.Exists(adressesPath))
			{
				XPathDocument doc = new XPathDocument(adressesPath);
				// Only the first Entries element is used. MoveToFirstChild steps into its
				// children, and the names of those child elements are not checked.
				XPathNodeIterator nodes = doc.CreateNavigator().Select("CatalogEntries/Entries");
				// The first entry is read before the loop because MoveToNext only moves to the
				// following sibling. The order of these calls keeps every entry in the list. A file
				// without entries gives an empty list.
				if (!nodes.MoveNext() || !nodes.Current.MoveToFirstChild())
					return dataList;
				dataList.Add(this.ReadEntry(nodes.Current));
				while (nodes.Current.MoveToNext())
				{
					dataList.Add(this.ReadEntry(nodes.Current));
				}
			}
			return dataList;
		}

		/// <summary>
		/// Walks the entries the same way as ReadAddressData. The do-while covers the first child
		/// without a separate read. Each entry's first OccupationGroup child is passed to
		/// CompareEntriesToFilter, which appends the matches to results.
		/// </summary>
		public List<AddressData> ReadFilteredAddressData(AddressDataFilter filter)
		{
			List<AddressData> results = new List<AddressData>();
			if (!string.IsNullOrEmpty(adressesPath) && File.Exists(adressesPath))
			{
				XPathDocument doc = new XPathDocument(adressesPath);
				XPathNodeIterator nodes = doc.CreateNavigator().Select("CatalogEntries/Entries");
				if (!nodes.MoveNext() || !nodes.Current.MoveToFirstChild())
					return results;
				do
				{
					XPathNodeIterator occGroupIterator = nodes.Current.Select("OccupationGroup");
					occGroupIterator.MoveNext();
					this.CompareEntriesToFilter(occGroupIterator.Current, filter, nodes.Current, results);
				} while (nodes.Current.MoveToNext());
			}
			return results;
		}

		/// <summary>
		/// An entry passes only if every ID test passes, then the filter name matches, then the
		/// postal code test passes. An empty filter list lifts its test. The name test ignores case
		/// and looks at last name, first name and company, so "mül" matches "Müller", and an empty
		/// filter name matches everything.
		/// </summary>
		private void CompareEntriesToFilter(XPathNavigator current, AddressDataFilter filter, XPathNavigator navigator, List<AddressData> results)
		{
			// Each Select picks a child of the OccupationGroup element. The && chain stops at the
			// first test that fails.
			if (this.CompareValues(current.Select("WorkingRadius"), filter.FederaleStates)
				&& this.CompareValues(current.Select("Names"), filter.BusinessFilter.Names)
				&& this.CompareValues(current.Select("Category"), filter.BusinessFilter.Categories)
				&& this.CompareValues(current.Select("MainCategory"), filter.BusinessFilter.MainCategories))
			{
				AddressData data = null;
				data = this.ReadEntry(navigator);
				if ((data.Name.ToLower().Contains(filter.Name.ToLower()))
					|| (data.FirstName.ToLower().Contains(filter.Name.ToLower()))
					|| (data.Company.ToLower().Contains(filter.Name.ToLower())))
				{
					if (this.CompareWorkingRadius(data.PostalCode, filter))
						results.Add(this.ReadEntry(navigator));
				}
			}
		}

		/// <summary>
		/// Pads short codes with trailing zeros to five digits and keeps the first five, then
		/// checks min &lt;= code &lt;= max. For example, "123" becomes "12300", which passes with
		/// min "12000" and max "12999". "1234567" is clipped to "12345". A non-numeric code or
		/// bound throws in Convert and gives false.
		/// </summary>
		private bool CompareWorkingRadius(string compare, AddressDataFilter filter)
		{
			if (filter.PostalCodeSearchOptions == WorkingRadiusSearchOptions.AllZips)
				return true;
			if (string.IsNullOrEmpty(compare))
				return false;
			while (compare.Length < 5)
				compare = compare.Insert(compare.Length, "0");
			string clippedPostalCode = compare.Substring(0, 5);
			try
			{
				int iPostalCode = Convert.ToInt32(clippedPostalCode);
				int min = Convert.ToInt32(filter.PostalCodeMin);
				int max = Convert.ToInt32(filter.PostalCodeMax);
				if ((iPostalCode >= min && iPostalCode < max) || iPostalCode == max)
					return true;
			}
			catch
			{
				return false;
			}
			return false;
		}

		/// <summary>
		/// Only the first node of the iterator is checked. An empty compare list passes. Otherwise
		/// the node's ID attribute is split on ';' and any piece found in the list passes, so "2;5"
		/// passes against ["5"].
		/// </summary>
		private bool CompareValues(XPathNodeIterator navigator, List<string> compareValues)
		{
			navigator.MoveNext();
			
			bool result = compareValues.Count <= 0;
			string[] iD = navigator.Current.GetAttribute("ID", "").Split(delimiter);
			foreach (string id in iD)
			{
				if (compareValues.Contains(id))
				{
					result = true;
					break;
				}
			}
			return result;
		}

		/// <summary>
		/// Returns a list of all branch/business segment informations
		/// </summary>
		public List<BusinessSegmentInfo> GetBusinessSegments()
		{
			// The list is new, but its items are the same objects held in occupationGroups, so
			// changes made to them show up in this handler.
			List<BusinessSegmentInfo> infos = new List<BusinessSegmentInfo>();
			foreach (StringObjectPair pair in this.OccupationGroups)
			{
				BusinessSegmentInfo info = pair.Value as BusinessSegmentInfo;
				infos.Add(info);
			}
			return infos;
		}

		/// <summary>
		/// Adds a address to the database file
		/// </summary>
		/// <param name="data"></param>
		public void AddAdressToDatabase(AddressData data, XmlDocument doc)
		{
			// The entry is built first and then appended under the first Entries child of
			// CatalogEntries. The doc must already have a CatalogEntries root. The file is saved
			// on every call, so ReplaceAddresses writes it once per address.
			XmlElement entryNode = this.WriteEntry(data, doc);

			XmlNode catalogNode = doc.SelectSingleNode("CatalogEntries");
			XmlNode entriesNode = null;
			foreach (XmlNode node in catalogNode.ChildNodes)
			{
				if (node.Name == "Entries")
				{
					entriesNode = node;
					break;
				}
			}
			if (entriesNode == null)
			{
				// No namespace keeps the element unqualified, so the unprefixed read paths still
				// find it.
				entriesNode = doc.CreateNode(XmlNodeType.Element, "", "Entries", "");
				catalogNode.AppendChild(entriesNode);
			}
			entriesNode.AppendChild(entryNode);
			doc.Save(adressesPath);
		}

		/// <summary>
		/// Replaces the complete catalog addresses collection
		/// </summary>
		/// <param name="addresses">List with all entries</param>
		public void ReplaceAddresses(List<AddressData> addresses)
		{
			// Reloads from disk, so the file must already exist with a CatalogEntries root.
			XmlDocument doc = new XmlDocument();
			doc.Load(adressesPath);
			XmlNode catNode = doc.SelectSingleNode("CatalogEntries");
			XmlNode entriesNode = catNode.SelectSingleNode("Entries");
			if (entriesNode != null)
			{
				// The whole Entries element is removed. The first AddAdressToDatabase call then
				// recreates it empty. With an empty list the document is saved once without
				// entries.
				catNode.RemoveChild(entriesNode);
			}
			foreach (AddressData address in addresses)
			{
				this.AddAdressToDatabase(address, doc);
			}
			// With an empty list no AddAdressToDatabase call saves the document, so this save is
			// what writes the emptied catalog.
			if (addresses.Count == 0)
				doc.Save(adressesPath);
		}
	
		/// <summary>
		/// Adds a function (occupation group) to the database file
		/// </summary>
		/// <param name="occupation">Occupation group</param>
		/// <returns>BusinessSegmentInfo which contains the occupation</returns>
		public BusinessSegmentInfo AddOccupationGroup(string occupation)
		{
			// Returns null if the name is empty, already a category value, or already the first
			// name of an existing group. Otherwise the group gets the next free ID, goes into the
			// dictionary and is appended to OccupationGroups.xml.
			BusinessSegmentInfo info = null;
			if (!string.IsNullOrEmpty(occupation) && !this.categories.ContainsValue(occupation))
			{
				foreach (StringObjectPair pair in occupationGroups)
				{
					BusinessSegmentInfo test = pair.Value as BusinessSegmentInfo;
					if (test != null && test.Names.Count > 0 && test.Names[0] == occupation)
						return null;
				}
				while (occupationGroups.ContainsKey(_iOccupationsID.ToString()))
					_iOccupationsID++;
				info = new BusinessSegmentInfo(occupation, _iOccupationsID.ToString());
				this.occupationGroups.Add(_iOccupationsID.ToString(), info);
				// Only the ID and Names attributes are written for the new group. Categories are
				// added later through ChangeOccupationGroup.
				string occupationsPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\OccupationGroups.xml");
				XmlDocument doc = new XmlDocument();
				doc.Load(occupationsPath);

				XmlNode root = doc.DocumentElement;
				XmlElement child = doc.CreateElement("OccupationGroup");
				child.SetAttribute("ID", _iOccupationsID.ToString());
				// The new group is written to the file as a single OccupationGroup element with ID
				// and Names attributes, the names given as occupation IDs.
				child.SetAttribute("Names", GetConcatValues(info.Names, this.occupations));
				root.AppendChild(child);
				doc.Save(occupationsPath);
			}
			return info;
		}

		/// <summary>
		/// Finds the first group whose Name equals newOccupation.Name and replaces the dictionary
		/// value under the same key. In the file, the matching element is deleted and a fresh one
		/// with all three ID lists is appended, so the group moves to the end. If no group matches,
		/// nothing changes.
		/// </summary>
		public void ChangeOccupationGroup(BusinessSegmentInfo newOccupation)
		{
			int index;
			for (index = 0; index < occupationGroups.Count; ++index)
			{
				StringObjectPair pair = occupationGroups[index];
				BusinessSegmentInfo info = pair.Value as BusinessSegmentInfo;
				if (info != null && info.Name == newOccupation.Name)
				{
					info = newOccupation;
					occupationGroups[pair.Key] = newOccupation;
					string occupationsPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\OccupationGroups.xml");
					XmlDocument doc = new XmlDocument();
					doc.Load(occupationsPath);
					XPathNavigator navigator = doc.CreateNavigator();
					// The key is spliced into the query; key "4" gives
					// //Professions/OccupationGroup[@ID='4'].
					string xmlPath = @"//Professions/OccupationGroup[@ID='$']".Replace("$", pair.Key);
					XPathNodeIterator groupIter = navigator.Select(xmlPath);
					if (groupIter.MoveNext())
					{
						XPathNavigator nav = groupIter.Current;
						// A navigator over an XmlDocument can edit it, so DeleteSelf removes the
						// node from doc before the save.
						nav.DeleteSelf();
					}
					XmlNode root = doc.DocumentElement;
					XmlElement child = doc.CreateElement("OccupationGroup");
					child.SetAttribute("ID", pair.Key);
					child.SetAttribute("Names", GetConcatValues(newOccupation.Names, this.occupations));
					child.SetAttribute("Categories", GetConcatValues(newOccupation.Categories, this.categories));
					child.SetAttribute("MainCategories", GetConcatValues(newOccupation.MainCategories, this.mainCategories));
					root.AppendChild(child);
					doc.Save(occupationsPath);
					break;
				}
			}
		}

		/// <summary>
		/// Adds a category to the database file
		/// </summary>
		/// <param name="category"></param>
		public void AddCategory(string category)
		{
			// Uses the same ID scheme as occupation groups. Empty names and names already present
			// are ignored. The new Category element goes under the root, where GetCategories finds
			// it on the next load.
			if (!string.IsNullOrEmpty(category) && !this.categories.ContainsValue(category))
			{
				while (categories.ContainsKey(_iCateogriesID.ToString()))
					_iCateogriesID++;
				this.categories.Add(_iCateogriesID.ToString(), category);
				string activitiesPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\Categories.xml");
				XmlDocument doc = new XmlDocument();
				doc.Load(activitiesPath);
				XmlNode root = doc.DocumentElement;
				XmlElement child = doc.CreateElement("Category");
				child.SetAttribute("ID", _iCateogriesID.ToString());
				child.SetAttribute("Name", category);
				root.AppendChild(child);
				doc.Save(activitiesPath);
			}
		}

		#endregion

		#region private methods

		/// <summary>
		/// Each group's Names, Categories and MainCategories attributes hold ID lists that are
		/// translated to names. IDs without a match are dropped. Groups with no ID or a repeated ID
		/// are skipped.
		/// </summary>
		private void GetOccupationGroups()
		{
			string occupationPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\OccupationGroups.xml");
			if (!string.IsNullOrEmpty(occupationPath) && File.Exists(occupationPath))
			{
				XPathDocument document = new XPathDocument(occupationPath);
				XPathNodeIterator nodes = document.CreateNavigator().Select("Professions/OccupationGroup");
				while (nodes.MoveNext())
				{
					string id = nodes.Current.GetAttribute("ID", "");
					if (!string.IsNullOrEmpty(id) && !this.occupationGroups.ContainsKey(id))
					{
						List<string> names = new List<string>(nodes.Current.GetAttribute("Names", "").Split(delimiter));
						BusinessSegmentInfo info = new BusinessSegmentInfo(this.GetValuesFromObjectStringCollection(names, this.occupations), id);
						info.Categories = this.GetValuesFromObjectStringCollection(new List<string>(nodes.Current.GetAttribute("Categories", "").Split(delimiter))
							, this.categories);
						info.MainCategories = this.GetValuesFromObjectStringCollection(new List<string>(nodes.Current.GetAttribute("MainCategories", "").Split(delimiter))
							, this.mainCategories);
						this.occupationGroups.Add(id, info);
					}
				}
			}
		}

		/// <summary>
		/// Returns a dictionary with categories or main categories
		/// </summary>
		/// <param name="mainCategories">True for main categories, false for categories</param>
		/// <returns>Dictionary with (ID, Category) mapping</returns>
		public static StringObjectDictionary GetCategories(bool mainCategories)
		{
			StringObjectDictionary result = new StringObjectDictionary();
			string xmlPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\Categories.xml");
			if (!string.IsNullOrEmpty(xmlPath) && File.Exists(xmlPath))
			{
				XPathDocument doc = new XPathDocument(xmlPath);
				XPathNavigator nav = doc.CreateNavigator();
				XPathNodeIterator nodeIter;
				if (mainCategories)
					nodeIter = nav.Select("Categories/MainCategory");
				else
					nodeIter = nav.Select("Categories/Category");

				while (nodeIter.MoveNext())
				{
					string id = nodeIter.Current.GetAttribute("ID", "");
					if (!string.IsNullOrEmpty(id) && !result.ContainsKey(id))
					{
						result.Add(id, nodeIter.Current.GetAttribute("Name", ""));
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Occupations sit under Professions/Occupations in the same file as the occupation groups.
		/// </summary>
		private StringObjectDictionary GetOccupations()
		{
			StringObjectDictionary result = new StringObjectDictionary();
			string occupationsPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\OccupationGroups.xml");
			if (!string.IsNullOrEmpty(occupationsPath) && File.Exists(occupationsPath))
			{
				XPathDocument doc = new XPathDocument(occupationsPath);
				XPathNodeIterator nodeIter = doc.CreateNavigator().Select("Professions/Occupations/Occupation");
				while (nodeIter.MoveNext())
				{
					string id = nodeIter.Current.GetAttribute("ID", "");
					if (!string.IsNullOrEmpty(id) && !result.ContainsKey(id))
					{
						result.Add(id, nodeIter.Current.GetAttribute("Name", ""));
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Reads the FederaleState elements under Countries/Germany in Countries.xml.
		/// </summary>
		public StringObjectDictionary GetFederalStates()
		{
			StringObjectDictionary result = new StringObjectDictionary();
			string countriesPath = Path.Combine(GlobalConfig.DatabasePath, @"Addresses\Countries.xml");
			if (!string.IsNullOrEmpty(countriesPath) && File.Exists(countriesPath))
			{
				XPathDocument doc = new XPathDocument(countriesPath);
				XPathNodeIterator nodeIter = doc.CreateNavigator().Select("Countries/Germany/FederaleState");
				while (nodeIter.MoveNext())
				{
					string id = nodeIter.Current.GetAttribute("ID", "");
					if (!string.IsNullOrEmpty(id) && !result.ContainsKey(id))
					{
						result.Add(id, nodeIter.Current.GetAttribute("Name", ""));
					}
				}
			}
			return result;
		}

		/// <summary>
		/// An absent attribute reads as an empty string. The occupation group is built only when
		/// the OccupationGroup element has a Names child, and the federalStates lookup must already
		/// be loaded.
		/// </summary>
		private AddressData ReadEntry(XPathNavigator navigator)
		{
			AddressData data = new AddressData();
			data.JobTitle = navigator.GetAttribute("Title", "");
			data.Company = navigator.GetAttribute("Company", "");
			data.FirstName = navigator.GetAttribute("FirstName", "");
			data.Name = navigator.GetAttribute("Name", "");
			data.Address = navigator.GetAttribute("Address", "");
			data.PostalCode = navigator.GetAttribute("PostalCode", "");
			data.Town = navigator.GetAttribute("Town", "");
			data.Phone = navigator.GetAttribute("Phone", "");
			data.Fax = navigator.GetAttribute("Fax", "");
			data.EMail = navigator.GetAttribute("EMail", "");
			data.Url = navigator.GetAttribute("Url", "");
			data.Comment = navigator.GetAttribute("Comment", "");

			// The entry-level attribute is read first. A WorkingRadius child under
			// OccupationGroup, as WriteCategories writes it, replaces this list below.
			string[] states = navigator.GetAttribute("WorkingRadius", "").Split(delimiter);
			List<string> statesNames = new List<string>(states);
			foreach (string state in statesNames)
			{
				if (!string.IsNullOrEmpty(state))
				{
					object stateName = this.federalStates.GetByKey(state);
					if (stateName != null)
						data.WorkingRadius.Add(stateName.ToString());
				}
			}

			XPathNodeIterator nodes = navigator.Select("OccupationGroup");
			if (nodes.MoveNext())
			{
				XPathNodeIterator groupNodes = nodes.Current.Select("Names");
				if (groupNodes.MoveNext())
				{
					List<string> names = new List<string>(groupNodes.Current.GetAttribute("ID", "").Split(delimiter));
					// The group ID comes from the OccupationGroup element's ID attribute, which
					// WriteCategories sets from the dictionary key.
					BusinessSegmentInfo info = new BusinessSegmentInfo(this.GetValuesFromObjectStringCollection(names, this.occupations), nodes.Current.GetAttribute("ID", ""));
					groupNodes = nodes.Current.Select("Category");
					if (groupNodes.MoveNext())
					{
						info.Categories = this.GetValuesFromObjectStringCollection(new List<string>(groupNodes.Current.GetAttribute("ID", "").Split(delimiter)), this.categories);
					}
					groupNodes = nodes.Current.Select("MainCategory  ");
					if (groupNodes.MoveNext())
					{
						info.MainCategories = this.GetValuesFromObjectStringCollection(new List<string>(groupNodes.Current.GetAttribute("ID", "").Split(delimiter)), this.mainCategories);
					}
					groupNodes = nodes.Current.Select("WorkingRadius ");
					if (groupNodes.MoveNext())
					{
						data.WorkingRadius = this.GetValuesFromObjectStringCollection(new List<string>(groupNodes.Current.GetAttribute("ID", "").Split(delimiter)), federalStates);
					}
					data.BusinessesInfo = info;
				}
			}

			// An absent or unparsable status stays 0 before the cast; for example, "abc" throws in
			// XmlConvert and the exception is swallowed.
			int iWorkingStatus = 0;
			string workStatus = navigator.GetAttribute("WorkingStatus", "");
			if (!string.IsNullOrEmpty(workStatus))
			{
				try
				{
					iWorkingStatus = XmlConvert.ToInt32(workStatus);
				}
				catch
				{
				}
			}
			data.WorkingStatus = (WorkingStatus)iWorkingStatus;

			MemoryStream stream = null;
			// Clone keeps the caller's navigator on the entry, which the read loops then advance
			// with MoveToNext. Without a Logo child the attribute reads empty and decodes to zero
			// bytes, so no logo is set.
			XPathNavigator nav = navigator.Clone();
			nav.MoveToChild("Logo", "");
			string image = nav.GetAttribute("Logo", "");
			try
			{
				stream = new MemoryStream(Convert.FromBase64String(image));
				if (stream.Length > 0)
				{
					// Copying into a new Bitmap keeps the image usable after the stream is closed
					// in finally.
					using (Image loaded = Image.FromStream(stream))
					{
						data.Logo = new Bitmap(loaded);
					}
				}
			}
			catch
			{
				// Bad base64 or image data leaves Logo unset, and the entry is still returned.
				return data;
			}
			finally
			{
				if (stream != null)
				{
					stream.Close();
				}
			}
			return data;
		}

		/// <summary>
		/// Translates IDs to names and drops empty or unknown IDs; ["1", "", "9"] with only "1"
		/// known gives one name. GetConcatValues does the reverse.
		/// </summary>
		private List<string> GetValuesFromObjectStringCollection(List<string> ids, StringObjectDictionary sourceValues)
		{
			List<string> results = new List<string>();
			foreach (string id in ids)
			{
				if (!string.IsNullOrEmpty(id))
				{
					object value = sourceValues.GetByKey(id);
					if (value != null)
						results.Add(value.ToString());
				}
			}
			return results;
		}

		/// <summary>
		/// contains() only narrows the candidates. For ID "1" it also matches "10" or "21", so the
		/// exact comparison picks the right element, and at most one name is taken per ID.
		/// </summary>
		private List<string> GetCategoryNames(string values)
		{
			List<string> results = new List<string>();
			if (!string.IsNullOrEmpty(adressesPath) && File.Exists(adressesPath))
			{
				XPathDocument doc = new XPathDocument(adressesPath);
				XPathNavigator navigator = doc.CreateNavigator();
				navigator.Select("CatalogEntries/Categories").MoveNext();
				string[] ids = values.Split(delimiter);
				foreach (string id in ids)
				{
					string xmlPath = @"//CatalogEntries/Categories//*[contains(@ID,'$')]".Replace("$", id);
					XPathNodeIterator nodes = navigator.Select(xmlPath);
					while (nodes.MoveNext())
					{
						if (nodes.Current.GetAttribute("ID", "") == id)
						{
							results.Add(nodes.Current.GetAttribute("Name", ""));
							break;
						}
					}
				}
			}
			return results;
		}

		/// <summary>
		/// Attribute names match those read by ReadEntry. WorkingStatus is stored as its integer
		/// value, and the logo as base64 PNG in a Logo child.
		/// </summary>
		private XmlElement WriteEntry(AddressData data, XmlDocument doc)
		{
			XmlElement node = doc.CreateElement("Entry");
			node.SetAttribute("Title", data.JobTitle);
			node.SetAttribute("Company", data.Company);
			node.SetAttribute("Name", data.Name);
			node.SetAttribute("FirstName", data.FirstName);
			node.SetAttribute("Address", data.Address);
			node.SetAttribute("PostalCode", data.PostalCode);
			node.SetAttribute("Town", data.Town);
			node.SetAttribute("Phone", data.Phone);
			node.SetAttribute("Fax", data.Fax);
			node.SetAttribute("EMail", data.EMail);
			node.SetAttribute("Url", data.Url);
			node.SetAttribute("Comment", data.Comment);
			node.SetAttribute("WorkingStatus", ((int)data.WorkingStatus).ToString());

			// data.BusinessesInfo must be set, because WriteCategories reads its ID and lists.
			WriteCategories(data, doc, node);

			MemoryStream stream = new MemoryStream();
			if (data.Logo != null)
			{
				data.Logo.Save(stream, System.Drawing.Imaging.ImageFormat.Png);
				string base64Image = Convert.ToBase64String(stream.ToArray());
				XmlElement logoNode = doc.CreateElement("Logo");
				logoNode.SetAttribute("Logo", base64Image);
				node.AppendChild(logoNode);
				stream.Close();
			}
			return node;
		}

		/// <summary>
		/// The OccupationGroup ID comes from the key of the group whose ID equals info.ID; with no
		/// match the element gets no ID attribute. Names not found in a lookup are dropped.
		/// FurtherEducation has no lookup, so its raw names are joined. WorkingRadius is written
		/// inside the group, where ReadEntry looks for it.
		/// </summary>
		private void WriteCategories(AddressData data, XmlDocument doc, XmlNode node)
		{
			BusinessSegmentInfo info = data.BusinessesInfo;
			XmlElement infoNode = doc.CreateElement("OccupationGroup");
			foreach (StringObjectPair item in this.occupationGroups)
			{
				if (((BusinessSegmentInfo)item.Value).ID == info.ID)
				{
					infoNode.SetAttribute("ID", item.Key);
				}
			}

			string infoValues = GetConcatValues(info.Names, this.occupations);

			XmlElement element = doc.CreateElement("Names");
			element.SetAttribute("ID", infoValues);
			infoNode.AppendChild(element);

			element = doc.CreateElement("Category");
			infoValues = GetConcatValues(info.Categories, this.categories);
			element.SetAttribute("ID", infoValues);
			infoNode.AppendChild(element);

			infoValues = GetConcatValues(info.MainCategories, this.mainCategories);
			element = doc.CreateElement("MainCategory");
			element.SetAttribute("ID", infoValues);
			infoNode.AppendChild(element);

			string furtherInfo = GetConcatValues(info.FurtherEducation, null);
			element = doc.CreateElement("FurtherEducation");
			element.SetAttribute("Name", furtherInfo);
			infoNode.AppendChild(element);

			string values = GetConcatValues(data.WorkingRadius, this.federalStates);
			element = doc.CreateElement("WorkingRadius");
			element.SetAttribute("ID", values);
			infoNode.AppendChild(element);

			node.AppendChild(infoNode);
		}

		/// <summary>
		/// Each value is looked up among the dictionary values and its key is appended with ';'.
		/// The trailing separator is then removed, so names "A" and "B" with keys "3" and "7" give
		/// "3;7". A null source joins the values as they are. No matches or an empty list give "".
		/// </summary>
		private string GetConcatValues(List<string> values, StringObjectDictionary idValueSource)
		{
			string results = string.Empty;
			foreach (string value in values)
			{
				if (idValueSource != null)
				{
					int iPos = idValueSource.IndexOfValue(value);
					if (iPos > -1)
					{
						results += idValueSource[iPos].Key + delimiter;
					}
				}
				else
				{
					results += value + delimiter;
				}
			}
			if (results != string.Empty)
				results = results.Remove(results.Length - 1, 1);
			return results;
		}


		#endregion
	}
}
