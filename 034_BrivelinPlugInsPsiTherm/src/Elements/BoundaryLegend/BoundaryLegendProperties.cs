using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Brivelin.PlugIns.PsiTherm.Elements.BoundaryLegend
{
	/// <summary>
	/// Lettering of the boundary condition legend: height of its texts, width of the symbol in front of each text and
	/// the distance between two rows.
	/// </summary>
	[Serializable]
	public class BoundaryLegendProperties : AECProperties, ICloneable, ISerializable, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region fields

		private double textHeight = 0.05;

		private double symbolWidth = 0.1;

		private double rowDistance = 0.08;

		#endregion fields

		#region ctor

		public BoundaryLegendProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		public BoundaryLegendProperties(BoundaryLegendProperties source)
			: base(source)
		{
			Copy(source);
		}

		protected BoundaryLegendProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			try
			{
				textHeight = info.GetDouble("TextHeight");
				symbolWidth = info.GetDouble("SymbolWidth");
				rowDistance = info.GetDouble("RowDistance");
			}
			catch
			{
				//Default is assigned if no data was stored.
			}
		}

		#endregion ctor

		#region properties

		/// <summary>Height of the legend texts.</summary>
		public double TextHeight
		{
			get { return textHeight; }
			set { textHeight = value; }
		}

		/// <summary>Width of the symbol in front of each text.</summary>
		public double SymbolWidth
		{
			get { return symbolWidth; }
			set { symbolWidth = value; }
		}

		/// <summary>Distance between two rows.</summary>
		public double RowDistance
		{
			get { return rowDistance; }
			set { rowDistance = value; }
		}

		#endregion properties

		#region methods

		private void Copy(BoundaryLegendProperties source)
		{
			textHeight = source.textHeight;
			symbolWidth = source.symbolWidth;
			rowDistance = source.rowDistance;
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("TextHeight", textHeight);
			info.AddValue("SymbolWidth", symbolWidth);
			info.AddValue("RowDistance", rowDistance);
		}

		public override object Clone()
		{
			return new BoundaryLegendProperties(this);
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (destination == this)
			{
				return;
			}
			BoundaryLegendProperties dest = destination as BoundaryLegendProperties;
			if (dest == null)
			{
				throw new BaseArgumentException("destination must be castable into a BoundaryLegendProperties", "destination");
			}
			base.CopyValuesTo(destination);
			dest.Copy(this);
		}

		#endregion methods

		#region ICyDialogPageProvider Member

		public bool AddDialogPages(CyDialogPageArgs args)
		{
			AddDialogPagesEventArgs eventargs = new AddDialogPagesEventArgs(args);
			FireAddingDialogPages(eventargs);
			FireAddedDialogPages(eventargs);
			return true;
		}

		#endregion ICyDialogPageProvider Member

		#region ICyDialogDefaultsProvider Member

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			try
			{
				CyConfigCategory configCategory = eventArgs.ConfigCategory;
				if (configCategory == null)
				{
					return false;
				}
				Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "TextHeight", ref textHeight);
				Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "SymbolWidth", ref symbolWidth);
				Utils.PsiThermUtils.GetConfigValueDouble(configCategory, "RowDistance", ref rowDistance);
				return true;
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception.StackTrace, LoggingType.Error);
				return false;
			}
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			try
			{
				CyConfigCategory configCategory = eventArgs.ConfigCategory;
				if (configCategory == null)
				{
					return false;
				}
				Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "TextHeight", textHeight);
				Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "SymbolWidth", symbolWidth);
				Utils.PsiThermUtils.SetConfigValueDouble(configCategory, "RowDistance", rowDistance);
				return true;
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception.StackTrace, LoggingType.Error);
				return false;
			}
		}

		#endregion ICyDialogDefaultsProvider Member
	}
}
