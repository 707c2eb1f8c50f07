using System;
using System.Runtime.Serialization;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PrilaZo.Configuration;

namespace Brivelin.PlugIns.PsiTherm.Elements
{
	/// <summary>
	/// Properties of a PsiTherm element with dialog pages and defaults: copying onto properties of the same kind, the dialog
	/// pages and reading and writing the defaults are done here; the derived properties copy, read and write their own values.
	/// </summary>
	[Serializable]
	public abstract class PsiThermProperties : AECProperties, ICloneable, ISerializable, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		#region ctor

		protected PsiThermProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		protected PsiThermProperties(PsiThermProperties source)
			: base(source)
		{
		}

		protected PsiThermProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
		}

		#endregion ctor

		#region methods

		/// <summary>
		/// Copies the values of the derived class from source, properties of the same kind.
		/// </summary>
		protected virtual void Copy(PsiThermProperties source)
		{
		}

		/// <summary>
		/// Copies the base values and then the values of the derived class. A null destination throws,
		/// copying onto itself does nothing.
		/// </summary>
		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}
			if (object.ReferenceEquals(destination, this))
			{
				return;
			}
			PsiThermProperties dest = destination as PsiThermProperties;
			if (dest == null || !GetType().IsInstanceOfType(destination))
			{
				throw new BaseArgumentException("destination must be castable into a " + GetType().Name, "destination");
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

		/// <summary>
		/// Reads the values from the category; false when there is none or reading fails.
		/// </summary>
		public virtual bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			try
			{
				CyConfigCategory configCategory = eventArgs.ConfigCategory;
				if (configCategory == null)
				{
					return false;
				}
				ReadConfig(configCategory);
				return true;
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception.StackTrace, LoggingType.Error);
				return false;
			}
		}

		/// <summary>
		/// Writes the values that <see cref="ReadDefaults"/> reads; false without a category or when writing fails.
		/// </summary>
		public virtual bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			try
			{
				CyConfigCategory configCategory = eventArgs.ConfigCategory;
				if (configCategory == null)
				{
					return false;
				}
				WriteConfig(configCategory);
				return true;
			}
			catch (Exception exception)
			{
				Logging.Log(this, exception.StackTrace, LoggingType.Error);
				return false;
			}
		}

		/// <summary>
		/// Reads the values of the derived class from the category.
		/// </summary>
		protected virtual void ReadConfig(CyConfigCategory configCategory)
		{
		}

		/// <summary>
		/// Writes the values of the derived class into the category.
		/// </summary>
		protected virtual void WriteConfig(CyConfigCategory configCategory)
		{
		}

		#endregion ICyDialogDefaultsProvider Member
	}
}
