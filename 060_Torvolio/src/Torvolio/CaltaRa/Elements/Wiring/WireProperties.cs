/*
 * Holds the settings of one wire: whether its first and last points follow the connected elements,
 * the identifier of its wiring type, and its line style. It moves these settings between dialogs,
 * configuration defaults and binary serialization. The parameterless, copy and deserialization
 * constructors each set the same four fields. A missing or unknown wiring type falls back to the
 * first globally registered wire type, or to an empty string when none is registered.
 * WirePropertiesPage edits an instance through AddDialogPages, and WiredElement hands one to each
 * BaseWire it creates.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Attributes;
using Torvolio.PrilaZo.Configuration;
using Torvolio.CyGUI.Base;
using Torvolio.CyGUI.Drawing;
using Torvolio.CyCore;

namespace Torvolio.CaltaRa.Elements.Wiring
{
	/// <summary>
	/// Summary description for WireProperties.
	/// </summary>
	[Serializable]
	public class WireProperties : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region constructors/destructors

		public WireProperties() : base(typeof(BaseWire), 0)
		{
			// Both auto-adjust flags start on, so RebuildWire keeps moving a new wire's end points
			// to the connected elements until the user switches this off.
			m_autoAdjustSourcePos = true;
			m_autoAdjustTargetPos = true;
			m_wiringType = DefaultWiringType;
			m_lineProps = new LineProperties();
		}

		/// <summary>
		/// Copy ctor: the line properties get a fresh instance before copying, and copyAll=true
		/// replaces it with a clone of the source's line properties.
		/// </summary>
		public WireProperties(WireProperties source) : base(source)
		{
            // ReSharper disable once HeuristicUnreachableCode
            if (source == null) throw new BaseArgumentNullException("source", "Trying to initialize a 'WireProperties' object using a null reference.");
			m_lineProps = new LineProperties();
			// Passing true goes straight to the private overload, so the public override's type
			// check and self-copy guard are not involved here.
			source.CopyValuesTo(this, true);
		}

		/// <summary>
		/// Ctor, which will be called by .NET for deserializing an object. Is only needed if class implements <see cref="ISerializable"/>.
		/// </summary>
		protected WireProperties(SerializationInfo info, StreamingContext context) : base(info, context)
		{
			m_autoAdjustSourcePos = info.GetBoolean("autoAdjustSourcePos");
			m_autoAdjustTargetPos = info.GetBoolean("autoAdjustTargetPos");
			// A stream without a wiringType entry makes GetString throw, and the catch then uses
			// the default type so such data still loads.
			try
			{
				m_wiringType = info.GetString("wiringType");
			}
			catch
			{
				m_wiringType = DefaultWiringType;
			}
			// Line properties have no fallback, so a stream lacking the LineProps entry fails to
			// deserialize.
			m_lineProps = (LineProperties)info.GetValue("LineProps", typeof(LineProperties));
		}

		#endregion

		#region overrides of CyAnnotateDialogData class

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null) throw new BaseArgumentNullException("destination");
			// Copying an object onto itself does nothing.
			if (destination == this) return;
			// ReSharper disable once AssignNullToNotNullAttribute
			WireProperties target = destination as WireProperties;
			if (target == null) throw new BaseArgumentException("Parameter 'destination' is not of type 'WireProperties'.");
			// The public path passes false, so the destination keeps its own LineProperties object
			// and only its values are overwritten; anything holding that object, such as a preview
			// control, sees the new values.
			CopyValuesTo(target, false);
		}

		/// <summary>
		/// Hook to add dialog pages.
		/// </summary>
		/// <param name="args"></param>
		/// <returns>true if pages were added, otherwise false.</returns>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null) return false;
			WirePropertiesPage page = new WirePropertiesPage();
			page.SetDataReference(this);
			page.ListImage = ResourceHelper.LoadBitmap("imgWiring32");
			page.TreeImage = ResourceHelper.LoadBitmap("imgWiring16");
			// The page is nested under the given parent node when there is one, otherwise it is
			// added at the container's top level.
			if (args.ParentPageNode != null)    args.ParentPageNode.PageNodes.Add(page);
			else                                args.PageContainer.PageNodes.Add(page);
			return true;
		}

		#endregion

		#region overrides of CyPropertySetDialogData class

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null) return false;
			// Missing keys fall back to true, true and the default wiring type, the same values
			// the parameterless constructor uses.
			m_autoAdjustSourcePos = category.GetValue<bool>("autoAdjustSourcePos", true);
			m_autoAdjustTargetPos = category.GetValue<bool>("autoAdjustTargetPos", true);
			m_wiringType = category.GetValue<string>("wiringType", DefaultWiringType);
			m_lineProps.ReadDefaults(eventArgs);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null) return false;
			category.SetValue("autoAdjustSourcePos", m_autoAdjustSourcePos);
			category.SetValue("autoAdjustTargetPos", m_autoAdjustTargetPos);
			category.SetValue("wiringType", m_wiringType);
			// The three own values are written first in any case; the returned result reflects
			// only the write of the line properties.
			return m_lineProps.WriteDefaults(eventArgs);
		}
		
		#region implementation of ICloneable

		public override object Clone()
		{
			// Goes through the copy constructor, so the clone gets its own clone of the line
			// properties instead of sharing them.
			return new WireProperties(this);
		}

		#endregion

		#endregion

		#region serialize & deserialize

		/// <summary>
		/// Get object data needed for serialization.
		/// </summary>
		/// <param name="info"></param>
		/// <param name="context"></param>
		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			// These keys must match the ones the deserialization constructor reads; note that
			// "LineProps" is capitalized differently from the others.
			info.AddValue("autoAdjustSourcePos", m_autoAdjustSourcePos);
			info.AddValue("autoAdjustTargetPos", m_autoAdjustTargetPos);
			info.AddValue("wiringType", m_wiringType);
			info.AddValue("LineProps", m_lineProps);
		}

		#endregion

		#region properties

		public bool AutoAdjustSourcePos
		{
			get { return m_autoAdjustSourcePos; }
			set { m_autoAdjustSourcePos = value; }
		}

		public bool AutoAdjustTargetPos
		{
			get { return m_autoAdjustTargetPos; }
			set { m_autoAdjustTargetPos = value; }
		}

		public string WiringType
		{
			get { return m_wiringType; }
			set { m_wiringType = value; }
		}

		[AssignableProperty(typeof(ResourceHelper), "strLineProperties")]
		public LineProperties LineProps
		{
			get { return m_lineProps; }
			set { m_lineProps = value; }
		}

		#endregion

		#region methods

		private static string DefaultWiringType
		{
			get
			{
				// With no wire types registered the default is an empty string; otherwise it is
				// the identifier of the first registered type.
				if (BaseWire.GlobalWireTypes.Count <= 0) return String.Empty;
				return BaseWire.GlobalWireTypes[0].Identifier;
			}
		}

		public void ValidateWiringType()
		{
			// Resets a null, empty or unregistered identifier to the default, for example an
			// identifier that is no longer in the global list.
			if (string.IsNullOrEmpty(m_wiringType) || !BaseWire.GlobalWireTypes.ContainsIdentifier(m_wiringType))
			{
				m_wiringType = DefaultWiringType;
			}
		}

		/// <summary>
		/// copyAll=true gives the destination a clone of the line properties; copyAll=false copies
		/// them into the destination's existing LineProps.
		/// </summary>
		private void CopyValuesTo(WireProperties destination, bool copyAll)
		{
			destination.m_autoAdjustSourcePos = m_autoAdjustSourcePos;
			destination.m_autoAdjustTargetPos = m_autoAdjustTargetPos;
			destination.m_wiringType = m_wiringType;

			if (!copyAll)
			{
				((CyDialogData)m_lineProps).CopyValuesTo(destination.LineProps);
			}
			else if (m_lineProps != null)
			{
				// If the source has no line properties, the destination keeps the instance it
				// already has.
				destination.m_lineProps = (LineProperties)m_lineProps.Clone();
			}
		}

		#endregion

		#region member variables

		// advanced properties
		private bool m_autoAdjustSourcePos, m_autoAdjustTargetPos;
		private string m_wiringType;
		private LineProperties m_lineProps;

		#endregion
	}
}
