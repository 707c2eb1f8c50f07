/*
 * Reads a producer catalog database laid out as one subdirectory per producer and turns its XML
 * files into catalog tree nodes and WinForms TreeNodes. GetProducerAscending scans the database
 * directory given to the constructor or to DataBaseDirectory, and it is the starting point for the
 * producer lists, producer filters and hit lists. The per-level item methods query each producer's
 * cc_xml.xml with XPath templates whose "$" and "§" placeholders are replaced by ids and search
 * text, then build nodes through GetCategoryNode and GetProductNode. Producer address data and the
 * preferred-producer list are written to, and read back from, small XML files. Many read methods
 * catch exceptions, log them and return whatever they have collected so far.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using Torvolio.CyGUI.Controls.CatalogTreeView;
using Torvolio.CyCatalog.ProducerCatalog;
using Torvolio.PrilaZo;
using System.Xml.XPath;

namespace Torvolio.CyCatalog
{
	/// <summary>
	/// Summary description for ProducerCatalogHandler.
	/// </summary>
	internal class ProducerCatalogHandler
	{
		/// <summary>
		/// Becomes true once a non-empty directory has been given and is never reset.
		/// GetProducerAscending and GetProducerForVicaboCategory return empty lists while it is
		/// false.
		/// </summary>
		private	bool	dataBaseDirectoryOk = false;
		private string	dataBaseDirectory = String.Empty;

		/// <summary>
		/// These are file and folder names expected inside each producer subdirectory.
		/// GetProducerAscending accepts a subdirectory only if it holds the category file, the
		/// product file and the media folder. The info archive and the logo are optional.
		/// </summary>
		string	categoryXml	= "categories.xml";
		string	productXml	= "cc_xml.xml";
		string	infoXml		= "info.zip";
		string	imageLogo	= "logo.gif";
		string	mediaDir	= "media";
		/// <summary>
		/// Selects every direct child of the CATALOG element, which is the top level of a
		/// producer's tree. GetItemsForProducer uses it as its starting set.
		/// </summary>
		string  catalogPathProductFilterTree = "/WEB2TORVOLIO/ORGANISATION/CATALOG/*";
		string	strProductFilterPath = "//PRODUCT_CATEGORY[@id='$']//*[contains(@synonyms,'§;')]";
		/// <summary>
		/// translate lowercases only A–Z in the name attribute. Callers lowercase the search text
		/// before it replaces "$", so the match ignores case for those letters.
		/// </summary>
		string	strProductTextFilterPath = "/WEB2TORVOLIO/ORGANISATION/CATALOG//*[contains( translate(@name,'ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz'),'$')]";
		string	strProductCategoryFilterPath = "/WEB2TORVOLIO/ORGANISATION/CATALOG//*[contains(@synonyms,'$;')]";
		/// <summary>
		/// Combines the synonym test with the lowercased name test. "$" takes the filter id and "§"
		/// takes the lowercased search text.
		/// </summary>
		string	strProductCategoryAndTextFilterPath = "/WEB2TORVOLIO/ORGANISATION/CATALOG//*[contains(@synonyms,'$;') and contains( translate(@name,'ABCDEFGHIJKLMNOPQRSTUVWXYZ','abcdefghijklmnopqrstuvwxyz'),'§')]";
		/// <summary>
		/// Direct children of the category with the given id. GetItemsForCategory uses it to list
		/// one tree level below a category.
		/// </summary>
		string	strProductFilteredListPath = "//PRODUCT_CATEGORY[@id='$']/*";
		/// <summary>
		/// Direct children of the assembly with the given id. GetItemsForProduct uses it to list
		/// one tree level below a product.
		/// </summary>
		string	strAssemblyFilteredListPath = "//ASSEMBLY[@id='$']/*";
		/// <summary>
		/// Assembly counterpart of strProductFilterPath: "$" is the assembly id and "§" the filter
		/// id with a trailing semicolon.
		/// </summary>
		string  strAssemblyFilterPath = "//ASSEMBLY[@id='$']//*[contains(@synonyms,'§;')]";
		/// <summary>
		/// Query into categories.xml. A producer counts as supporting a category when at least one
		/// Caption exists under a Category with that categoryID.
		/// </summary>
		string  strCategoryCaption = "//Category[@categoryID='$']/Caption";
		/// <summary>
		/// Name of the attribute on assembly elements that holds the drawing path relative to the
		/// producer directory. GetProductNode reads it.
		/// </summary>
		string  strAssemblyDrawingLocation = "drawing3d";
		/// <summary>
		/// Compared with LocalName to recognise category elements. strSupplierElement does the same
		/// for assembly elements, and any other element name is ignored by the item methods.
		/// </summary>
		string  strCategorySupplierAttribute = "PRODUCT_CATEGORY";
		string  strSupplierElement = "ASSEMBLY";
		string  strSynonymsAttribute  = "synonyms";
		string  strNameAttribute = "name";
		string  strPiIDAttribute = "id";

		#region Constructor
        /// <summary>
        /// Leaves the directory unset, so every scan returns an empty list until DataBaseDirectory
        /// is assigned a non-empty value.
        /// </summary>
        public ProducerCatalogHandler()
		{
		}

		/// <summary>
		/// Create an instance of producer catalog handler 
		/// </summary>
		/// <param name="DataBaseDirectory">absolute path of the databaes directory</param>
        public ProducerCatalogHandler(String DataBaseDirectory)
		{
			// An empty string leaves the handler unconfigured. A null argument passes this test
			// and sets the flag; Directory.Exists(null) then returns false, so scans yield an
			// empty list.
			if(DataBaseDirectory != String.Empty)
			{
				this.dataBaseDirectory = DataBaseDirectory;
				this.dataBaseDirectoryOk = true;
			}
		}
		#endregion Constructor

		#region Properties
		///<summary>
		/// absolute path of the databaes directory
		///</summary>
		public String DataBaseDirectory
		{
			get{ return this.dataBaseDirectory;}
			// Empty strings are ignored, so the directory can be replaced but never cleared back
			// to the unconfigured state.
			set
			{
				if(value != String.Empty)
				{
					this.dataBaseDirectory = value;
					this.dataBaseDirectoryOk = true;
				}
			}
		}
		#endregion Properties

		#region Public methods
		/// <summary>
		/// get hit list for text search
		/// </summary>
		/// <param name="theFilter">Filter</param>
		/// <param name="structured">structured result</param>
		/// <returns></returns>
        public TreeNode GetHitListForTextSearch(ProducerCatalogFilterProduct theFilter, bool structured)
		{
			// The root node has no text. It receives one child per producer that produced at least
			// one hit, and each of those holds the matching categories and products.
			TreeNode	theNode = new TreeNode();
			String		strXPath = String.Empty;

			
			// A null filter returns the empty root node.
			if(theFilter != null)
			{

				// A Textphrase filter searches names only. A Category filter searches synonyms,
				// and switches to the combined template when search text is also given.
				if(theFilter.Type == CatalogFilterEnum.Textphrase)
				{
					// Lowercased to match the translate() in the template. For example, "Valve"
					// becomes "valve" and matches a name such as "Ball VALVE".
					String convStr = theFilter.SearchString.ToLower();

					strXPath = this.strProductTextFilterPath.Replace("$", convStr);
				}
				else if(theFilter.Type == CatalogFilterEnum.Category)
				{
					strXPath = this.strProductCategoryFilterPath.Replace("$", theFilter.ID);
					if(theFilter.SearchString.Length > 0)
					{
						String convStr		= theFilter.SearchString.ToLower();

						// Example: ID "12" with text "Pump" yields contains(@synonyms,'12;') and
						// contains(translate(@name,...),'pump').
						strXPath  = this.strProductCategoryAndTextFilterPath.Replace("$", theFilter.ID).Replace("§", convStr);
					}
				}
				
				// Producers whose subtree is empty are dropped, so the root lists only producers
				// with hits.
				foreach(object oProducerInfo in theFilter.ProducerList)
				{
					TreeNode theSubNode =this.GetProductHitListForTextSearch(oProducerInfo as CatalogTreeNodeProducerInfo ,strXPath);
					if(theSubNode.Nodes.Count > 0) 
					{
						theNode.Nodes.Add(theSubNode);
					}
				}
			}
			return theNode;
		}

		private TreeNode GetProductHitListForTextSearch(CatalogTreeNodeProducerInfo theProducerInfo, string strXPath)
		{
			// The producer node shows the producer's PreviewDescription and keeps the producer
			// info in Tag. Producers use image 1, categories image 0 and products image 4 in the
			// tree's image list.
			TreeNode		theNode = new TreeNode(theProducerInfo.PreviewDescription);

			theNode.ImageIndex = 1;
			theNode.SelectedImageIndex = theNode.ImageIndex;
            theNode.Tag = theProducerInfo;
            
			try 
			{
                // The whole product file is loaded for each producer. The templates start at the
                // document root or with "//", so matches can come from any depth.
                XPathDocument  theXpathDoc		= new XPathDocument(System.IO.Path.Combine(theProducerInfo.RootDirectory, this.productXml));
                XPathNodeIterator theMatchList	= theXpathDoc.CreateNavigator().Select(strXPath);

				while(theMatchList.MoveNext())
				{
                    CatalogTreeNode childNode = null;

					// Only PRODUCT_CATEGORY and ASSEMBLY matches become child nodes. Other matched
					// elements are skipped.
					if(theMatchList.Current.LocalName.Equals(this.strCategorySupplierAttribute))
					{
						//It's an category   
						childNode = GetCategoryNode(theMatchList,theProducerInfo.RootDirectory);
						if(childNode != null)
						{
							// The display node wraps the CatalogTreeNode in Tag, so callers can
							// reach the category data from the tree.
							TreeNode category = new TreeNode(childNode.PreviewDescription);
							category.Tag = childNode;
							theNode.Nodes.Add(category);
							category.ImageIndex = 0;
							category.SelectedImageIndex = 0;
						}
					}
                    else if (theMatchList.Current.LocalName.Equals(this.strSupplierElement))
					{
						//It's an product
						childNode = this.GetProductNode(theMatchList,theProducerInfo.RootDirectory);
						if(childNode != null)
						{
							TreeNode product = new TreeNode(childNode.PreviewDescription);
							product.Tag = childNode;
							product.ImageIndex = 4;
							product.SelectedImageIndex = 4;
							theNode.Nodes.Add(product);
						}

					}
				}
			}
			catch (Exception  theException)
			{
				// A missing or unreadable file, or an XPath failure, is logged. Children added
				// before the failure stay in the returned node.
				Logging.Log(this,"GetProductHitListForTextSearch",theException.ToString(),LoggingType.Error);				
			}
			return theNode;
		}
		/// <summary>
		/// get producer for vicabo category
		/// </summary>
		/// <param name="theCategoryID">Category</param>
		/// <param name="producerList">list of producer</param>
		/// <returns>list of supported producer</returns>
		public System.Collections.ArrayList GetProducerForVicaboCategory(string theCategoryID, System.Collections.ArrayList producerList)
		{
			// The result stays empty when the category id is null or empty, or when no database
			// directory is set.
			System.Collections.ArrayList result = new System.Collections.ArrayList();

			if(theCategoryID != null && this.dataBaseDirectoryOk && theCategoryID.Length > 0)
			{
				// No producerlist submitted
				if(producerList == null)
				{
					// With no list supplied, every valid producer from the database directory is
					// checked.
					producerList = this.GetProducerAscending();
				}

				// Every element of the list must be a CatalogTreeNodeProducerInfo, because the
				// foreach casts it explicitly.
				foreach(CatalogTreeNodeProducerInfo cINode in producerList)
				{
					if(this.SupportProducerCategory(cINode, theCategoryID))
					{
						result.Add(cINode);
					}
				}					
			}
			return result;
		}

		/// <summary>
		/// Does a producer support the vicabo category
		/// </summary>
		/// <param name="theCTNP">producer info</param>
		/// <param name="sCategoryID">Vicabocatagory</param>
		/// <returns>supported or not</returns>
		public bool SupportProducerCategory(CatalogTreeNodeProducerInfo theCTNP, string sCategoryID)
		{
			bool result = false;

			if(theCTNP != null)
			{
				try
				{
                    XPathDocument theXPDoc = new XPathDocument(System.IO.Path.Combine(theCTNP.RootDirectory, this.categoryXml));
                    // Example: category id "12" gives //Category[@categoryID='12']/Caption,
                    // evaluated against the producer's categories.xml, which is reloaded on each
                    // call.
                    XPathNodeIterator theNodeList = theXPDoc.CreateNavigator().Select(this.strCategoryCaption.Replace("$" ,sCategoryID));
					if(theNodeList.Count > 0)
					{
						result = true;
					}
					else
					{
						result = false;
					}
				}
				catch(Exception theException)
				{
					// A missing or unreadable categories.xml counts as "not supported" rather than
					// failing the caller.
					Logging.Log(this,"SupportProducerCategory",theException.ToString(),LoggingType.Error);				
					result = false;
				}
			}
			return result;
		}

		/// <summary>
		/// Get list of producer
		/// </summary>
		/// <returns>list</returns>
		public System.Collections.ArrayList GetProducerAscending()
		{
			// Passes false, so every valid producer is listed regardless of the preferred list.
			return GetProducerAscending(false);
		}

		/// <summary>
		/// Get list of producer
		/// </summary>
		/// <param name="preferredOnly">show preferred producer only</param>
		/// <returns>list</returns>
		public System.Collections.ArrayList GetProducerAscending(bool preferredOnly)
		{
			// Builds one CatalogTreeNodeProducerInfo per valid producer subdirectory, optionally
			// limited to preferred producers, and returns them sorted.
			ArrayList theResultList = new ArrayList();

			if (this.dataBaseDirectoryOk)
			{
				try
				{
					if (System.IO.Directory.Exists(this.dataBaseDirectory))
					{
						// Only first-level subdirectories are examined; deeper folders are never
						// treated as producers.
						string[] firstLevelDirList = System.IO.Directory.GetDirectories(this.dataBaseDirectory);
						if(firstLevelDirList.Length != 0)
						{
							foreach (string rootDirPath in firstLevelDirList)
							{
								System.IO.DirectoryInfo tmpDirInfo = new System.IO.DirectoryInfo(rootDirPath);
                                if (tmpDirInfo.Exists)
                                {

                                    System.IO.FileInfo tmpCategoryFile = new System.IO.FileInfo(System.IO.Path.Combine(rootDirPath, this.categoryXml));
                                    System.IO.FileInfo tmpProductFile = new System.IO.FileInfo(System.IO.Path.Combine(rootDirPath, this.productXml));
                                    System.IO.FileInfo tmpInfo = new System.IO.FileInfo(System.IO.Path.Combine(rootDirPath, this.infoXml));
                                    System.IO.FileInfo tmpInfoFile = new System.IO.FileInfo(System.IO.Path.Combine(rootDirPath, this.infoXml));
                                    System.IO.DirectoryInfo tmpMediaDir = new System.IO.DirectoryInfo(System.IO.Path.Combine(rootDirPath, this.mediaDir));
                                    System.IO.FileInfo tmpLogoFile = new System.IO.FileInfo(System.IO.Path.Combine(System.IO.Path.Combine(rootDirPath, this.mediaDir), this.imageLogo));

                                    // A subdirectory counts as a producer only when the category
                                    // file, the product file and the media folder all exist.
                                    if (tmpCategoryFile.Exists && tmpProductFile.Exists && tmpMediaDir.Exists)
                                    {
                                        CatalogTreeNodeProducerInfo tmpNodeProd = new CatalogTreeNodeProducerInfo();
                                        // The display text is the bare directory name, while
                                        // RootDirectory keeps the full path that all later file
                                        // lookups combine with.
                                        tmpNodeProd.PreviewDescription = tmpDirInfo.Name;
                                        tmpNodeProd.RootDirectory = tmpDirInfo.FullName;

                                        // Both the info path and the logo path stay unset when
                                        // their files are absent.
                                        if (tmpInfo.Exists) tmpNodeProd.PathToHTMLInfo = tmpInfoFile.FullName;
                                        if (tmpLogoFile.Exists) tmpNodeProd.PreviewImagePath = tmpLogoFile.FullName;
                                        // The directory name is matched against
                                        // PreferredCompanies.xml. When that file is absent,
                                        // IsPreferredCompany accepts every producer.
                                        if (!preferredOnly || IsPreferredCompany(System.IO.Path.GetFileName(tmpNodeProd.RootDirectory)))
                                        {
                                            theResultList.Add(tmpNodeProd);
                                        }
                                    }
                                }
							}
						}
					}
				}
                
                catch (Exception theException)
				{
					Logging.Log(this,"GetProducerAscending",theException.ToString(),LoggingType.Error);
				}

				// Sorting runs after the try block, so a list cut short by an exception is still
				// sorted.
				theResultList.Sort(new CatalogTreeNodeSorter());
			}
			return theResultList;
		}

		/// <summary>
		/// Reads PreferredCompanies.xml from GlobalConfig.DatabasePath on every call, so a
		/// preferred-only scan rereads it once per valid producer. A name matches only if it equals
		/// a Name attribute exactly, including case.
		/// </summary>
		bool IsPreferredCompany(string name)
		{
			if(!System.IO.File.Exists(System.IO.Path.Combine(GlobalConfig.DatabasePath, "PreferredCompanies.xml")))
			{
				return true;
			}
            XPathDocument  theXpathDoc  = new XPathDocument(System.IO.Path.Combine(GlobalConfig.DatabasePath, "PreferredCompanies.xml"));
			XPathNavigator navigator	= theXpathDoc.CreateNavigator();

			navigator.MoveToChild("PreferredProducer","");
			navigator.MoveToFirstChild();
			// The first child is tested before the loop because MoveToNext moves away from it.
			if (navigator.GetAttribute("Name", "").Equals(name))
			{
				return true;
			}

			// Every sibling is visited, and any element whose Name attribute equals the directory
			// name counts as a match.
			while(navigator.MoveToNext())
			{
				if (navigator.GetAttribute("Name", "").Equals(name))
				{
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// Get list for producer
		/// </summary>
        /// <param name="theCTNP">CatalogTreeNodeProducerInfo</param>
		/// <param name="theFilter">Filter</param>
		/// <returns>list of products</returns>
        public ArrayList GetItemsForProducer(CatalogTreeNodeProducerInfo theCTNP, ProducerCatalogFilterProduct theFilter)
		{
			// Result list
			ArrayList	theProductItemList = new ArrayList();

			// Filter indicator
			bool	applyFilter = false;

			// A null producer yields an empty list.
			if (theCTNP != null)
			{
				// A non-null filter only enables filtering. Category filtering also needs a
				// non-empty ID, and the Textphrase check further down applies whatever the ID.
				if(theFilter != null)
				{
					applyFilter = true;
				}
				try
				{
                    XPathDocument theXPDoc = new XPathDocument(System.IO.Path.Combine(theCTNP.RootDirectory, this.productXml));
					// Only top-level catalog entries are listed; deeper levels are fetched later
					// through GetItemsForCategory and GetItemsForProduct.
					XPathNodeIterator  theMatches = theXPDoc.CreateNavigator().Select(this.catalogPathProductFilterTree);

					while (theMatches.MoveNext())
					{

						CatalogTreeNode	theCatalogTreeNode = null;

                        if (theMatches.Current.LocalName.Equals(this.strCategorySupplierAttribute))
						{
							//It's an category
							if(applyFilter && theFilter.ID.Length > 0)
							{
								// There is a filter which could be interesting 
								if(theFilter.Type == CatalogFilterEnum.Category)
								{
									// A plain substring test on the synonyms attribute. Unlike the
									// XPath templates, it does not append the semicolon.
									if(theMatches.Current.GetAttribute(this.strSynonymsAttribute,"").Contains(theFilter.ID))
									{
										//The category has a Vicabo flag
										theCatalogTreeNode = this.GetCategoryNode(theMatches, theCTNP.RootDirectory);
									}
									else
									{
										String	strXPathCheckProductVicabosinChildren =	this.strProductFilterPath;
										string	strCategoryCurrentKey = theMatches.Current.GetAttribute(this.strPiIDAttribute,"").ToString();
										
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("$",strCategoryCurrentKey);
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("§",theFilter.ID.ToString());
				
										// The path starts with "//", so the search runs from the
										// document root even though Select is called on the
										// current node. The id predicate is what ties the search
										// to this category.
										if(theMatches.Current.Select(strXPathCheckProductVicabosinChildren).Count > 0)
										{
											//The category has a Vicabo in his childnodes
											theCatalogTreeNode = this.GetCategoryNode(theMatches,theCTNP.RootDirectory);
										}
									}
								}									
							}
							else
							{
								// No filter => always show categories
								theCatalogTreeNode = this.GetCategoryNode(theMatches,theCTNP.RootDirectory);
							}
							
						}
                        else if (theMatches.Current.LocalName.Equals(this.strSupplierElement))
						{
							//It's an product
							if(applyFilter && theFilter.ID.Length > 0)
							{

								// There is a valid filter
								if(theFilter.Type == CatalogFilterEnum.Category)
								{
									if(theMatches.Current.GetAttribute(this.strSynonymsAttribute,"").Contains(theFilter.ID))
									{
										//The product has a Vicabo flag
										theCatalogTreeNode = this.GetProductNode(theMatches,theCTNP.RootDirectory);
									}
									else
									{
										// Same descendant check for assemblies: "$" becomes the
										// assembly id and "§" the filter id.
										String	strXPathCheckProductVicabosinChildren =	this.strAssemblyFilterPath;
										// This parameters are always the same for both cases (ID, Type)
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("$",theMatches.Current.GetAttribute(this.strPiIDAttribute,""));
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("§",theFilter.ID);

										if(theMatches.Current.Select(strXPathCheckProductVicabosinChildren).Count > 0)
										{
											//The product has a Vicabo flag in child nodes									
											theCatalogTreeNode = this.GetProductNode(theMatches, theCTNP.RootDirectory);
										}
									}
								}
							}
							else
							{
								// No filter => always show products
								theCatalogTreeNode = this.GetProductNode(theMatches, theCTNP.RootDirectory);
							}
						}

						//One of both type was ok
						if(theCatalogTreeNode != null)
						{
							// A Textphrase filter post-filters on the node's display name,
							// ignoring case. For example, "Valve" keeps "Ball valve". Any other
							// filter type, or no filter, keeps every node that got this far.
							if(theFilter != null && theFilter.Type == CatalogFilterEnum.Textphrase)
							{
								//Not synonym search, check title compare with indirect search

								if(theCatalogTreeNode.PreviewDescription.ToLower().Contains(theFilter.SearchString.ToLower()))
								{
									theProductItemList.Add(theCatalogTreeNode);
								}						
							}
							else
							{
								// Synonym => is always ok
								theProductItemList.Add(theCatalogTreeNode);
							}
						}
					}
					// Sorted with CatalogTreeNodeSorter before returning. The exception path below
					// returns the collected nodes unsorted.
					theProductItemList.Sort(new CatalogTreeNodeSorter());

					return theProductItemList;
				}
				catch (Exception theException)
				{
					Logging.Log(this,"GetItemsForProducer",theException.ToString(),LoggingType.Error);
                    return theProductItemList;
				}
			}
			else
			{
				// shouldn't happen!
				return theProductItemList;
			}

		}

		/// <summary>
		/// Get list for category
		/// </summary>
        /// <param name="theCTNP">CatalogTreeNodeCategory</param>
		/// <param name="theFilter">Filter</param>
		/// <returns>list of products</returns>
        public ArrayList GetItemsForCategory(CatalogTreeNodeCategory theCTNP, ProducerCatalogFilterProduct theFilter)
		{
			// Applies the same inclusion rules as GetItemsForProducer, but starts from the direct
			// children of the category whose id is the node's CategoryDBID.
			ArrayList	theProductItemList = new ArrayList();
			bool	applyFilter = false;

			if (theCTNP != null)
			{

				if(theFilter != null)
				{
					applyFilter = true;
				}
	
                
				try
				{				

                    String strCatalogXmlPath = System.IO.Path.Combine(theCTNP.RootDirectory, this.productXml);
					String strlocCategoryPath = this.strProductFilteredListPath.Replace("$", theCTNP.CategoryDBID);

					XPathDocument theXPDoc = new XPathDocument( strCatalogXmlPath );

					// Get all productItems for current category
					XPathNodeIterator theMatches = theXPDoc.CreateNavigator().Select(strlocCategoryPath);					
					
					while (theMatches.MoveNext())
					{
						CatalogTreeNode	theCatalogTreeNode = null;

                        // Nested categories follow the same synonym rules as top-level ones.
                        if (theMatches.Current.LocalName.Equals(this.strCategorySupplierAttribute))
						{
							//It's an category
							if(applyFilter && theFilter.ID.Length > 0)
							{

								// There is a filter which could be interesting 
								if(theFilter.Type == CatalogFilterEnum.Category)
								{
									// This is the same substring test on synonyms as in
									// GetItemsForProducer.
									if(theMatches.Current.GetAttribute(this.strSynonymsAttribute,"").Contains(theFilter.ID))
									{
										theCatalogTreeNode = this.GetCategoryNode(theMatches,theCTNP.RootDirectory);
									}
									else
									{
								
										String	strXPathCheckProductVicabosinChildren =	this.strProductFilterPath;
										// This parameters are always the same for both cases (ID, Type)
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("$",theMatches.Current.GetAttribute(this.strPiIDAttribute,""));
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("§",theFilter.ID);

										// This is the same document-wide search limited by the id
										// predicate, as in GetItemsForProducer.
										if(theMatches.Current.Select(strXPathCheckProductVicabosinChildren).Count > 0)
										{
											//The category has a Vicabo flag in child nodes				
											theCatalogTreeNode = this.GetCategoryNode(theMatches,theCTNP.RootDirectory);
										}
									}
								}								
							}
							else
							{
								// No filter => always show categories
								theCatalogTreeNode = this.GetCategoryNode(theMatches,theCTNP.RootDirectory);
							}
						}
                        else if (theMatches.Current.LocalName.Equals(this.strSupplierElement))
						{
							//It's an product
							if(applyFilter && theFilter.ID.Length > 0)
							{

								// There is a valid filter
								if(theFilter.Type == CatalogFilterEnum.Category)
								{
									if(theMatches.Current.GetAttribute(this.strSynonymsAttribute,"").Contains(theFilter.ID))
									{
										//The Product has a Vicabo flag
										theCatalogTreeNode = this.GetProductNode(theMatches,theCTNP.RootDirectory);
									}
									else
									{
										
										String	strXPathCheckProductVicabosinChildren =	this.strAssemblyFilterPath;

										// This parameters are always the same for both cases (ID, Type)
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("$",theMatches.Current.GetAttribute(this.strPiIDAttribute,""));
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("§",theFilter.ID);
				
										if(theMatches.Current.Select(strXPathCheckProductVicabosinChildren).Count > 0)
										{
											//The category has a Vicabo flag in child nodes			
											theCatalogTreeNode = this.GetProductNode(theMatches, theCTNP.RootDirectory);
										}
									}
								}
								
							}
							else
							{
								// No filter => always show products
								theCatalogTreeNode = this.GetProductNode(theMatches, theCTNP.RootDirectory);
							}

						}

						//One of both type was ok
						if(theCatalogTreeNode != null)
						{
							// The name post-filter for Textphrase runs after the type-specific
							// checks, so a node must pass both.
							if(theFilter != null && theFilter.Type == CatalogFilterEnum.Textphrase)
							{
								//Not synonym search, check title compare with indirect search

								if(theCatalogTreeNode.PreviewDescription.ToLower().Contains(theFilter.SearchString.ToLower()))
								{
									theProductItemList.Add(theCatalogTreeNode);
								}						
							}
							else
							{
								// Synonym => is always ok
								theProductItemList.Add(theCatalogTreeNode);
							}
						}
					}
					// Sorted only on success. The catch block returns whatever was collected.
					theProductItemList.Sort(new CatalogTreeNodeSorter());
					return theProductItemList;
				}
				catch (Exception  theException)
				{
					Logging.Log(this,"GetItemsForCategory",theException.ToString(),LoggingType.Error);
                    return theProductItemList;
				}
			}
			else
			{
				// shouldn't happen!
				return theProductItemList;
			}

		}

		/// <summary>
		/// Get list for product
		/// </summary>
        /// <param name="theCTNP">CatalogTreeNodeProduct</param>
		/// <param name="theFilter">Filter</param>
		/// <returns>list of drawing</returns>
        public ArrayList GetItemsForProduct(CatalogTreeNodeProduct theCTNP, ProducerCatalogFilterProduct theFilter)
		{
			// Lists the direct children of the assembly whose id is AssemblyDBID. Unlike the other
			// two item methods, it has no Textphrase name check, so a Textphrase filter with an
			// empty ID returns every child.
			ArrayList	theAssemblyItemList = new ArrayList();
			bool	applyFilter = false;

			if (theCTNP != null)
			{
				if(theFilter != null)
				{
					applyFilter = true;
				}
	
				try
				{				
                    String strCatalogXmlPath = System.IO.Path.Combine(theCTNP.RootDirectory, this.productXml);
					String strlocCategoryPath = this.strAssemblyFilteredListPath.Replace("$", theCTNP.AssemblyDBID);
					// Get all items for current assembly
					XPathDocument theXPDoc = new XPathDocument( strCatalogXmlPath );
					XPathNodeIterator theMatches = theXPDoc.CreateNavigator().Select(strlocCategoryPath);					
					
					while (theMatches.MoveNext())
					{
						CatalogTreeNode	theCatalogTreeNode = null;

                        if (theMatches.Current.LocalName.Equals(this.strCategorySupplierAttribute))
						{
							//It's an category
							if(applyFilter && theFilter.ID.Length > 0)
							{

								// There is a filter which could be interesting 
								if(theFilter.Type == CatalogFilterEnum.Category)
								{
									if(theMatches.Current.GetAttribute(this.strSynonymsAttribute,"").Contains(theFilter.ID))
									{
										theCatalogTreeNode = this.GetCategoryNode(theMatches,theCTNP.RootDirectory);
									}
									else
									{
								
										String	strXPathCheckProductVicabosinChildren =	this.strProductFilterPath;
										// This parameters are always the same for both cases (ID, Type)
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("$",theMatches.Current.GetAttribute(this.strPiIDAttribute,""));
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("§",theFilter.ID);
				
										if(theMatches.Current.Select(strXPathCheckProductVicabosinChildren).Count > 0)
										{
											//The category has a Vicabo flag in child nodes				
											theCatalogTreeNode = this.GetCategoryNode(theMatches,theCTNP.RootDirectory);
										}
									}
								}
							}
							else
							{
								// No filter => always show categories
								theCatalogTreeNode = this.GetCategoryNode(theMatches,theCTNP.RootDirectory);
							}
						}
                        else if (theMatches.Current.LocalName.Equals(this.strSupplierElement))
						{
							//It's an product
							if(applyFilter && theFilter.ID.Length > 0)
							{

								// There is a valid filter
								if(theFilter.Type == CatalogFilterEnum.Category)
								{
									if(theMatches.Current.GetAttribute(this.strSynonymsAttribute,"").Contains(theFilter.ID))
									{
										//The category has a Vicabo flag
										theCatalogTreeNode = this.GetProductNode(theMatches,theCTNP.RootDirectory);
									}
									else
									{
										
										String	strXPathCheckProductVicabosinChildren =	this.strAssemblyFilterPath;

										// This parameters are always the same for both cases (ID, Type)
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("$",theMatches.Current.GetAttribute(this.strPiIDAttribute,""));
										strXPathCheckProductVicabosinChildren = strXPathCheckProductVicabosinChildren.Replace("§",theFilter.ID);
				
										if(theMatches.Current.Select(strXPathCheckProductVicabosinChildren).Count > 0)
										{
											//The category has a Vicabo flag in child nodes			
											theCatalogTreeNode = this.GetProductNode(theMatches, theCTNP.RootDirectory);
										}
									}
								}
							}
							else
							{
								// No filter => always show products
								theCatalogTreeNode = this.GetProductNode(theMatches, theCTNP.RootDirectory);
							}

						}

						//One of both type was ok
						if(theCatalogTreeNode != null)
						{
							// Every node that passed the type checks is added without further
							// filtering.
							theAssemblyItemList.Add(theCatalogTreeNode);
						
						}
					}
					theAssemblyItemList.Sort(new CatalogTreeNodeSorter());
					return theAssemblyItemList;
				}
				catch (Exception  theException)
				{

					Logging.Log(this,"GetItemsForProduct",theException.ToString(),LoggingType.Error);
					// Errors are logged, and the nodes gathered before the failure are returned
					// unsorted.
					return theAssemblyItemList;
				}
			}
			else
			{
				// shouldn't happen!
				return theAssemblyItemList;
			}

		}
		
		/// <summary>
		/// Get hit list for search
		/// </summary>
		/// <param name="theFilter">Filter</param>
		/// <returns>list of producer</returns>
		public System.Collections.ArrayList GetHitlistforProducerSearch(ProducerCatalogFilterProduct theFilter)
		{
			// Rescans the database directory on every call. The filter must not be null, because
			// its SearchString is read for each producer.
			System.Collections.ArrayList theProducerList = this.GetProducerAscending();
			System.Collections.ArrayList theResultList = new System.Collections.ArrayList();

			foreach(CatalogTreeNodeProducerInfo tmpNode in theProducerList)
			{
				// A case-sensitive substring match on the directory name. An empty search string
				// matches every producer.
				if (tmpNode.PreviewDescription.Contains(theFilter.SearchString))
				{
					theResultList.Add(tmpNode);
				}
			}
			return theResultList;
		}

		/// <summary>
		/// Save producer data
		/// </summary>
		/// <param name="producer">producer node</param>
		public void SaveProducerData(CatalogTreeNodeProducer producer)
		{
			// Writes a ProducerData document containing an AddressData element, an optional
			// SmallIcon element and an optional Logo element.
			System.Xml.XmlDocument doc				= new System.Xml.XmlDocument();
			System.Xml.XmlElement rootRootNode		= doc.CreateElement("ProducerData");
			doc.AppendChild(rootRootNode);

			System.Xml.XmlElement rootNode = doc.CreateElement("AddressData");
			// The XML declaration is inserted before the root element so that it is the first line
			// of the saved file.
			System.Xml.XmlDeclaration xmldecl = doc.CreateXmlDeclaration("1.0", null, null);
			doc.InsertBefore(xmldecl, rootRootNode);
			rootNode.SetAttribute("Name",producer.Name);
			rootNode.SetAttribute("Address1",producer.Address1);
			rootNode.SetAttribute("Address2",producer.Address2);
			rootNode.SetAttribute("Address2",producer.Address2);
			rootNode.SetAttribute("PostalCode",producer.PostalCode);
			rootNode.SetAttribute("Town",producer.Town);
			rootNode.SetAttribute("Country",producer.Country);
			rootNode.SetAttribute("Url",producer.Url);
			rootNode.SetAttribute("Phone",producer.Phone);
			rootNode.SetAttribute("MailAddress",producer.MailAddress);
			rootNode.SetAttribute("Fax",producer.Fax);
			rootRootNode.AppendChild(rootNode);

			
			// GetProducerData reads these elements by position, so the order AddressData, then
			// SmallIcon, then Logo has to be kept.
			System.IO.MemoryStream ms = new System.IO.MemoryStream();
			if (producer.SmallIcon != null)
			{
				// The small icon is stored as PNG bytes, base64-encoded into the Picture
				// attribute.
				producer.SmallIcon.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
				string strImage = System.Convert.ToBase64String(ms.ToArray());

				rootNode = doc.CreateElement("SmallIcon");
				rootNode.SetAttribute("Picture",strImage);
				rootRootNode.AppendChild(rootNode);
				ms.Close();
			}

			if (producer.Logo != null)
			{	
				ms = new System.IO.MemoryStream();
				producer.Logo.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
				string strImage = System.Convert.ToBase64String(ms.ToArray());
				rootNode = doc.CreateElement("Logo");

				System.Xml.XmlNode	childNode	= doc.CreateElement("value");
				// The logo is stored as base64 PNG text in a child "value" element, not in an
				// attribute. GetProducerData reads it from there.
				childNode.InnerText = strImage;
				rootNode.AppendChild(childNode);

				rootNode.SetAttribute("PictureName","Logo");
				rootNode.SetAttribute("type",	producer.Logo.GetType().ToString());
				rootRootNode.AppendChild(rootNode);
				ms.Close();
			}
			// Example: RootDirectory "C:\db\ProducerA" saves to "C:\db\ProducerA\ProducerA.xml".
			// GetProducerData reads the same name.
			string strFileName = System.IO.Path.GetFileName(producer.RootDirectory) + ".xml";
            doc.Save(System.IO.Path.Combine(producer.RootDirectory, strFileName));
		}

		/// <summary>
		/// Get producer data
		/// </summary>
		/// <param name="directory">producer directory</param>
		/// <returns>producer node</returns>
        public static CatalogTreeNodeProducer GetProducerData(string directory)
		{
			// Always returns a producer object. Its fields are filled only when the directory's
			// own "<dirname>.xml" file exists.
			CatalogTreeNodeProducer producer = new CatalogTreeNodeProducer();

            producer.PreviewDescription = ResourceHelper.GetString("strInformation");
            producer.RootDirectory = directory;
            string fileName = System.IO.Path.Combine(directory, System.IO.Path.GetFileName(directory) + ".xml");
			if (System.IO.File.Exists(fileName))
			{
                XPathDocument theXPathDoc = new XPathDocument(System.IO.Path.Combine(directory, fileName));
				XPathNavigator navigator = theXPathDoc.CreateNavigator();
				// The first move reaches the ProducerData root element and the second reaches
				// AddressData, whose attributes follow.
				navigator.MoveToFirstChild();
				navigator.MoveToFirstChild();

				producer.Name = navigator.GetAttribute("Name","");
				producer.Address1 = navigator.GetAttribute("Address1","");
				producer.Address2 = navigator.GetAttribute("Address2","");
				producer.PostalCode = navigator.GetAttribute("PostalCode","");
				producer.Town = navigator.GetAttribute("Town","");
				producer.Country = navigator.GetAttribute("Country","");
				producer.Url = navigator.GetAttribute("Url","");
				producer.Phone = navigator.GetAttribute("Phone","");
				producer.MailAddress = navigator.GetAttribute("MailAddress","");
				producer.Fax = navigator.GetAttribute("Fax","");

				System.IO.MemoryStream s = null;
				// Moves to the SmallIcon element and loads its Picture into LargeIcon. If there is
				// no next sibling, the navigator stays on AddressData, whose missing Picture reads
				// as an empty string.
				navigator.MoveToNext();

				{
					string imageString = navigator.GetAttribute("Picture","");
					try
					{
						s = new System.IO.MemoryStream(System.Convert.FromBase64String(imageString));
						// An empty string decodes to zero bytes, so this guard skips creating an
						// image when no picture was stored.
						if (s.Length > 0) producer.LargeIcon = System.Drawing.Image.FromStream(s);
					}
					catch (Exception ex) { Logging.Log("ProducerCatalogHandler", "GetProducerData", ex, LoggingType.Error); }
					finally
					{ 
						if (s != null) s.Close();
					}
				}				

				// Steps to the next element and then to its first child, which SaveProducerData
				// fills with the logo's base64 text.
				navigator.MoveToNext();
				navigator.MoveToFirstChild();
				string imageString2 = navigator.Value;
				{
					try
					{
						s = new System.IO.MemoryStream(System.Convert.FromBase64String(imageString2));
						if (s.Length > 0) producer.Logo = System.Drawing.Image.FromStream(s);
					}
					catch (Exception ex) { Logging.Log("ProducerCatalogHandler", "GetProducerData", ex, LoggingType.Error); }
					finally
					{ 
						if (s != null) s.Close();
					}
				}				
			}
			return producer;
		}

		/// <summary>
		/// Get image data
		/// </summary>
		/// <param name="directory">image directory</param>
		/// <returns>image data</returns>
        public static CatalogTreeNodeImage GetImageData(string directory)
		{
            // Returns an empty CatalogTreeNodeImage when the directory has no Images.xml.
            CatalogTreeNodeImage image = new CatalogTreeNodeImage();

			string kameleonFileName = System.IO.Path.Combine(directory, "Images.xml");
			if (System.IO.File.Exists(kameleonFileName))
			{
				string cultureName = System.Windows.Forms.Application.CurrentCulture.Name;

                XPathDocument theXPathDoc = new XPathDocument(System.IO.Path.Combine(directory, kameleonFileName));
				XPathNavigator navigator = theXPathDoc.CreateNavigator();
				// Looks for a ProductData child named after the UI culture, such as "de-DE". If
				// none exists, it falls back to the "en-GB" element.
				XPathNodeIterator iterator = navigator.Select("ProductData/" + cultureName);

				if(iterator.Count == 0)
				{
					iterator = navigator.Select("ProductData/" + "en-GB");
				}
				iterator.MoveNext();

				// Missing attributes read as empty strings, so absent fields end up empty rather
				// than null.
				image.Company = iterator.Current.GetAttribute("CompanyName","");
				image.CompanyLink = iterator.Current.GetAttribute("Url","");
				image.ProductLink = iterator.Current.GetAttribute("ProductUrl","");
				image.Product = iterator.Current.GetAttribute("ProductName","");
			}	
			return image;
		}

		#endregion Public methods
		#region Helper methods

		/// <summary>
		/// fill a category node with data
		/// </summary>
		/// <param name="item">xml item</param>
		/// <param name="directoryName">directory name of the item</param>
		/// <returns>Category with filled data</returns>
        private CatalogTreeNodeCategory GetCategoryNode(XPathNodeIterator item, string directoryName)
		{
			// A null iterator yields null. Otherwise, the iterator's current element supplies the
			// name and id, and RootDirectory stays the producer directory so later queries can
			// reload the product file.
			if(item != null)
			{
				CatalogTreeNodeCategory theCategoryNode = new CatalogTreeNodeCategory();

				theCategoryNode.NodeType			= CatalogTreeNodeType.CATEGORY_LIST;
                theCategoryNode.PreviewDescription = item.Current.GetAttribute(this.strNameAttribute,"");
				theCategoryNode.RootDirectory		= directoryName;
                theCategoryNode.CategoryDBID = item.Current.GetAttribute(this.strPiIDAttribute, "");
				theCategoryNode.CategoryType		= CatalogTreeNodeCategoryType.CATEGORY_LIST;

				return theCategoryNode;
			}
			return null;
		}

		/// <summary>
		/// fill a product node with data
		/// </summary>
		/// <param name="item">xml item</param>
		/// <param name="directoryName">directory name of the item</param>
		/// <returns>Product with filled data</returns>
        private CatalogTreeNodeProduct GetProductNode(XPathNodeIterator item, string directoryName)
		{
			// Builds an assembly node from the iterator's current element, then adds its PDF data
			// and the producer's name and URL.
			if (item != null)
			{
				CatalogTreeNodeProduct theAssemblyNode = new CatalogTreeNodeProduct();

				theAssemblyNode.NodeType                = CatalogTreeNodeType.ASSEMBLY_LIST;
                theAssemblyNode.PreviewDescription      = item.Current.GetAttribute(this.strNameAttribute, "");
				theAssemblyNode.RootDirectory			= directoryName;
                theAssemblyNode.AssemblyDBID			= item.Current.GetAttribute(this.strPiIDAttribute, "");
                // Example: drawing3d "drawings/a.dwg" under directory "C:\db\P" becomes
                // "C:\db\P\drawings\a.dwg".
                theAssemblyNode.AssemblyDrawingPath     = System.IO.Path.Combine(directoryName, item.Current.GetAttribute(this.strAssemblyDrawingLocation, "").Replace("/", "\\"));

                // The clone lets the child navigation below move without repositioning the
                // iterator's own current node.
                XPathNavigator tmpNavigator = item.Current.Clone();

				// Looks for PRODUCT_INFO, then MEDIA, and reads the file named by src when that
				// file exists and has a pdf extension.
				while (tmpNavigator.MoveToChild("PRODUCT_INFO", ""))
				{
					if (tmpNavigator.MoveToChild("MEDIA", ""))
					{
						string pflastPath = System.IO.Path.Combine(directoryName, tmpNavigator.GetAttribute("src", ""));
						// Example: src "media/sheet.pdf" becomes "<dir>\media\sheet.pdf".
						pflastPath = pflastPath.Replace("media/", "media\\");
						// GetExtension returns ".pdf", and EndsWith("pdf") is case-sensitive, so
						// ".PDF" is not read.
						if (System.IO.File.Exists(pflastPath) && System.IO.Path.GetExtension(pflastPath).EndsWith("pdf"))
						{
							System.IO.FileInfo checkFile = new System.IO.FileInfo(pflastPath);
                            System.IO.Stream fileStream = checkFile.OpenRead();
							System.IO.BinaryReader br = new System.IO.BinaryReader(fileStream);
							// The buffer is sized to the full file length and filled with a single
							// Read call.
							theAssemblyNode.PdfData = new byte[fileStream.Length];
							br.Read(theAssemblyNode.PdfData, 0, (int)fileStream.Length);
							fileStream.Close();
						}
					}
					item.Current.MoveToNext();
				}

                // The producer's own data file is reloaded from disk for every product node built.
                // Company and both link fields come from its Name and Url.
                CatalogTreeNodeProducer	tmpProducer = GetProducerData(directoryName);

				if(tmpProducer != null)
				{
					theAssemblyNode.Company = tmpProducer.Name;
                    theAssemblyNode.CompanyLink = tmpProducer.Url;
					theAssemblyNode.CompanyLinkText = tmpProducer.Url;
				}

				return theAssemblyNode;
			}

			return null;
		}

		/// <summary>
		/// Overwrites PreferredCompanies.xml in GlobalConfig.DatabasePath with one Company element
		/// per producer info. The stored name is the directory name, and list entries of other
		/// types are skipped.
		/// </summary>
		internal static void SetPreferredCompanies(System.Collections.ArrayList producerList)
        {
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            System.Xml.XmlElement rootRootNode = doc.CreateElement("PreferredProducer");
            doc.AppendChild(rootRootNode);
            System.Xml.XmlDeclaration xmldecl = doc.CreateXmlDeclaration("1.0", null, null);
            doc.InsertBefore(xmldecl, rootRootNode);

            // An empty list still writes a file with no Company elements. After that,
            // IsPreferredCompany rejects every producer, whereas a missing file accepts all of
            // them.
            for (int i = 0; i < producerList.Count; i++)
            {
                CatalogTreeNodeProducerInfo tmpNode = producerList[i] as CatalogTreeNodeProducerInfo;
                if (tmpNode != null)
                {
                    string tmpStr = System.IO.Path.GetFileName(tmpNode.RootDirectory);
                    System.Xml.XmlElement rootNode = doc.CreateElement("Company");
                    rootNode.SetAttribute("Name", tmpStr);
                    rootRootNode.AppendChild(rootNode);
                }
            }

            string configFile = System.IO.Path.Combine(GlobalConfig.DatabasePath, "PreferredCompanies.xml");
            doc.Save(configFile);
		}

		/// <summary>
		/// get list of preferred producer
		/// </summary>
		/// <returns>list</returns>
		public ArrayList GetPreferredCompanies()
		{
			// Returns the non-empty Name attributes in file order. A missing file yields an empty
			// list here, even though IsPreferredCompany treats a missing file as "all preferred".
			ArrayList arrayList = new ArrayList();

			if(!System.IO.File.Exists(System.IO.Path.Combine(GlobalConfig.DatabasePath, "PreferredCompanies.xml")))
			{
				return new ArrayList();
			}
            XPathDocument  theXpathDoc  = new XPathDocument(System.IO.Path.Combine(GlobalConfig.DatabasePath, "PreferredCompanies.xml"));
			XPathNavigator navigator	= theXpathDoc.CreateNavigator();

			navigator.MoveToChild("PreferredProducer","");
			navigator.MoveToFirstChild();
			if (navigator.GetAttribute("Name", "") != string.Empty)
			{
				arrayList.Add(navigator.GetAttribute("Name", ""));
			}

			while(navigator.MoveToNext())
			{
				if (navigator.GetAttribute("Name", "") != string.Empty)
				{
					arrayList.Add(navigator.GetAttribute("Name", ""));
				}
			}

			return arrayList;
		}

		/// <summary>
		/// get producer filtered
		/// </summary>
		/// <param name="filter">filter</param>
		/// <returns>list</returns>
		public ArrayList GetProducerFiltered(ProducerCatalogFilterProducer filter)
		{
			// Keeps the producers whose lowercased directory name contains the search string and
			// whose postal code passes the optional lower and upper bounds.
			System.Collections.ArrayList theProducerList = this.GetProducerAscending();
			System.Collections.ArrayList theResultList = new System.Collections.ArrayList();

			foreach(CatalogTreeNodeProducerInfo tmpNode in theProducerList)
			{
				bool	add = true;
                // For a directory name without a dot, this is the same "<dirname>.xml" file that
                // SaveProducerData writes. Producers without the file are dropped.
                string tmpFileName = System.IO.Path.Combine(tmpNode.RootDirectory, System.IO.Path.ChangeExtension(System.IO.Path.GetFileName(tmpNode.RootDirectory), ".xml"));

                CatalogTreeNodeProducer producer = new CatalogTreeNodeProducer();

                producer.PreviewDescription = ResourceHelper.GetString("strInformation");
                producer.RootDirectory	= tmpNode.RootDirectory;

				if (System.IO.File.Exists(tmpFileName))
				{

                    XPathDocument theXPathDoc = new XPathDocument(tmpFileName);
					XPathNavigator navigator = theXPathDoc.CreateNavigator();
					navigator.MoveToFirstChild();
					navigator.MoveToFirstChild();

					// The search string is not lowercased here, so it matches only when given in
					// lower case or when it contains no letters.
					if(tmpNode.PreviewDescription.ToLower().Contains(filter.SearchString))
					{
						producer.PostalCode = navigator.GetAttribute("PostalCode","");
						// Compares the postal code with the lower bound character by character.
						// The first greater character keeps the producer, the first smaller one
						// rejects it, and positions beyond the bound's length are ignored.
						// Example: bound "40" keeps "41234" and rejects "39000".
						if((filter.Type & ProducerFilterType.LowerPostalCode) == ProducerFilterType.LowerPostalCode)
						{
							for(int i = 0; i < producer.PostalCode.Length; i++)
							{
								if(filter.LowerPostalCode.Length > i)
								{
									if(filter.LowerPostalCode[i] < producer.PostalCode[i])
									{
										break;
									}
									else if(filter.LowerPostalCode[i] > producer.PostalCode[i])
									{
										add = false;
										break;
									}
								}
							}
						}
						// This is the mirror check against the upper bound. Example: bound "50"
						// keeps "50999", because the characters after the bound's length are not
						// compared, and rejects "51000".
						if((filter.Type & ProducerFilterType.UpperPostalCode) == ProducerFilterType.UpperPostalCode)
						{
							for(int i = 0; i < producer.PostalCode.Length; i++)
							{
								if(filter.UpperPostalCode.Length > i)
								{
									if(filter.UpperPostalCode[i] > producer.PostalCode[i])
									{
										break;
									}
									else if(filter.UpperPostalCode[i] < producer.PostalCode[i])
									{
										add = false;
										break;
									}
								}
							}
						}
						// The original producer info is added, not the temporary producer object
						// built above.
						if (add) theResultList.Add(tmpNode);
					}
				}
			}
			return theResultList;
		}

		#endregion Helper methods

	}
}
