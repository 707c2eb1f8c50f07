using System;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace evrilix.ListLabel14
{
	/// <summary>
	/// The ListLabelWebViewer can be used to embed the List &amp; Label Web Viewer into a Web Form.
	/// </summary>
	[DefaultProperty("FileURL"),
		ToolboxData("<{0}:ListLabelWebViewer runat=server></{0}:ListLabelWebViewer>")]
	public class ListLabelWebViewer : WebControl
	{
		/// <summary>
		/// Creates a new instance of the ListLabelWebViewer class.
		/// </summary>
		public ListLabelWebViewer()
		{
			// Runs on every construction, but ViewState is not yet restored here, so defaults are
			// written each time and any posted-back values overwrite them later.
			if (ViewState["IsInit"] == null)
			{
				// Initialized default values
				ViewState["FileURL"] = "";
				// These defaults differ from some DefaultValue attributes below, such as the
				// ActiveX text, so the designer may persist values that match neither.
				ViewState["CabFileURL"] = "cmll14v.cab";
				ViewState["CabFileVersion"] = "14,0,0,0";
				ViewState["ActiveXNotSupportedText"] = "<p>ActiveX support disabled. Unable to show plugin...</p>";
				ViewState["ToolBarEnabled"] = true;
				ViewState["Width"] = (Unit) 400;
				ViewState["Height"] = (Unit) 300;
				// Marks the defaults as written; every getter below casts ViewState entries
				// directly and would fail on a missing key.
				ViewState["IsInit"] = true;
				ViewState["ShowThumbnails"] = true;
			}
		}

		/// <summary>
		/// URL to a List &amp; Label file (*.LL)
		/// </summary>
		[Category("Viewer"),
			DefaultValue(""),
			Description("URL to a List & Label file (*.LL)"),
			PersistenceMode(PersistenceMode.Attribute)]
		public string FileURL
		{
			get
			{
				// Returns whatever was stored, so a null assigned here is rendered later as an
				// empty attribute value.
				return (string) ViewState["FileURL"];
			}
			set
			{
				ViewState["FileURL"] = value;
			}
		}

		/// <summary>
		/// URL to the Viewer CAB file
		/// </summary>
		[Category("Viewer"),
			DefaultValue("cmll14v.cab"),
			Description("URL to the Viewer CAB file"),
			PersistenceMode(PersistenceMode.Attribute)]
		public string CabFileURL
		{
			get
			{
				return (string) ViewState["CabFileURL"];
			}
			set
			{
				ViewState["CabFileURL"] = value;
			}
		}

		/// <summary>
		/// Version of the Viewer CAB file
		/// </summary>
		[Category("Viewer"),
			DefaultValue("14,0,0,0"),
			Description("Version of the Viewer CAB file"),
			PersistenceMode(PersistenceMode.Attribute)]
		public string CabFileVersion
		{
			get
			{
				return (string) ViewState["CabFileVersion"];
			}
			set
			{
				ViewState["CabFileVersion"] = value;
			}
		}

		/// <summary>
		/// Text showed in the browser if ActiveX support is disabled
		/// </summary>
		[Category("Viewer"),
			DefaultValue("<p>It seems as if you have ActiveX support disabled in your Browser's security page.</p>"),
			Description("Text showed in the browser if ActiveX support is disabled"),
			PersistenceMode(PersistenceMode.Attribute)]
		public string ActiveXNotSupportedText
		{
			get
			{
				return (string) ViewState["ActiveXNotSupportedText"];
			}
			set
			{
				ViewState["ActiveXNotSupportedText"] = value;
			}
		}

		/// <summary>
		/// Width of the List &amp; Label WebViewer
		/// </summary>
		[Category("Appearance"),
			DefaultValue("400"),
			PersistenceMode(PersistenceMode.Attribute)]
		public override Unit Width
		{
			get
			{
				// Overrides the base Width so the value lives under this control's own ViewState
				// key; an unboxing cast fails if the entry is missing.
				return (Unit) ViewState["Width"];
			}
			set
			{
				ViewState["Width"] = value;
			}
		}

		/// <summary>
		/// Height of the List &amp; Label WebViewer
		/// </summary>
		[Category("Appearance"),
			DefaultValue("300"),
			PersistenceMode(PersistenceMode.Attribute)]
		public override Unit Height
		{
			get
			{
				return (Unit) ViewState["Height"];
			}
			set
			{
				ViewState["Height"] = value;
			}
		}

		/// <summary>
		/// Specify if the Toolbar of the List &amp; Label WebViewer should be enabled
		/// </summary>
		[Category("Appearance"),
			DefaultValue(true),
			PersistenceMode(PersistenceMode.Attribute)]
		public bool ToolBarEnabled
		{
			get
			{
				return (bool) ViewState["ToolBarEnabled"];
			}
			set
			{
				ViewState["ToolBarEnabled"] = value;
			}
		}

		/// <summary>
		/// Specify if the thumbnails should be displayed in the Print Preview window of the List &amp; Label WebViewer.
		/// </summary>
		[Category("Appearance"),
			DefaultValue(true),
			PersistenceMode(PersistenceMode.Attribute)]
		public bool ShowThumbnails
		{
			get
			{
				return (bool) ViewState["ShowThumbnails"];
			}
			set
			{
				ViewState["ShowThumbnails"] = value;
			}
		}

		/// <summary>
		/// Renders the control to the specified HTML writer.
		/// </summary>
		/// <param name="writer">The output stream that renders HTML content to the client.</param>
		protected override void Render(HtmlTextWriter writer)
		{
			// Built by plain concatenation, so ID, CSS class, URLs and text values go into the
			// markup unescaped; a quote in any of them ends the attribute early.
			string html = "";

			html = html + "<object \n";
			html = html + " id=\"" + ID + "\"\n";
			html = html + " name=\"" + ID + "\"\n";
			// Fixed class identifier of the viewer plug-in; the browser picks the component by
			// this value, so it must not change.
			html = html + " classid=\"CLSID:28EBE213-E7C7-11D0-B183-0040E994B585\"\n";
			// The "#version=" suffix tells the browser which CAB version to install, e.g.
			// "cmll14v.cab#version=14,0,0,0".
			html = html + " codebase=\"" + CabFileURL + "#version=" + CabFileVersion + "\"\n";
			// Unit values are formatted with ToString, e.g. 400 pixels renders as "400px".
			html = html + " border=\"" + BorderWidth + "\"\n";
			html = html + " width=\"" + Width + "\"\n";
			html = html + " height=\"" + Height + "\"\n";
			html = html + " class=\"" + CssClass + "\"\n";
			html = html + ">\n";
			html = html + "\n";
			html = html + " <param name=\"FileURL\" value=\"" + FileURL + "\">\n";
			// The exit button is always hidden because the viewer sits inside a page.
			html = html + " <param name=\"ShowExitButton\" value=\"False\">\n";
			// Booleans are written as "True"/"False" text because that is the form the plug-in
			// parameters take here.
			html = html + " <param name=\"ToolbarEnabled\" value=\"" + (ToolBarEnabled ? "True" : "False") + "\">\n";
			html = html + " <param name=\"ShowThumbnails\" value=\"" + (ShowThumbnails ? "True" : "False") + "\">\n";
			html = html + " <param name=\"Enabled\" value=\"" + (Enabled ? "True" : "False") + "\">\n";
			html = html + ActiveXNotSupportedText + "\n";
			html = html + "</object>\n";

			writer.Write(html);
		}
	}
}
