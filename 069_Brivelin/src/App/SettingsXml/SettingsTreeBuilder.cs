/*
 * Builds a settings XmlDocument entirely inside the constructor: an XML declaration, one root
 * element, and twenty-four group elements appended to that root in the fixed order AddGroup1 to
 * AddGroup24. Each group method creates a group element with two attributes, then passes it to
 * AddElementFromMarkup once per markup string fetched from Localization.L by numeric key; that
 * method scans one tag by hand and attaches a child built from the tag name and its name=value
 * pairs. Every method shares the document and rootElement fields, so both are set before any group
 * runs. FindNode then queries the finished tree by XPath, and Document exposes it.
 */
using System;
using System.Xml;
using System.Diagnostics;
using Brivelin.PrilaZo;
using Brivelin.AECPlus;
using Brivelin.BridaRen;

namespace App.SettingsXml
{
	/// <summary>
	/// The whole tree is built once, during construction, and no method adds groups afterward. The
	/// tree seen through Document or FindNode is therefore complete as soon as the object exists,
	/// and it changes only if a caller edits the returned nodes directly.
	/// </summary>
	internal class SettingsTreeBuilder
	{

		/// <summary>
		/// Owner of every node in the tree. XmlDocument only accepts children created by the same
		/// document, so every element and attribute, including those made in AddElementFromMarkup
		/// and AddAttribute, is created through this field.
		/// </summary>
		private System.Xml.XmlDocument document;

		/// <summary>
		/// The single document element. Each AddGroup method appends its finished group here, so
		/// the order of groups under it follows the order of calls in the constructor.
		/// </summary>
		private System.Xml.XmlNode rootElement;

		private double[] values;

		private System.Globalization.NumberFormatInfo numberFormat;

		/// <summary>
		/// Read once, at the start of the constructor, to decide whether numberFormat gets its own
		/// decimal separator.
		/// </summary>
		private bool useCustomDecimalSeparator;

		/// <summary>
		/// Builds the tree in a fixed sequence: declaration, root element, then the twenty-four
		/// groups, which together request up to 836 child elements. An exception from AddAttribute
		/// or ResourceHelper.GetString inside a group method is not caught on this path, so it
		/// aborts construction. A failure while parsing one markup string is caught inside
		/// AddElementFromMarkup and only drops that one child.
		/// </summary>
		public SettingsTreeBuilder()
		{
			if (this.useCustomDecimalSeparator)
			{
				// Replaces the null provider with one whose decimal separator comes from key 1661,
				// so ParseDouble reads numbers in that fixed style instead of the machine culture.
				// Only the decimal separator is set. The other properties keep the
				// culture-independent defaults of a new NumberFormatInfo.
				this.numberFormat = new System.Globalization.NumberFormatInfo();
				this.numberFormat.NumberDecimalSeparator = Localization.L(1661);
			}
			// A fresh, empty document. Nothing is loaded from disk, so its content is only what
			// the following calls add.
			this.document = new System.Xml.XmlDocument();
			// The version and encoding come from keys 188045 and 188052. Passing null as the
			// standalone argument leaves that attribute out of the declaration.
			// CreateXmlDeclaration checks its arguments, so unsuitable strings behind these keys
			// make construction fail here, before any group exists.
			System.Xml.XmlNode xmlNode = this.document.CreateXmlDeclaration(Localization.L(188045), Localization.L(188052), null);
			// The declaration must be the document's first child, so it is appended before the
			// root element. XmlDocument would reject it if it came after the root.
			System.Xml.XmlNode newChild = this.document.AppendChild(xmlNode);
			// The root's name comes from key 188063. The element belongs to the document as soon
			// as it is created, but it only enters the tree on the next call.
			this.rootElement = this.document.CreateElement(Localization.L(188063));
			// XmlDocument allows only one element at top level, so every group goes under
			// rootElement rather than onto the document itself.
			this.document.AppendChild(this.rootElement);
			// Groups are added one after another. Each appends itself to rootElement only after
			// its own attributes and children are in place, so the sequence of these calls is the
			// sequence of groups under the root.
			this.AddGroup1();
			this.AddGroup2();
			this.AddGroup3();
			this.AddGroup4();
			this.AddGroup5();
			this.AddGroup6();
			this.AddGroup7();
			this.AddGroup8();
			this.AddGroup9();
			this.AddGroup10();
			this.AddGroup11();
			this.AddGroup12();
			this.AddGroup13();
			this.AddGroup14();
			this.AddGroup15();
			this.AddGroup16();
			this.AddGroup17();
			this.AddGroup18();
			this.AddGroup19();
			this.AddGroup20();
			this.AddGroup21();
			this.AddGroup22();
			this.AddGroup23();
			this.AddGroup24();
		}

		private double ParseDouble(string value)
		{
			double result;
			try
			{
				// When numberFormat is null the current culture decides which separators are
				// accepted, so the same text can give different numbers on machines with different
				// cultures.
				result = System.Convert.ToDouble(value, this.numberFormat);
			}
			catch
			{
				// The catch has no type filter, so every exception from the conversion, not only a
				// format error, maps to this value.
				result = 1E+99;
			}
			return result;
		}

		/// <summary>
		/// Turns one tag-shaped string into at most one child of parent, using a hand-written scan
		/// instead of an XML parser. Text before the first '&lt;' is ignored, and the tag name runs
		/// until a space, a '/' or the end of the string. The rest is split into tokens at spaces,
		/// '/' and '&gt;', and tokens of the form name=value become attributes. If no such pair
		/// exists, nothing is added. Example: "&lt;opt a=1 b=2/&gt;" gives an element opt with
		/// a="1" and b="2".
		/// </summary>
		private void AddElementFromMarkup(System.Xml.XmlNode parent, string markup)
		{
			try
			{
				// The parsed pairs are collected here first, so nothing touches the document until
				// the whole string has been scanned.
				NcAttributeCollection ncAttributeCollection = new NcAttributeCollection();
				// Only the first '<' starts the tag. A second tag later in the same string is not
				// split off: its '<' and name join a token without '=' and are dropped, while its
				// name=value pairs land on the first element.
				int num = markup.IndexOf('<');
				// A string with no '<' is not tag-shaped, so the method adds nothing and raises
				// nothing.
				if (num < 0)
				{
					return;
				}
				string text = "";
				// Scanning starts just past '<' and copies characters until a space, a '/' or the
				// end of the string. For "<opt a=1/>" it stops at index 4 with the name "opt".
				int num2 = num + 1;
				while (num2 < markup.Length && markup[num2] != ' ' && markup[num2] != '/')
				{
					text += markup[num2].ToString();
					num2++;
				}
				// An empty name, as in "< a=1" or "</x", ends the method with nothing added.
				if (text.Length < 1)
				{
					return;
				}
				// Moves num to the character right after the name. For "<opt a=1/>" this is 0 + 3
				// + 1 = 4, the space before the first pair. The arithmetic holds because the name
				// loop began at num + 1.
				num += text.Length + 1;
				// Tokens are gathered here before any of them is checked; text2 is the token
				// currently being built.
				System.Collections.Specialized.StringCollection stringCollection = new System.Collections.Specialized.StringCollection();
				string text2 = "";
				int num3 = num;
				// Spaces, '/' and '>' all end the current token, and an empty token is never
				// stored, so runs of separators such as " /" cost nothing. Quotes and '=' are
				// ordinary characters, so a quoted value keeps its quote marks, and a space inside
				// quotes splits that value into two tokens.
				while (num3 < markup.Length)
				{
					char c = markup[num3];
					if (c != ' ')
					{
						if (c != '/')
						{
							if (c != '>')
							{
								// Any other character, including '=', quotes and a later '<',
								// extends the current token.
								text2 += c.ToString();
							}
							else
							{
								// '>' closes the token just as a space does. The scan does not
								// stop there, so characters after '>' are still read into tokens.
								if (text2.Length > 0)
								{
									stringCollection.Add(text2);
								}
								text2 = "";
							}
						}
						else
						{
							// '/' also closes the token, which is why "<opt a=1/>" and "<opt a=1
							// />" yield the same single pair.
							if (text2.Length > 0)
							{
								stringCollection.Add(text2);
							}
							text2 = "";
						}
					}
					else
					{
						if (text2.Length > 0)
						{
							stringCollection.Add(text2);
						}
						text2 = "";
					}
					num3++;
				}
				// A token still open when the string ends is never stored, so a pair must be
				// followed by a space, '/' or '>'. "<opt a=1" adds nothing, while "<opt a=1>" adds
				// the element. Each stored token is split at its last '=', so "a=b=c" gives the
				// name "a=b" and the value "c".
				foreach (string d in stringCollection)
				{
					num = d.LastIndexOf('=');
					// Requiring an index of at least 1 rejects tokens that start with '=', such as
					// "=5", which would have an empty name. It also rejects -1, meaning no '=',
					// which drops stray words and second tag names.
					if (num >= 1)
					{
						// A token ending in '=', such as "a=", has no value. It is skipped rather
						// than turned into an empty attribute.
						if (num + 1 < d.Length)
						{
							// The name is everything before the last '=' and the value is
							// everything after it, quote marks included. The third constructor
							// argument is always false here.
							NcAttribute value = new NcAttribute(d.Substring(0, num), d.Substring(num + 1), false);
							ncAttributeCollection.Add(value);
						}
					}
				}
				// A tag with a name but no valid pair, such as "<opt/>", adds no child, so this
				// path never produces an element without attributes.
				if (ncAttributeCollection.Count >= 1)
				{
					// Created on the shared document so it can be appended to parent, which
					// belongs to that same document.
					System.Xml.XmlNode xmlNode = this.document.CreateElement(text);
					foreach (NcAttribute ncAttribute in ncAttributeCollection)
					{
						// If two pairs share a name, appending the second replaces the first in
						// the attribute collection, so the last one wins.
						System.Xml.XmlAttribute xmlAttribute = this.document.CreateAttribute(ncAttribute.mName);
						xmlAttribute.Value = ncAttribute.mVal;
						xmlNode.Attributes.Append(xmlAttribute);
					}
					// The child is appended only after all its attributes are set, so parent never
					// holds a half-built element.
					parent.AppendChild(xmlNode);
				}
			}
			catch (System.Exception ex)
			{
				// Any failure, such as a name that CreateElement or CreateAttribute refuses, is
				// written to trace output as its message only, and the method returns normally.
				// Children added by earlier calls stay on parent; only the current one is missing.
				Trace.WriteLine(ex.Message);
			}
		}

		/// <summary>
		/// Sets one attribute on node with no error handling, so a failure propagates to the group
		/// method and from there out of the constructor. The attribute is made by the shared
		/// document so it can be appended to that document's node. An existing attribute with the
		/// same name is replaced.
		/// </summary>
		private void AddAttribute(System.Xml.XmlNode node, string name, string value)
		{
			System.Xml.XmlAttribute xmlAttribute = this.document.CreateAttribute(name);
			xmlAttribute.Value = value;
			node.Attributes.Append(xmlAttribute);
		}

		/// <summary>
		/// Adds the first group under the root. All twenty-four group methods follow this shape.
		/// Each creates an element named by key 1664 and gives it two attributes. The first, named
		/// by key 1675, takes a per-group string, here key 1688. The second, named by key 1691,
		/// takes ResourceHelper text looked up with another key, here 1702. Twenty markup strings
		/// follow, each adding at most one child, in call order.
		/// </summary>
		private void AddGroup1()
		{
			// Created detached, so attributes and children can be attached before the group enters
			// the tree.
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1688));
			// The value stored is what ResourceHelper returns for the string at key 1702, not that
			// string itself.
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(1702)));
			this.AddElementFromMarkup(xmlNode, Localization.L(1731));
			this.AddElementFromMarkup(xmlNode, Localization.L(1975));
			this.AddElementFromMarkup(xmlNode, Localization.L(2225));
			this.AddElementFromMarkup(xmlNode, Localization.L(2473));
			this.AddElementFromMarkup(xmlNode, Localization.L(2723));
			this.AddElementFromMarkup(xmlNode, Localization.L(2971));
			this.AddElementFromMarkup(xmlNode, Localization.L(3223));
			this.AddElementFromMarkup(xmlNode, Localization.L(3469));
			this.AddElementFromMarkup(xmlNode, Localization.L(3715));
			this.AddElementFromMarkup(xmlNode, Localization.L(3965));
			this.AddElementFromMarkup(xmlNode, Localization.L(4215));
			this.AddElementFromMarkup(xmlNode, Localization.L(4467));
			this.AddElementFromMarkup(xmlNode, Localization.L(4719));
			this.AddElementFromMarkup(xmlNode, Localization.L(4973));
			this.AddElementFromMarkup(xmlNode, Localization.L(5227));
			this.AddElementFromMarkup(xmlNode, Localization.L(5481));
			this.AddElementFromMarkup(xmlNode, Localization.L(5735));
			this.AddElementFromMarkup(xmlNode, Localization.L(5989));
			this.AddElementFromMarkup(xmlNode, Localization.L(6245));
			this.AddElementFromMarkup(xmlNode, Localization.L(6501));
			// Appended only after its twenty children are added, which makes this group the first
			// child of the root.
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Second group, using key 1275 for the first attribute value, key 6759 for the resource
		/// lookup, and sixteen markup strings. Keys 1664, 1675 and 1691 are the same in every
		/// group, so all groups share one element name and two attribute names and differ only in
		/// values and children.
		/// </summary>
		private void AddGroup2()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1275));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(6759)));
			this.AddElementFromMarkup(xmlNode, Localization.L(6794));
			this.AddElementFromMarkup(xmlNode, Localization.L(7040));
			this.AddElementFromMarkup(xmlNode, Localization.L(7288));
			this.AddElementFromMarkup(xmlNode, Localization.L(7532));
			this.AddElementFromMarkup(xmlNode, Localization.L(7776));
			this.AddElementFromMarkup(xmlNode, Localization.L(8022));
			this.AddElementFromMarkup(xmlNode, Localization.L(8266));
			this.AddElementFromMarkup(xmlNode, Localization.L(8510));
			this.AddElementFromMarkup(xmlNode, Localization.L(8754));
			this.AddElementFromMarkup(xmlNode, Localization.L(8998));
			this.AddElementFromMarkup(xmlNode, Localization.L(9246));
			this.AddElementFromMarkup(xmlNode, Localization.L(9496));
			this.AddElementFromMarkup(xmlNode, Localization.L(9746));
			this.AddElementFromMarkup(xmlNode, Localization.L(9996));
			this.AddElementFromMarkup(xmlNode, Localization.L(10244));
			this.AddElementFromMarkup(xmlNode, Localization.L(10494));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Third group: key 1311 for the first attribute value, key 10744 for the resource lookup,
		/// and eighteen markup strings.
		/// </summary>
		private void AddGroup3()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1311));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(10744)));
			this.AddElementFromMarkup(xmlNode, Localization.L(10777));
			this.AddElementFromMarkup(xmlNode, Localization.L(11017));
			this.AddElementFromMarkup(xmlNode, Localization.L(11259));
			this.AddElementFromMarkup(xmlNode, Localization.L(11501));
			this.AddElementFromMarkup(xmlNode, Localization.L(11745));
			this.AddElementFromMarkup(xmlNode, Localization.L(11983));
			this.AddElementFromMarkup(xmlNode, Localization.L(12221));
			this.AddElementFromMarkup(xmlNode, Localization.L(12465));
			this.AddElementFromMarkup(xmlNode, Localization.L(12709));
			this.AddElementFromMarkup(xmlNode, Localization.L(12953));
			this.AddElementFromMarkup(xmlNode, Localization.L(13199));
			this.AddElementFromMarkup(xmlNode, Localization.L(13445));
			this.AddElementFromMarkup(xmlNode, Localization.L(13693));
			this.AddElementFromMarkup(xmlNode, Localization.L(13937));
			this.AddElementFromMarkup(xmlNode, Localization.L(14187));
			this.AddElementFromMarkup(xmlNode, Localization.L(14437));
			this.AddElementFromMarkup(xmlNode, Localization.L(14685));
			this.AddElementFromMarkup(xmlNode, Localization.L(14935));
			// Appended after group two, so it sits third under the root. FindNode does not depend
			// on this position, but the child order of rootElement does.
			this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Fourth group: key 1284 for the first attribute value, key 15177 for the resource lookup,
		/// and thirteen markup strings.
		/// </summary>
		private void AddGroup4()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1284));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(15177)));
			this.AddElementFromMarkup(xmlNode, Localization.L(15212));
			this.AddElementFromMarkup(xmlNode, Localization.L(15446));
			this.AddElementFromMarkup(xmlNode, Localization.L(15690));
			this.AddElementFromMarkup(xmlNode, Localization.L(15936));
			this.AddElementFromMarkup(xmlNode, Localization.L(16178));
			this.AddElementFromMarkup(xmlNode, Localization.L(16424));
			this.AddElementFromMarkup(xmlNode, Localization.L(16666));
			this.AddElementFromMarkup(xmlNode, Localization.L(16912));
			this.AddElementFromMarkup(xmlNode, Localization.L(17162));
			this.AddElementFromMarkup(xmlNode, Localization.L(17412));
			this.AddElementFromMarkup(xmlNode, Localization.L(17660));
			this.AddElementFromMarkup(xmlNode, Localization.L(17902));
			this.AddElementFromMarkup(xmlNode, Localization.L(18152));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Fifth group: key 1293 for the first attribute value and key 18396 for the resource
		/// lookup. Its five markup strings make it the smallest group.
		/// </summary>
		private void AddGroup5()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1293));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(18396)));
			this.AddElementFromMarkup(xmlNode, Localization.L(18431));
			this.AddElementFromMarkup(xmlNode, Localization.L(18681));
			this.AddElementFromMarkup(xmlNode, Localization.L(18931));
			this.AddElementFromMarkup(xmlNode, Localization.L(19177));
			this.AddElementFromMarkup(xmlNode, Localization.L(19429));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Sixth group: key 1302 for the first attribute value, key 19673 for the resource lookup,
		/// and twenty-four markup strings.
		/// </summary>
		private void AddGroup6()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1302));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(19673)));
			this.AddElementFromMarkup(xmlNode, Localization.L(19708));
			this.AddElementFromMarkup(xmlNode, Localization.L(19956));
			this.AddElementFromMarkup(xmlNode, Localization.L(20204));
			this.AddElementFromMarkup(xmlNode, Localization.L(20446));
			this.AddElementFromMarkup(xmlNode, Localization.L(20688));
			this.AddElementFromMarkup(xmlNode, Localization.L(20928));
			this.AddElementFromMarkup(xmlNode, Localization.L(21168));
			this.AddElementFromMarkup(xmlNode, Localization.L(21408));
			this.AddElementFromMarkup(xmlNode, Localization.L(21648));
			this.AddElementFromMarkup(xmlNode, Localization.L(21892));
			this.AddElementFromMarkup(xmlNode, Localization.L(22132));
			this.AddElementFromMarkup(xmlNode, Localization.L(22380));
			this.AddElementFromMarkup(xmlNode, Localization.L(22622));
			this.AddElementFromMarkup(xmlNode, Localization.L(22870));
			this.AddElementFromMarkup(xmlNode, Localization.L(23110));
			this.AddElementFromMarkup(xmlNode, Localization.L(23354));
			this.AddElementFromMarkup(xmlNode, Localization.L(23602));
			this.AddElementFromMarkup(xmlNode, Localization.L(23848));
			this.AddElementFromMarkup(xmlNode, Localization.L(24094));
			this.AddElementFromMarkup(xmlNode, Localization.L(24340));
			this.AddElementFromMarkup(xmlNode, Localization.L(24588));
			this.AddElementFromMarkup(xmlNode, Localization.L(24832));
			this.AddElementFromMarkup(xmlNode, Localization.L(25076));
			this.AddElementFromMarkup(xmlNode, Localization.L(25320));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Seventh group: key 1318 for the first attribute value, key 25566 for the resource
		/// lookup, and twenty-four markup strings.
		/// </summary>
		private void AddGroup7()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1318));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(25566)));
			this.AddElementFromMarkup(xmlNode, Localization.L(25599));
			this.AddElementFromMarkup(xmlNode, Localization.L(25833));
			this.AddElementFromMarkup(xmlNode, Localization.L(26067));
			this.AddElementFromMarkup(xmlNode, Localization.L(26311));
			this.AddElementFromMarkup(xmlNode, Localization.L(26547));
			this.AddElementFromMarkup(xmlNode, Localization.L(26785));
			this.AddElementFromMarkup(xmlNode, Localization.L(27027));
			this.AddElementFromMarkup(xmlNode, Localization.L(27265));
			this.AddElementFromMarkup(xmlNode, Localization.L(27507));
			this.AddElementFromMarkup(xmlNode, Localization.L(27755));
			this.AddElementFromMarkup(xmlNode, Localization.L(27997));
			this.AddElementFromMarkup(xmlNode, Localization.L(28241));
			this.AddElementFromMarkup(xmlNode, Localization.L(28485));
			this.AddElementFromMarkup(xmlNode, Localization.L(28731));
			this.AddElementFromMarkup(xmlNode, Localization.L(28977));
			this.AddElementFromMarkup(xmlNode, Localization.L(29219));
			this.AddElementFromMarkup(xmlNode, Localization.L(29465));
			this.AddElementFromMarkup(xmlNode, Localization.L(29709));
			this.AddElementFromMarkup(xmlNode, Localization.L(29959));
			this.AddElementFromMarkup(xmlNode, Localization.L(30205));
			this.AddElementFromMarkup(xmlNode, Localization.L(30455));
			this.AddElementFromMarkup(xmlNode, Localization.L(30705));
			this.AddElementFromMarkup(xmlNode, Localization.L(30951));
			this.AddElementFromMarkup(xmlNode, Localization.L(31197));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Eighth group: key 1325 for the first attribute value, key 31451 for the resource lookup,
		/// and twenty-four markup strings.
		/// </summary>
		private void AddGroup8()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1325));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(31451)));
			this.AddElementFromMarkup(xmlNode, Localization.L(31484));
			this.AddElementFromMarkup(xmlNode, Localization.L(31722));
			this.AddElementFromMarkup(xmlNode, Localization.L(31962));
			this.AddElementFromMarkup(xmlNode, Localization.L(32198));
			this.AddElementFromMarkup(xmlNode, Localization.L(32434));
			this.AddElementFromMarkup(xmlNode, Localization.L(32676));
			this.AddElementFromMarkup(xmlNode, Localization.L(32914));
			this.AddElementFromMarkup(xmlNode, Localization.L(33156));
			this.AddElementFromMarkup(xmlNode, Localization.L(33396));
			this.AddElementFromMarkup(xmlNode, Localization.L(33642));
			this.AddElementFromMarkup(xmlNode, Localization.L(33886));
			this.AddElementFromMarkup(xmlNode, Localization.L(34126));
			this.AddElementFromMarkup(xmlNode, Localization.L(34376));
			this.AddElementFromMarkup(xmlNode, Localization.L(34622));
			this.AddElementFromMarkup(xmlNode, Localization.L(34874));
			this.AddElementFromMarkup(xmlNode, Localization.L(35122));
			this.AddElementFromMarkup(xmlNode, Localization.L(35366));
			this.AddElementFromMarkup(xmlNode, Localization.L(35616));
			this.AddElementFromMarkup(xmlNode, Localization.L(35862));
			this.AddElementFromMarkup(xmlNode, Localization.L(36112));
			this.AddElementFromMarkup(xmlNode, Localization.L(36358));
			this.AddElementFromMarkup(xmlNode, Localization.L(36604));
			this.AddElementFromMarkup(xmlNode, Localization.L(36854));
			this.AddElementFromMarkup(xmlNode, Localization.L(37108));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Ninth group: key 1332 for the first attribute value, key 37362 for the resource lookup,
		/// and twenty-four markup strings.
		/// </summary>
		private void AddGroup9()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1332));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(37362)));
			this.AddElementFromMarkup(xmlNode, Localization.L(37395));
			this.AddElementFromMarkup(xmlNode, Localization.L(37633));
			this.AddElementFromMarkup(xmlNode, Localization.L(37873));
			this.AddElementFromMarkup(xmlNode, Localization.L(38111));
			this.AddElementFromMarkup(xmlNode, Localization.L(38351));
			this.AddElementFromMarkup(xmlNode, Localization.L(38593));
			this.AddElementFromMarkup(xmlNode, Localization.L(38831));
			this.AddElementFromMarkup(xmlNode, Localization.L(39075));
			this.AddElementFromMarkup(xmlNode, Localization.L(39317));
			this.AddElementFromMarkup(xmlNode, Localization.L(39565));
			this.AddElementFromMarkup(xmlNode, Localization.L(39813));
			this.AddElementFromMarkup(xmlNode, Localization.L(40059));
			this.AddElementFromMarkup(xmlNode, Localization.L(40305));
			this.AddElementFromMarkup(xmlNode, Localization.L(40551));
			this.AddElementFromMarkup(xmlNode, Localization.L(40797));
			this.AddElementFromMarkup(xmlNode, Localization.L(41045));
			this.AddElementFromMarkup(xmlNode, Localization.L(41293));
			this.AddElementFromMarkup(xmlNode, Localization.L(41541));
			this.AddElementFromMarkup(xmlNode, Localization.L(41789));
			this.AddElementFromMarkup(xmlNode, Localization.L(42037));
			this.AddElementFromMarkup(xmlNode, Localization.L(42285));
			this.AddElementFromMarkup(xmlNode, Localization.L(42533));
			this.AddElementFromMarkup(xmlNode, Localization.L(42783));
			this.AddElementFromMarkup(xmlNode, Localization.L(43033));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Tenth group: key 1374 for the first attribute value, key 43287 for the resource lookup,
		/// and fifteen markup strings.
		/// </summary>
		private void AddGroup10()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1374));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(43287)));
			this.AddElementFromMarkup(xmlNode, Localization.L(43328));
			this.AddElementFromMarkup(xmlNode, Localization.L(43608));
			this.AddElementFromMarkup(xmlNode, Localization.L(43884));
			this.AddElementFromMarkup(xmlNode, Localization.L(44160));
			this.AddElementFromMarkup(xmlNode, Localization.L(44442));
			this.AddElementFromMarkup(xmlNode, Localization.L(44722));
			this.AddElementFromMarkup(xmlNode, Localization.L(45002));
			this.AddElementFromMarkup(xmlNode, Localization.L(45284));
			this.AddElementFromMarkup(xmlNode, Localization.L(45566));
			this.AddElementFromMarkup(xmlNode, Localization.L(45848));
			this.AddElementFromMarkup(xmlNode, Localization.L(46126));
			this.AddElementFromMarkup(xmlNode, Localization.L(46410));
			this.AddElementFromMarkup(xmlNode, Localization.L(46692));
			this.AddElementFromMarkup(xmlNode, Localization.L(46972));
			this.AddElementFromMarkup(xmlNode, Localization.L(47256));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Eleventh group: key 1434 for the first attribute value, key 47534 for the resource
		/// lookup, and fourteen markup strings.
		/// </summary>
		private void AddGroup11()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1434));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(47534)));
			this.AddElementFromMarkup(xmlNode, Localization.L(47577));
			this.AddElementFromMarkup(xmlNode, Localization.L(47861));
			this.AddElementFromMarkup(xmlNode, Localization.L(48141));
			this.AddElementFromMarkup(xmlNode, Localization.L(48425));
			this.AddElementFromMarkup(xmlNode, Localization.L(48711));
			this.AddElementFromMarkup(xmlNode, Localization.L(48995));
			this.AddElementFromMarkup(xmlNode, Localization.L(49281));
			this.AddElementFromMarkup(xmlNode, Localization.L(49563));
			this.AddElementFromMarkup(xmlNode, Localization.L(49849));
			this.AddElementFromMarkup(xmlNode, Localization.L(50127));
			this.AddElementFromMarkup(xmlNode, Localization.L(50403));
			this.AddElementFromMarkup(xmlNode, Localization.L(50689));
			this.AddElementFromMarkup(xmlNode, Localization.L(50971));
			this.AddElementFromMarkup(xmlNode, Localization.L(51247));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Twelfth group: key 1389 for the first attribute value, key 51523 for the resource
		/// lookup, and twenty markup strings.
		/// </summary>
		private void AddGroup12()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1389));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(51523)));
			this.AddElementFromMarkup(xmlNode, Localization.L(51564));
			this.AddElementFromMarkup(xmlNode, Localization.L(51848));
			this.AddElementFromMarkup(xmlNode, Localization.L(52124));
			this.AddElementFromMarkup(xmlNode, Localization.L(52404));
			this.AddElementFromMarkup(xmlNode, Localization.L(52684));
			this.AddElementFromMarkup(xmlNode, Localization.L(52958));
			this.AddElementFromMarkup(xmlNode, Localization.L(53236));
			this.AddElementFromMarkup(xmlNode, Localization.L(53518));
			this.AddElementFromMarkup(xmlNode, Localization.L(53792));
			this.AddElementFromMarkup(xmlNode, Localization.L(54070));
			this.AddElementFromMarkup(xmlNode, Localization.L(54348));
			this.AddElementFromMarkup(xmlNode, Localization.L(54632));
			this.AddElementFromMarkup(xmlNode, Localization.L(54914));
			this.AddElementFromMarkup(xmlNode, Localization.L(55190));
			this.AddElementFromMarkup(xmlNode, Localization.L(55468));
			this.AddElementFromMarkup(xmlNode, Localization.L(55742));
			this.AddElementFromMarkup(xmlNode, Localization.L(56018));
			this.AddElementFromMarkup(xmlNode, Localization.L(56290));
			this.AddElementFromMarkup(xmlNode, Localization.L(56566));
			this.AddElementFromMarkup(xmlNode, Localization.L(56842));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Thirteenth group: key 1404 for the first attribute value, key 57114 for the resource
		/// lookup, and twenty markup strings.
		/// </summary>
		private void AddGroup13()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1404));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(57114)));
			this.AddElementFromMarkup(xmlNode, Localization.L(57155));
			this.AddElementFromMarkup(xmlNode, Localization.L(57429));
			this.AddElementFromMarkup(xmlNode, Localization.L(57703));
			this.AddElementFromMarkup(xmlNode, Localization.L(57979));
			this.AddElementFromMarkup(xmlNode, Localization.L(58253));
			this.AddElementFromMarkup(xmlNode, Localization.L(58531));
			this.AddElementFromMarkup(xmlNode, Localization.L(58807));
			this.AddElementFromMarkup(xmlNode, Localization.L(59087));
			this.AddElementFromMarkup(xmlNode, Localization.L(59371));
			this.AddElementFromMarkup(xmlNode, Localization.L(59647));
			this.AddElementFromMarkup(xmlNode, Localization.L(59931));
			this.AddElementFromMarkup(xmlNode, Localization.L(60211));
			this.AddElementFromMarkup(xmlNode, Localization.L(60493));
			this.AddElementFromMarkup(xmlNode, Localization.L(60771));
			this.AddElementFromMarkup(xmlNode, Localization.L(61043));
			this.AddElementFromMarkup(xmlNode, Localization.L(61319));
			this.AddElementFromMarkup(xmlNode, Localization.L(61591));
			this.AddElementFromMarkup(xmlNode, Localization.L(61865));
			this.AddElementFromMarkup(xmlNode, Localization.L(62137));
			this.AddElementFromMarkup(xmlNode, Localization.L(62409));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Fourteenth group: key 1419 for the first attribute value, key 62685 for the resource
		/// lookup, and twenty markup strings.
		/// </summary>
		private void AddGroup14()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1419));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(62685)));
			this.AddElementFromMarkup(xmlNode, Localization.L(62726));
			this.AddElementFromMarkup(xmlNode, Localization.L(63000));
			this.AddElementFromMarkup(xmlNode, Localization.L(63272));
			this.AddElementFromMarkup(xmlNode, Localization.L(63550));
			this.AddElementFromMarkup(xmlNode, Localization.L(63824));
			this.AddElementFromMarkup(xmlNode, Localization.L(64102));
			this.AddElementFromMarkup(xmlNode, Localization.L(64376));
			this.AddElementFromMarkup(xmlNode, Localization.L(64652));
			this.AddElementFromMarkup(xmlNode, Localization.L(64928));
			this.AddElementFromMarkup(xmlNode, Localization.L(65198));
			this.AddElementFromMarkup(xmlNode, Localization.L(65472));
			this.AddElementFromMarkup(xmlNode, Localization.L(65746));
			this.AddElementFromMarkup(xmlNode, Localization.L(66020));
			this.AddElementFromMarkup(xmlNode, Localization.L(66290));
			this.AddElementFromMarkup(xmlNode, Localization.L(66560));
			this.AddElementFromMarkup(xmlNode, Localization.L(66830));
			this.AddElementFromMarkup(xmlNode, Localization.L(67102));
			this.AddElementFromMarkup(xmlNode, Localization.L(67374));
			this.AddElementFromMarkup(xmlNode, Localization.L(67646));
			this.AddElementFromMarkup(xmlNode, Localization.L(67918));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Fifteenth group, with twenty-four markup strings. Its first attribute value, key 68190,
		/// sits right before its resource key 68193. The other groups, except the next two, take
		/// that value from the low range near 1275 to 1688.
		/// </summary>
		private void AddGroup15()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(68190));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(68193)));
			this.AddElementFromMarkup(xmlNode, Localization.L(68222));
			this.AddElementFromMarkup(xmlNode, Localization.L(68492));
			this.AddElementFromMarkup(xmlNode, Localization.L(68760));
			this.AddElementFromMarkup(xmlNode, Localization.L(69034));
			this.AddElementFromMarkup(xmlNode, Localization.L(69304));
			this.AddElementFromMarkup(xmlNode, Localization.L(69570));
			this.AddElementFromMarkup(xmlNode, Localization.L(69840));
			this.AddElementFromMarkup(xmlNode, Localization.L(70100));
			this.AddElementFromMarkup(xmlNode, Localization.L(70368));
			this.AddElementFromMarkup(xmlNode, Localization.L(70632));
			this.AddElementFromMarkup(xmlNode, Localization.L(70908));
			this.AddElementFromMarkup(xmlNode, Localization.L(71180));
			this.AddElementFromMarkup(xmlNode, Localization.L(71450));
			this.AddElementFromMarkup(xmlNode, Localization.L(71732));
			this.AddElementFromMarkup(xmlNode, Localization.L(72006));
			this.AddElementFromMarkup(xmlNode, Localization.L(72282));
			this.AddElementFromMarkup(xmlNode, Localization.L(72558));
			this.AddElementFromMarkup(xmlNode, Localization.L(72834));
			this.AddElementFromMarkup(xmlNode, Localization.L(73104));
			this.AddElementFromMarkup(xmlNode, Localization.L(73378));
			this.AddElementFromMarkup(xmlNode, Localization.L(73650));
			this.AddElementFromMarkup(xmlNode, Localization.L(73934));
			this.AddElementFromMarkup(xmlNode, Localization.L(74208));
			this.AddElementFromMarkup(xmlNode, Localization.L(74486));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Sixteenth group: key 74760 for the first attribute value, key 74763 for the resource
		/// lookup, and ten markup strings.
		/// </summary>
		private void AddGroup16()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(74760));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(74763)));
			this.AddElementFromMarkup(xmlNode, Localization.L(74792));
			this.AddElementFromMarkup(xmlNode, Localization.L(75038));
			this.AddElementFromMarkup(xmlNode, Localization.L(75296));
			this.AddElementFromMarkup(xmlNode, Localization.L(75546));
			this.AddElementFromMarkup(xmlNode, Localization.L(75796));
			this.AddElementFromMarkup(xmlNode, Localization.L(76046));
			this.AddElementFromMarkup(xmlNode, Localization.L(76292));
			this.AddElementFromMarkup(xmlNode, Localization.L(76542));
			this.AddElementFromMarkup(xmlNode, Localization.L(76800));
			this.AddElementFromMarkup(xmlNode, Localization.L(77056));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Seventeenth group: key 77314 for the first attribute value, key 77317 for the resource
		/// lookup, and nine markup strings.
		/// </summary>
		private void AddGroup17()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(77314));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(77317)));
			this.AddElementFromMarkup(xmlNode, Localization.L(77346));
			this.AddElementFromMarkup(xmlNode, Localization.L(77688));
			this.AddElementFromMarkup(xmlNode, Localization.L(78030));
			this.AddElementFromMarkup(xmlNode, Localization.L(78368));
			this.AddElementFromMarkup(xmlNode, Localization.L(78702));
			this.AddElementFromMarkup(xmlNode, Localization.L(79036));
			this.AddElementFromMarkup(xmlNode, Localization.L(79374));
			this.AddElementFromMarkup(xmlNode, Localization.L(79712));
			this.AddElementFromMarkup(xmlNode, Localization.L(80048));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Eighteenth group: key 1451 for the first attribute value, key 80392 for the resource
		/// lookup, and forty-four markup strings.
		/// </summary>
		private void AddGroup18()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1451));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(80392)));
			this.AddElementFromMarkup(xmlNode, Localization.L(80423));
			this.AddElementFromMarkup(xmlNode, Localization.L(80699));
			this.AddElementFromMarkup(xmlNode, Localization.L(80971));
			this.AddElementFromMarkup(xmlNode, Localization.L(81241));
			this.AddElementFromMarkup(xmlNode, Localization.L(81503));
			this.AddElementFromMarkup(xmlNode, Localization.L(81765));
			this.AddElementFromMarkup(xmlNode, Localization.L(82019));
			this.AddElementFromMarkup(xmlNode, Localization.L(82273));
			this.AddElementFromMarkup(xmlNode, Localization.L(82527));
			this.AddElementFromMarkup(xmlNode, Localization.L(82785));
			this.AddElementFromMarkup(xmlNode, Localization.L(83039));
			this.AddElementFromMarkup(xmlNode, Localization.L(83293));
			this.AddElementFromMarkup(xmlNode, Localization.L(83547));
			this.AddElementFromMarkup(xmlNode, Localization.L(83799));
			this.AddElementFromMarkup(xmlNode, Localization.L(84051));
			this.AddElementFromMarkup(xmlNode, Localization.L(84303));
			this.AddElementFromMarkup(xmlNode, Localization.L(84555));
			this.AddElementFromMarkup(xmlNode, Localization.L(84807));
			this.AddElementFromMarkup(xmlNode, Localization.L(85059));
			this.AddElementFromMarkup(xmlNode, Localization.L(85311));
			this.AddElementFromMarkup(xmlNode, Localization.L(85563));
			this.AddElementFromMarkup(xmlNode, Localization.L(85815));
			this.AddElementFromMarkup(xmlNode, Localization.L(86067));
			this.AddElementFromMarkup(xmlNode, Localization.L(86319));
			this.AddElementFromMarkup(xmlNode, Localization.L(86567));
			this.AddElementFromMarkup(xmlNode, Localization.L(86815));
			this.AddElementFromMarkup(xmlNode, Localization.L(87065));
			this.AddElementFromMarkup(xmlNode, Localization.L(87315));
			this.AddElementFromMarkup(xmlNode, Localization.L(87567));
			this.AddElementFromMarkup(xmlNode, Localization.L(87819));
			this.AddElementFromMarkup(xmlNode, Localization.L(88069));
			this.AddElementFromMarkup(xmlNode, Localization.L(88319));
			this.AddElementFromMarkup(xmlNode, Localization.L(88569));
			this.AddElementFromMarkup(xmlNode, Localization.L(88819));
			this.AddElementFromMarkup(xmlNode, Localization.L(89071));
			this.AddElementFromMarkup(xmlNode, Localization.L(89323));
			this.AddElementFromMarkup(xmlNode, Localization.L(89577));
			this.AddElementFromMarkup(xmlNode, Localization.L(89829));
			this.AddElementFromMarkup(xmlNode, Localization.L(90081));
			this.AddElementFromMarkup(xmlNode, Localization.L(90333));
			this.AddElementFromMarkup(xmlNode, Localization.L(90587));
			this.AddElementFromMarkup(xmlNode, Localization.L(90841));
			this.AddElementFromMarkup(xmlNode, Localization.L(91095));
			this.AddElementFromMarkup(xmlNode, Localization.L(91347));
			// As in every group, a markup string that fails to parse only drops its own child. The
			// group is still appended here with the children that did succeed.
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Nineteenth group: key 1339 for the first attribute value, key 91599 for the resource
		/// lookup, and forty-four markup strings.
		/// </summary>
		private void AddGroup19()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1339));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(91599)));
			this.AddElementFromMarkup(xmlNode, Localization.L(91632));
			this.AddElementFromMarkup(xmlNode, Localization.L(92044));
			this.AddElementFromMarkup(xmlNode, Localization.L(92452));
			this.AddElementFromMarkup(xmlNode, Localization.L(92860));
			this.AddElementFromMarkup(xmlNode, Localization.L(93264));
			this.AddElementFromMarkup(xmlNode, Localization.L(93668));
			this.AddElementFromMarkup(xmlNode, Localization.L(94068));
			this.AddElementFromMarkup(xmlNode, Localization.L(94466));
			this.AddElementFromMarkup(xmlNode, Localization.L(94862));
			this.AddElementFromMarkup(xmlNode, Localization.L(95258));
			this.AddElementFromMarkup(xmlNode, Localization.L(95654));
			this.AddElementFromMarkup(xmlNode, Localization.L(96050));
			this.AddElementFromMarkup(xmlNode, Localization.L(96452));
			this.AddElementFromMarkup(xmlNode, Localization.L(96852));
			this.AddElementFromMarkup(xmlNode, Localization.L(97248));
			this.AddElementFromMarkup(xmlNode, Localization.L(97646));
			this.AddElementFromMarkup(xmlNode, Localization.L(98040));
			this.AddElementFromMarkup(xmlNode, Localization.L(98432));
			this.AddElementFromMarkup(xmlNode, Localization.L(98824));
			this.AddElementFromMarkup(xmlNode, Localization.L(99216));
			this.AddElementFromMarkup(xmlNode, Localization.L(99606));
			this.AddElementFromMarkup(xmlNode, Localization.L(99998));
			this.AddElementFromMarkup(xmlNode, Localization.L(100390));
			this.AddElementFromMarkup(xmlNode, Localization.L(100780));
			this.AddElementFromMarkup(xmlNode, Localization.L(101172));
			this.AddElementFromMarkup(xmlNode, Localization.L(101562));
			this.AddElementFromMarkup(xmlNode, Localization.L(101952));
			this.AddElementFromMarkup(xmlNode, Localization.L(102344));
			this.AddElementFromMarkup(xmlNode, Localization.L(102736));
			this.AddElementFromMarkup(xmlNode, Localization.L(103126));
			this.AddElementFromMarkup(xmlNode, Localization.L(103518));
			this.AddElementFromMarkup(xmlNode, Localization.L(103908));
			this.AddElementFromMarkup(xmlNode, Localization.L(104300));
			this.AddElementFromMarkup(xmlNode, Localization.L(104692));
			this.AddElementFromMarkup(xmlNode, Localization.L(105082));
			this.AddElementFromMarkup(xmlNode, Localization.L(105472));
			this.AddElementFromMarkup(xmlNode, Localization.L(105860));
			this.AddElementFromMarkup(xmlNode, Localization.L(106248));
			this.AddElementFromMarkup(xmlNode, Localization.L(106638));
			this.AddElementFromMarkup(xmlNode, Localization.L(107028));
			this.AddElementFromMarkup(xmlNode, Localization.L(107422));
			this.AddElementFromMarkup(xmlNode, Localization.L(107814));
			this.AddElementFromMarkup(xmlNode, Localization.L(108208));
			this.AddElementFromMarkup(xmlNode, Localization.L(108600));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Twentieth group: key 1456 for the first attribute value, key 108992 for the resource
		/// lookup, and eighty-seven markup strings.
		/// </summary>
		private void AddGroup20()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1456));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(108992)));
			this.AddElementFromMarkup(xmlNode, Localization.L(109023));
			this.AddElementFromMarkup(xmlNode, Localization.L(109165));
			this.AddElementFromMarkup(xmlNode, Localization.L(109307));
			this.AddElementFromMarkup(xmlNode, Localization.L(109449));
			this.AddElementFromMarkup(xmlNode, Localization.L(109591));
			this.AddElementFromMarkup(xmlNode, Localization.L(109733));
			this.AddElementFromMarkup(xmlNode, Localization.L(109875));
			this.AddElementFromMarkup(xmlNode, Localization.L(110017));
			this.AddElementFromMarkup(xmlNode, Localization.L(110159));
			this.AddElementFromMarkup(xmlNode, Localization.L(110301));
			this.AddElementFromMarkup(xmlNode, Localization.L(110443));
			this.AddElementFromMarkup(xmlNode, Localization.L(110585));
			this.AddElementFromMarkup(xmlNode, Localization.L(110727));
			this.AddElementFromMarkup(xmlNode, Localization.L(110869));
			this.AddElementFromMarkup(xmlNode, Localization.L(111011));
			this.AddElementFromMarkup(xmlNode, Localization.L(111153));
			this.AddElementFromMarkup(xmlNode, Localization.L(111295));
			this.AddElementFromMarkup(xmlNode, Localization.L(111437));
			this.AddElementFromMarkup(xmlNode, Localization.L(111579));
			this.AddElementFromMarkup(xmlNode, Localization.L(111721));
			this.AddElementFromMarkup(xmlNode, Localization.L(111863));
			this.AddElementFromMarkup(xmlNode, Localization.L(112005));
			this.AddElementFromMarkup(xmlNode, Localization.L(112145));
			this.AddElementFromMarkup(xmlNode, Localization.L(112285));
			this.AddElementFromMarkup(xmlNode, Localization.L(112423));
			this.AddElementFromMarkup(xmlNode, Localization.L(112559));
			this.AddElementFromMarkup(xmlNode, Localization.L(112695));
			this.AddElementFromMarkup(xmlNode, Localization.L(112831));
			this.AddElementFromMarkup(xmlNode, Localization.L(112967));
			this.AddElementFromMarkup(xmlNode, Localization.L(113103));
			this.AddElementFromMarkup(xmlNode, Localization.L(113239));
			this.AddElementFromMarkup(xmlNode, Localization.L(113375));
			this.AddElementFromMarkup(xmlNode, Localization.L(113511));
			this.AddElementFromMarkup(xmlNode, Localization.L(113647));
			this.AddElementFromMarkup(xmlNode, Localization.L(113781));
			this.AddElementFromMarkup(xmlNode, Localization.L(113913));
			this.AddElementFromMarkup(xmlNode, Localization.L(114047));
			this.AddElementFromMarkup(xmlNode, Localization.L(114181));
			this.AddElementFromMarkup(xmlNode, Localization.L(114315));
			this.AddElementFromMarkup(xmlNode, Localization.L(114451));
			this.AddElementFromMarkup(xmlNode, Localization.L(114587));
			this.AddElementFromMarkup(xmlNode, Localization.L(114723));
			this.AddElementFromMarkup(xmlNode, Localization.L(114859));
			this.AddElementFromMarkup(xmlNode, Localization.L(114995));
			this.AddElementFromMarkup(xmlNode, Localization.L(115131));
			this.AddElementFromMarkup(xmlNode, Localization.L(115267));
			this.AddElementFromMarkup(xmlNode, Localization.L(115403));
			this.AddElementFromMarkup(xmlNode, Localization.L(115539));
			this.AddElementFromMarkup(xmlNode, Localization.L(115675));
			this.AddElementFromMarkup(xmlNode, Localization.L(115811));
			this.AddElementFromMarkup(xmlNode, Localization.L(115947));
			this.AddElementFromMarkup(xmlNode, Localization.L(116083));
			this.AddElementFromMarkup(xmlNode, Localization.L(116219));
			this.AddElementFromMarkup(xmlNode, Localization.L(116355));
			this.AddElementFromMarkup(xmlNode, Localization.L(116491));
			this.AddElementFromMarkup(xmlNode, Localization.L(116627));
			this.AddElementFromMarkup(xmlNode, Localization.L(116763));
			this.AddElementFromMarkup(xmlNode, Localization.L(116899));
			this.AddElementFromMarkup(xmlNode, Localization.L(117035));
			this.AddElementFromMarkup(xmlNode, Localization.L(117171));
			this.AddElementFromMarkup(xmlNode, Localization.L(117307));
			this.AddElementFromMarkup(xmlNode, Localization.L(117443));
			this.AddElementFromMarkup(xmlNode, Localization.L(117581));
			this.AddElementFromMarkup(xmlNode, Localization.L(117719));
			this.AddElementFromMarkup(xmlNode, Localization.L(117857));
			this.AddElementFromMarkup(xmlNode, Localization.L(117995));
			this.AddElementFromMarkup(xmlNode, Localization.L(118133));
			this.AddElementFromMarkup(xmlNode, Localization.L(118271));
			this.AddElementFromMarkup(xmlNode, Localization.L(118409));
			this.AddElementFromMarkup(xmlNode, Localization.L(118549));
			this.AddElementFromMarkup(xmlNode, Localization.L(118687));
			this.AddElementFromMarkup(xmlNode, Localization.L(118825));
			this.AddElementFromMarkup(xmlNode, Localization.L(118965));
			this.AddElementFromMarkup(xmlNode, Localization.L(119103));
			this.AddElementFromMarkup(xmlNode, Localization.L(119241));
			this.AddElementFromMarkup(xmlNode, Localization.L(119379));
			this.AddElementFromMarkup(xmlNode, Localization.L(119519));
			this.AddElementFromMarkup(xmlNode, Localization.L(119657));
			this.AddElementFromMarkup(xmlNode, Localization.L(119795));
			this.AddElementFromMarkup(xmlNode, Localization.L(119933));
			this.AddElementFromMarkup(xmlNode, Localization.L(120071));
			this.AddElementFromMarkup(xmlNode, Localization.L(120211));
			this.AddElementFromMarkup(xmlNode, Localization.L(120351));
			this.AddElementFromMarkup(xmlNode, Localization.L(120491));
			this.AddElementFromMarkup(xmlNode, Localization.L(120631));
			this.AddElementFromMarkup(xmlNode, Localization.L(120771));
			this.AddElementFromMarkup(xmlNode, Localization.L(120911));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Twenty-first group: key 1346 for the first attribute value, key 121051 for the resource
		/// lookup, and eighty-eight markup strings.
		/// </summary>
		private void AddGroup21()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1346));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(121051)));
			this.AddElementFromMarkup(xmlNode, Localization.L(121084));
			this.AddElementFromMarkup(xmlNode, Localization.L(121222));
			this.AddElementFromMarkup(xmlNode, Localization.L(121358));
			this.AddElementFromMarkup(xmlNode, Localization.L(121494));
			this.AddElementFromMarkup(xmlNode, Localization.L(121630));
			this.AddElementFromMarkup(xmlNode, Localization.L(121766));
			this.AddElementFromMarkup(xmlNode, Localization.L(121902));
			this.AddElementFromMarkup(xmlNode, Localization.L(122038));
			this.AddElementFromMarkup(xmlNode, Localization.L(122174));
			this.AddElementFromMarkup(xmlNode, Localization.L(122310));
			this.AddElementFromMarkup(xmlNode, Localization.L(122446));
			this.AddElementFromMarkup(xmlNode, Localization.L(122582));
			this.AddElementFromMarkup(xmlNode, Localization.L(122718));
			this.AddElementFromMarkup(xmlNode, Localization.L(122854));
			this.AddElementFromMarkup(xmlNode, Localization.L(122990));
			this.AddElementFromMarkup(xmlNode, Localization.L(123122));
			this.AddElementFromMarkup(xmlNode, Localization.L(123258));
			this.AddElementFromMarkup(xmlNode, Localization.L(123392));
			this.AddElementFromMarkup(xmlNode, Localization.L(123524));
			this.AddElementFromMarkup(xmlNode, Localization.L(123656));
			this.AddElementFromMarkup(xmlNode, Localization.L(123788));
			this.AddElementFromMarkup(xmlNode, Localization.L(123920));
			this.AddElementFromMarkup(xmlNode, Localization.L(124052));
			this.AddElementFromMarkup(xmlNode, Localization.L(124184));
			this.AddElementFromMarkup(xmlNode, Localization.L(124316));
			this.AddElementFromMarkup(xmlNode, Localization.L(124450));
			this.AddElementFromMarkup(xmlNode, Localization.L(124584));
			this.AddElementFromMarkup(xmlNode, Localization.L(124718));
			this.AddElementFromMarkup(xmlNode, Localization.L(124852));
			this.AddElementFromMarkup(xmlNode, Localization.L(124986));
			this.AddElementFromMarkup(xmlNode, Localization.L(125120));
			this.AddElementFromMarkup(xmlNode, Localization.L(125252));
			this.AddElementFromMarkup(xmlNode, Localization.L(125382));
			this.AddElementFromMarkup(xmlNode, Localization.L(125514));
			this.AddElementFromMarkup(xmlNode, Localization.L(125646));
			this.AddElementFromMarkup(xmlNode, Localization.L(125776));
			this.AddElementFromMarkup(xmlNode, Localization.L(125906));
			this.AddElementFromMarkup(xmlNode, Localization.L(126038));
			this.AddElementFromMarkup(xmlNode, Localization.L(126172));
			this.AddElementFromMarkup(xmlNode, Localization.L(126306));
			this.AddElementFromMarkup(xmlNode, Localization.L(126438));
			this.AddElementFromMarkup(xmlNode, Localization.L(126570));
			this.AddElementFromMarkup(xmlNode, Localization.L(126702));
			this.AddElementFromMarkup(xmlNode, Localization.L(126836));
			this.AddElementFromMarkup(xmlNode, Localization.L(126970));
			this.AddElementFromMarkup(xmlNode, Localization.L(127102));
			this.AddElementFromMarkup(xmlNode, Localization.L(127234));
			this.AddElementFromMarkup(xmlNode, Localization.L(127366));
			this.AddElementFromMarkup(xmlNode, Localization.L(127500));
			this.AddElementFromMarkup(xmlNode, Localization.L(127634));
			this.AddElementFromMarkup(xmlNode, Localization.L(127766));
			this.AddElementFromMarkup(xmlNode, Localization.L(127898));
			this.AddElementFromMarkup(xmlNode, Localization.L(128030));
			this.AddElementFromMarkup(xmlNode, Localization.L(128164));
			this.AddElementFromMarkup(xmlNode, Localization.L(128298));
			this.AddElementFromMarkup(xmlNode, Localization.L(128430));
			this.AddElementFromMarkup(xmlNode, Localization.L(128562));
			this.AddElementFromMarkup(xmlNode, Localization.L(128694));
			this.AddElementFromMarkup(xmlNode, Localization.L(128828));
			this.AddElementFromMarkup(xmlNode, Localization.L(128962));
			this.AddElementFromMarkup(xmlNode, Localization.L(129094));
			this.AddElementFromMarkup(xmlNode, Localization.L(129226));
			this.AddElementFromMarkup(xmlNode, Localization.L(129358));
			this.AddElementFromMarkup(xmlNode, Localization.L(129492));
			this.AddElementFromMarkup(xmlNode, Localization.L(129626));
			this.AddElementFromMarkup(xmlNode, Localization.L(129756));
			this.AddElementFromMarkup(xmlNode, Localization.L(129888));
			this.AddElementFromMarkup(xmlNode, Localization.L(130020));
			this.AddElementFromMarkup(xmlNode, Localization.L(130154));
			this.AddElementFromMarkup(xmlNode, Localization.L(130290));
			this.AddElementFromMarkup(xmlNode, Localization.L(130426));
			this.AddElementFromMarkup(xmlNode, Localization.L(130558));
			this.AddElementFromMarkup(xmlNode, Localization.L(130690));
			this.AddElementFromMarkup(xmlNode, Localization.L(130826));
			this.AddElementFromMarkup(xmlNode, Localization.L(130962));
			this.AddElementFromMarkup(xmlNode, Localization.L(131098));
			this.AddElementFromMarkup(xmlNode, Localization.L(131232));
			this.AddElementFromMarkup(xmlNode, Localization.L(131368));
			this.AddElementFromMarkup(xmlNode, Localization.L(131506));
			this.AddElementFromMarkup(xmlNode, Localization.L(131642));
			this.AddElementFromMarkup(xmlNode, Localization.L(131778));
			this.AddElementFromMarkup(xmlNode, Localization.L(131914));
			this.AddElementFromMarkup(xmlNode, Localization.L(132050));
			this.AddElementFromMarkup(xmlNode, Localization.L(132186));
			this.AddElementFromMarkup(xmlNode, Localization.L(132322));
			this.AddElementFromMarkup(xmlNode, Localization.L(132458));
			this.AddElementFromMarkup(xmlNode, Localization.L(132594));
			this.AddElementFromMarkup(xmlNode, Localization.L(132730));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Twenty-second group: key 1353 for the first attribute value, key 132866 for the resource
		/// lookup, and eighty-eight markup strings.
		/// </summary>
		private void AddGroup22()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1353));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(132866)));
			this.AddElementFromMarkup(xmlNode, Localization.L(132899));
			this.AddElementFromMarkup(xmlNode, Localization.L(133037));
			this.AddElementFromMarkup(xmlNode, Localization.L(133171));
			this.AddElementFromMarkup(xmlNode, Localization.L(133305));
			this.AddElementFromMarkup(xmlNode, Localization.L(133439));
			this.AddElementFromMarkup(xmlNode, Localization.L(133573));
			this.AddElementFromMarkup(xmlNode, Localization.L(133707));
			this.AddElementFromMarkup(xmlNode, Localization.L(133841));
			this.AddElementFromMarkup(xmlNode, Localization.L(133975));
			this.AddElementFromMarkup(xmlNode, Localization.L(134109));
			this.AddElementFromMarkup(xmlNode, Localization.L(134243));
			this.AddElementFromMarkup(xmlNode, Localization.L(134377));
			this.AddElementFromMarkup(xmlNode, Localization.L(134511));
			this.AddElementFromMarkup(xmlNode, Localization.L(134645));
			this.AddElementFromMarkup(xmlNode, Localization.L(134779));
			this.AddElementFromMarkup(xmlNode, Localization.L(134911));
			this.AddElementFromMarkup(xmlNode, Localization.L(135045));
			this.AddElementFromMarkup(xmlNode, Localization.L(135177));
			this.AddElementFromMarkup(xmlNode, Localization.L(135307));
			this.AddElementFromMarkup(xmlNode, Localization.L(135437));
			this.AddElementFromMarkup(xmlNode, Localization.L(135567));
			this.AddElementFromMarkup(xmlNode, Localization.L(135697));
			this.AddElementFromMarkup(xmlNode, Localization.L(135827));
			this.AddElementFromMarkup(xmlNode, Localization.L(135957));
			this.AddElementFromMarkup(xmlNode, Localization.L(136087));
			this.AddElementFromMarkup(xmlNode, Localization.L(136221));
			this.AddElementFromMarkup(xmlNode, Localization.L(136355));
			this.AddElementFromMarkup(xmlNode, Localization.L(136489));
			this.AddElementFromMarkup(xmlNode, Localization.L(136623));
			this.AddElementFromMarkup(xmlNode, Localization.L(136757));
			this.AddElementFromMarkup(xmlNode, Localization.L(136891));
			this.AddElementFromMarkup(xmlNode, Localization.L(137023));
			this.AddElementFromMarkup(xmlNode, Localization.L(137153));
			this.AddElementFromMarkup(xmlNode, Localization.L(137285));
			this.AddElementFromMarkup(xmlNode, Localization.L(137417));
			this.AddElementFromMarkup(xmlNode, Localization.L(137547));
			this.AddElementFromMarkup(xmlNode, Localization.L(137677));
			this.AddElementFromMarkup(xmlNode, Localization.L(137809));
			this.AddElementFromMarkup(xmlNode, Localization.L(137943));
			this.AddElementFromMarkup(xmlNode, Localization.L(138077));
			this.AddElementFromMarkup(xmlNode, Localization.L(138207));
			this.AddElementFromMarkup(xmlNode, Localization.L(138339));
			this.AddElementFromMarkup(xmlNode, Localization.L(138471));
			this.AddElementFromMarkup(xmlNode, Localization.L(138605));
			this.AddElementFromMarkup(xmlNode, Localization.L(138739));
			this.AddElementFromMarkup(xmlNode, Localization.L(138871));
			this.AddElementFromMarkup(xmlNode, Localization.L(139003));
			this.AddElementFromMarkup(xmlNode, Localization.L(139135));
			this.AddElementFromMarkup(xmlNode, Localization.L(139269));
			this.AddElementFromMarkup(xmlNode, Localization.L(139403));
			this.AddElementFromMarkup(xmlNode, Localization.L(139535));
			this.AddElementFromMarkup(xmlNode, Localization.L(139667));
			this.AddElementFromMarkup(xmlNode, Localization.L(139799));
			this.AddElementFromMarkup(xmlNode, Localization.L(139933));
			this.AddElementFromMarkup(xmlNode, Localization.L(140067));
			this.AddElementFromMarkup(xmlNode, Localization.L(140199));
			this.AddElementFromMarkup(xmlNode, Localization.L(140331));
			this.AddElementFromMarkup(xmlNode, Localization.L(140463));
			this.AddElementFromMarkup(xmlNode, Localization.L(140597));
			this.AddElementFromMarkup(xmlNode, Localization.L(140731));
			this.AddElementFromMarkup(xmlNode, Localization.L(140863));
			this.AddElementFromMarkup(xmlNode, Localization.L(140995));
			this.AddElementFromMarkup(xmlNode, Localization.L(141127));
			this.AddElementFromMarkup(xmlNode, Localization.L(141261));
			this.AddElementFromMarkup(xmlNode, Localization.L(141395));
			this.AddElementFromMarkup(xmlNode, Localization.L(141527));
			this.AddElementFromMarkup(xmlNode, Localization.L(141659));
			this.AddElementFromMarkup(xmlNode, Localization.L(141791));
			this.AddElementFromMarkup(xmlNode, Localization.L(141925));
			this.AddElementFromMarkup(xmlNode, Localization.L(142057));
			this.AddElementFromMarkup(xmlNode, Localization.L(142191));
			this.AddElementFromMarkup(xmlNode, Localization.L(142323));
			this.AddElementFromMarkup(xmlNode, Localization.L(142455));
			this.AddElementFromMarkup(xmlNode, Localization.L(142589));
			this.AddElementFromMarkup(xmlNode, Localization.L(142725));
			this.AddElementFromMarkup(xmlNode, Localization.L(142861));
			this.AddElementFromMarkup(xmlNode, Localization.L(142993));
			this.AddElementFromMarkup(xmlNode, Localization.L(143127));
			this.AddElementFromMarkup(xmlNode, Localization.L(143263));
			this.AddElementFromMarkup(xmlNode, Localization.L(143399));
			this.AddElementFromMarkup(xmlNode, Localization.L(143535));
			this.AddElementFromMarkup(xmlNode, Localization.L(143671));
			this.AddElementFromMarkup(xmlNode, Localization.L(143807));
			this.AddElementFromMarkup(xmlNode, Localization.L(143943));
			this.AddElementFromMarkup(xmlNode, Localization.L(144079));
			this.AddElementFromMarkup(xmlNode, Localization.L(144215));
			this.AddElementFromMarkup(xmlNode, Localization.L(144351));
			this.AddElementFromMarkup(xmlNode, Localization.L(144489));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Twenty-third group: key 1360 for the first attribute value and key 144623 for the
		/// resource lookup. Its ninety-three markup strings make it the largest group.
		/// </summary>
		private void AddGroup23()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1360));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(144623)));
			this.AddElementFromMarkup(xmlNode, Localization.L(144656));
			this.AddElementFromMarkup(xmlNode, Localization.L(144894));
			this.AddElementFromMarkup(xmlNode, Localization.L(145130));
			this.AddElementFromMarkup(xmlNode, Localization.L(145366));
			this.AddElementFromMarkup(xmlNode, Localization.L(145602));
			this.AddElementFromMarkup(xmlNode, Localization.L(145838));
			this.AddElementFromMarkup(xmlNode, Localization.L(146074));
			this.AddElementFromMarkup(xmlNode, Localization.L(146310));
			this.AddElementFromMarkup(xmlNode, Localization.L(146546));
			this.AddElementFromMarkup(xmlNode, Localization.L(146782));
			this.AddElementFromMarkup(xmlNode, Localization.L(147018));
			this.AddElementFromMarkup(xmlNode, Localization.L(147254));
			this.AddElementFromMarkup(xmlNode, Localization.L(147488));
			this.AddElementFromMarkup(xmlNode, Localization.L(147720));
			this.AddElementFromMarkup(xmlNode, Localization.L(147950));
			this.AddElementFromMarkup(xmlNode, Localization.L(148180));
			this.AddElementFromMarkup(xmlNode, Localization.L(148414));
			this.AddElementFromMarkup(xmlNode, Localization.L(148646));
			this.AddElementFromMarkup(xmlNode, Localization.L(148878));
			this.AddElementFromMarkup(xmlNode, Localization.L(149110));
			this.AddElementFromMarkup(xmlNode, Localization.L(149344));
			this.AddElementFromMarkup(xmlNode, Localization.L(149576));
			this.AddElementFromMarkup(xmlNode, Localization.L(149808));
			this.AddElementFromMarkup(xmlNode, Localization.L(150038));
			this.AddElementFromMarkup(xmlNode, Localization.L(150270));
			this.AddElementFromMarkup(xmlNode, Localization.L(150502));
			this.AddElementFromMarkup(xmlNode, Localization.L(150732));
			this.AddElementFromMarkup(xmlNode, Localization.L(150962));
			this.AddElementFromMarkup(xmlNode, Localization.L(151192));
			this.AddElementFromMarkup(xmlNode, Localization.L(151422));
			this.AddElementFromMarkup(xmlNode, Localization.L(151652));
			this.AddElementFromMarkup(xmlNode, Localization.L(151880));
			this.AddElementFromMarkup(xmlNode, Localization.L(152110));
			this.AddElementFromMarkup(xmlNode, Localization.L(152340));
			this.AddElementFromMarkup(xmlNode, Localization.L(152568));
			this.AddElementFromMarkup(xmlNode, Localization.L(152794));
			this.AddElementFromMarkup(xmlNode, Localization.L(153026));
			this.AddElementFromMarkup(xmlNode, Localization.L(153252));
			this.AddElementFromMarkup(xmlNode, Localization.L(153480));
			this.AddElementFromMarkup(xmlNode, Localization.L(153712));
			this.AddElementFromMarkup(xmlNode, Localization.L(153946));
			this.AddElementFromMarkup(xmlNode, Localization.L(154178));
			this.AddElementFromMarkup(xmlNode, Localization.L(154408));
			this.AddElementFromMarkup(xmlNode, Localization.L(154638));
			this.AddElementFromMarkup(xmlNode, Localization.L(154870));
			this.AddElementFromMarkup(xmlNode, Localization.L(155100));
			this.AddElementFromMarkup(xmlNode, Localization.L(155332));
			this.AddElementFromMarkup(xmlNode, Localization.L(155562));
			this.AddElementFromMarkup(xmlNode, Localization.L(155792));
			this.AddElementFromMarkup(xmlNode, Localization.L(156024));
			this.AddElementFromMarkup(xmlNode, Localization.L(156256));
			this.AddElementFromMarkup(xmlNode, Localization.L(156488));
			this.AddElementFromMarkup(xmlNode, Localization.L(156718));
			this.AddElementFromMarkup(xmlNode, Localization.L(156948));
			this.AddElementFromMarkup(xmlNode, Localization.L(157178));
			this.AddElementFromMarkup(xmlNode, Localization.L(157410));
			this.AddElementFromMarkup(xmlNode, Localization.L(157642));
			this.AddElementFromMarkup(xmlNode, Localization.L(157876));
			this.AddElementFromMarkup(xmlNode, Localization.L(158106));
			this.AddElementFromMarkup(xmlNode, Localization.L(158338));
			this.AddElementFromMarkup(xmlNode, Localization.L(158572));
			this.AddElementFromMarkup(xmlNode, Localization.L(158806));
			this.AddElementFromMarkup(xmlNode, Localization.L(159038));
			this.AddElementFromMarkup(xmlNode, Localization.L(159270));
			this.AddElementFromMarkup(xmlNode, Localization.L(159504));
			this.AddElementFromMarkup(xmlNode, Localization.L(159738));
			this.AddElementFromMarkup(xmlNode, Localization.L(159970));
			this.AddElementFromMarkup(xmlNode, Localization.L(160202));
			this.AddElementFromMarkup(xmlNode, Localization.L(160434));
			this.AddElementFromMarkup(xmlNode, Localization.L(160668));
			this.AddElementFromMarkup(xmlNode, Localization.L(160904));
			this.AddElementFromMarkup(xmlNode, Localization.L(161140));
			this.AddElementFromMarkup(xmlNode, Localization.L(161372));
			this.AddElementFromMarkup(xmlNode, Localization.L(161606));
			this.AddElementFromMarkup(xmlNode, Localization.L(161844));
			this.AddElementFromMarkup(xmlNode, Localization.L(162082));
			this.AddElementFromMarkup(xmlNode, Localization.L(162322));
			this.AddElementFromMarkup(xmlNode, Localization.L(162558));
			this.AddElementFromMarkup(xmlNode, Localization.L(162796));
			this.AddElementFromMarkup(xmlNode, Localization.L(163040));
			this.AddElementFromMarkup(xmlNode, Localization.L(163284));
			this.AddElementFromMarkup(xmlNode, Localization.L(163528));
			this.AddElementFromMarkup(xmlNode, Localization.L(163766));
			this.AddElementFromMarkup(xmlNode, Localization.L(164006));
			this.AddElementFromMarkup(xmlNode, Localization.L(164246));
			this.AddElementFromMarkup(xmlNode, Localization.L(164490));
			this.AddElementFromMarkup(xmlNode, Localization.L(164732));
			this.AddElementFromMarkup(xmlNode, Localization.L(164976));
			this.AddElementFromMarkup(xmlNode, Localization.L(165220));
			this.AddElementFromMarkup(xmlNode, Localization.L(165464));
			this.AddElementFromMarkup(xmlNode, Localization.L(165708));
			this.AddElementFromMarkup(xmlNode, Localization.L(165952));
			this.AddElementFromMarkup(xmlNode, Localization.L(166196));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Last group: key 1367 for the first attribute value, key 166440 for the resource lookup,
		/// and ninety-two markup strings. Once it is appended the constructor returns and the tree
		/// is complete.
		/// </summary>
		private void AddGroup24()
		{
			System.Xml.XmlNode xmlNode = this.document.CreateElement(Localization.L(1664));
			this.AddAttribute(xmlNode, Localization.L(1675), Localization.L(1367));
			this.AddAttribute(xmlNode, Localization.L(1691), ResourceHelper.GetString(Localization.L(166440)));
			this.AddElementFromMarkup(xmlNode, Localization.L(166473));
			this.AddElementFromMarkup(xmlNode, Localization.L(166711));
			this.AddElementFromMarkup(xmlNode, Localization.L(166947));
			this.AddElementFromMarkup(xmlNode, Localization.L(167183));
			this.AddElementFromMarkup(xmlNode, Localization.L(167419));
			this.AddElementFromMarkup(xmlNode, Localization.L(167655));
			this.AddElementFromMarkup(xmlNode, Localization.L(167891));
			this.AddElementFromMarkup(xmlNode, Localization.L(168127));
			this.AddElementFromMarkup(xmlNode, Localization.L(168363));
			this.AddElementFromMarkup(xmlNode, Localization.L(168599));
			this.AddElementFromMarkup(xmlNode, Localization.L(168835));
			this.AddElementFromMarkup(xmlNode, Localization.L(169069));
			this.AddElementFromMarkup(xmlNode, Localization.L(169305));
			this.AddElementFromMarkup(xmlNode, Localization.L(169539));
			this.AddElementFromMarkup(xmlNode, Localization.L(169777));
			this.AddElementFromMarkup(xmlNode, Localization.L(170013));
			this.AddElementFromMarkup(xmlNode, Localization.L(170249));
			this.AddElementFromMarkup(xmlNode, Localization.L(170483));
			this.AddElementFromMarkup(xmlNode, Localization.L(170715));
			this.AddElementFromMarkup(xmlNode, Localization.L(170949));
			this.AddElementFromMarkup(xmlNode, Localization.L(171183));
			this.AddElementFromMarkup(xmlNode, Localization.L(171415));
			this.AddElementFromMarkup(xmlNode, Localization.L(171647));
			this.AddElementFromMarkup(xmlNode, Localization.L(171877));
			this.AddElementFromMarkup(xmlNode, Localization.L(172107));
			this.AddElementFromMarkup(xmlNode, Localization.L(172339));
			this.AddElementFromMarkup(xmlNode, Localization.L(172571));
			this.AddElementFromMarkup(xmlNode, Localization.L(172801));
			this.AddElementFromMarkup(xmlNode, Localization.L(173031));
			this.AddElementFromMarkup(xmlNode, Localization.L(173261));
			this.AddElementFromMarkup(xmlNode, Localization.L(173491));
			this.AddElementFromMarkup(xmlNode, Localization.L(173721));
			this.AddElementFromMarkup(xmlNode, Localization.L(173951));
			this.AddElementFromMarkup(xmlNode, Localization.L(174179));
			this.AddElementFromMarkup(xmlNode, Localization.L(174405));
			this.AddElementFromMarkup(xmlNode, Localization.L(174637));
			this.AddElementFromMarkup(xmlNode, Localization.L(174867));
			this.AddElementFromMarkup(xmlNode, Localization.L(175093));
			this.AddElementFromMarkup(xmlNode, Localization.L(175321));
			this.AddElementFromMarkup(xmlNode, Localization.L(175551));
			this.AddElementFromMarkup(xmlNode, Localization.L(175779));
			this.AddElementFromMarkup(xmlNode, Localization.L(176005));
			this.AddElementFromMarkup(xmlNode, Localization.L(176231));
			this.AddElementFromMarkup(xmlNode, Localization.L(176461));
			this.AddElementFromMarkup(xmlNode, Localization.L(176689));
			this.AddElementFromMarkup(xmlNode, Localization.L(176917));
			this.AddElementFromMarkup(xmlNode, Localization.L(177145));
			this.AddElementFromMarkup(xmlNode, Localization.L(177375));
			this.AddElementFromMarkup(xmlNode, Localization.L(177605));
			this.AddElementFromMarkup(xmlNode, Localization.L(177833));
			this.AddElementFromMarkup(xmlNode, Localization.L(178061));
			this.AddElementFromMarkup(xmlNode, Localization.L(178291));
			this.AddElementFromMarkup(xmlNode, Localization.L(178519));
			this.AddElementFromMarkup(xmlNode, Localization.L(178747));
			this.AddElementFromMarkup(xmlNode, Localization.L(178977));
			this.AddElementFromMarkup(xmlNode, Localization.L(179209));
			this.AddElementFromMarkup(xmlNode, Localization.L(179439));
			this.AddElementFromMarkup(xmlNode, Localization.L(179669));
			this.AddElementFromMarkup(xmlNode, Localization.L(179899));
			this.AddElementFromMarkup(xmlNode, Localization.L(180131));
			this.AddElementFromMarkup(xmlNode, Localization.L(180361));
			this.AddElementFromMarkup(xmlNode, Localization.L(180591));
			this.AddElementFromMarkup(xmlNode, Localization.L(180821));
			this.AddElementFromMarkup(xmlNode, Localization.L(181053));
			this.AddElementFromMarkup(xmlNode, Localization.L(181287));
			this.AddElementFromMarkup(xmlNode, Localization.L(181515));
			this.AddElementFromMarkup(xmlNode, Localization.L(181745));
			this.AddElementFromMarkup(xmlNode, Localization.L(181977));
			this.AddElementFromMarkup(xmlNode, Localization.L(182209));
			this.AddElementFromMarkup(xmlNode, Localization.L(182439));
			this.AddElementFromMarkup(xmlNode, Localization.L(182669));
			this.AddElementFromMarkup(xmlNode, Localization.L(182899));
			this.AddElementFromMarkup(xmlNode, Localization.L(183131));
			this.AddElementFromMarkup(xmlNode, Localization.L(183365));
			this.AddElementFromMarkup(xmlNode, Localization.L(183601));
			this.AddElementFromMarkup(xmlNode, Localization.L(183831));
			this.AddElementFromMarkup(xmlNode, Localization.L(184063));
			this.AddElementFromMarkup(xmlNode, Localization.L(184299));
			this.AddElementFromMarkup(xmlNode, Localization.L(184535));
			this.AddElementFromMarkup(xmlNode, Localization.L(184773));
			this.AddElementFromMarkup(xmlNode, Localization.L(185007));
			this.AddElementFromMarkup(xmlNode, Localization.L(185243));
			this.AddElementFromMarkup(xmlNode, Localization.L(185485));
			this.AddElementFromMarkup(xmlNode, Localization.L(185727));
			this.AddElementFromMarkup(xmlNode, Localization.L(185969));
			this.AddElementFromMarkup(xmlNode, Localization.L(186205));
			this.AddElementFromMarkup(xmlNode, Localization.L(186443));
			this.AddElementFromMarkup(xmlNode, Localization.L(186681));
			this.AddElementFromMarkup(xmlNode, Localization.L(186923));
			this.AddElementFromMarkup(xmlNode, Localization.L(187165));
			this.AddElementFromMarkup(xmlNode, Localization.L(187407));
			this.AddElementFromMarkup(xmlNode, Localization.L(187649));
			System.Xml.XmlNode newChild = this.rootElement.AppendChild(xmlNode);
		}

		/// <summary>
		/// Returns the one node matched by an XPath expression built from elementName and
		/// attributeValue, and returns null in every other case. No match, several matches and an
		/// expression that fails to evaluate all land in the catch block. A null result therefore
		/// does not only mean "not found". Example: if exactly one node carries the given value,
		/// that node is returned; if two do, the result is null.
		/// </summary>
		public System.Xml.XmlNode FindNode(string elementName, string attributeValue)
		{
			System.Xml.XmlNode result;
			try
			{
				string text = "";
				// The query is plain concatenation: fragment 1552, then elementName, then
				// fragments 187891 and 187896, attributeValue, and 187891 again. Both arguments
				// are inserted verbatim, so callers must pass values that fit the expression as
				// written.
				text = text + Localization.L(1552) + elementName;
				text = text + Localization.L(187891) + Localization.L(187896) + attributeValue;
				text = text + Localization.L(187891);
				// Evaluated against the whole document. An expression the XPath engine rejects
				// throws here and is handled exactly like a failed lookup.
				System.Xml.XmlNodeList xmlNodeList = this.document.SelectNodes(text);
				// The resource text from key 187923 becomes the exception message. The catch below
				// records only the stack trace, so that message reaches neither the log nor the
				// caller.
				if (xmlNodeList.Count < 1)
				{
					throw new System.Exception(ResourceHelper.GetString(Localization.L(187923)));
				}
				// More than one match is a failure rather than a reason to return the first. The
				// lookup is therefore only useful where the value is unique among the matching
				// elements.
				if (xmlNodeList.Count > 1)
				{
					throw new System.Exception(ResourceHelper.GetString(Localization.L(187980)));
				}
				// Exactly one match reaches here. The node is still attached to the document, so
				// changes made through it appear in Document.
				result = xmlNodeList[0];
			}
			catch (System.Exception ex)
			{
				// Logged with LoggingType.Error and this instance as the source. Only the stack
				// trace is recorded.
				Logging.Log(this, ex.StackTrace, LoggingType.Error);
				// null is the single failure signal returned to callers.
				result = null;
			}
			return result;
		}

		/// <summary>
		/// Returns the same XmlDocument instance the builder owns, not a copy, so edits by a caller
		/// change what later FindNode calls see.
		/// </summary>
		public System.Xml.XmlDocument Document
		{
			get
			{
				return this.document;
			}
		}
	}
}
