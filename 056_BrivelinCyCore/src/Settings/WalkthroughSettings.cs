/*
 * Holds six walkthrough values as plain doubles. They start from the field initializers and can be
 * overwritten from a configuration category by ReadDefaults or from a serialization stream.
 * WriteDefaults stores them back into the category and persists it. The copy constructor and Clone
 * both copy the values through CopyValuesTo. Serialization and configuration use the same key
 * names, so a new value needs entries in the deserializing constructor, GetObjectData,
 * ReadDefaults, WriteDefaults and CopyValuesTo.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The settings of the walkthrough mode of a 3D view: speeds of moving and turning, the speed-up
	/// with the shift key, the height step per mouse pixel and the initial height of the eye.
	/// </summary>
	[Serializable]
	public class WalkthroughSettings : BaseProperties, ICyDialogPageProvider, ICyDialogDefaultsProvider
	{
		/// <summary>
		/// These initializers are the values in effect until a configuration or a stream supplies
		/// others.
		/// </summary>
		private double movementSpeed = 2.5;
		private double rotationSpeed = 0.75;
		private double rotationSensitivity = 1.0;
		private double shiftSpeedupFactor = 3.0;
		private double elevationPerPixel = 0.1;
		private double initialEyeHeight = 1.7;

		public WalkthroughSettings()
			: base(typeof(BView3D), 0)
		{
		}

		public WalkthroughSettings(WalkthroughSettings source)
			: base(source)
		{
			// base(source) copies only the base state; the six values come from CopyValuesTo,
			// which also runs the base copy once more.
			source.CopyValuesTo(this);
		}

		protected WalkthroughSettings(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// SerializationInfo.GetDouble throws when a key is missing, so a stream written
			// without any one of these names cannot be read back.
			this.movementSpeed = info.GetDouble("MovementSpeed");
			this.rotationSpeed = info.GetDouble("RotationSpeed");
			this.rotationSensitivity = info.GetDouble("RotationSensitivity");
			this.shiftSpeedupFactor = info.GetDouble("ShiftSpeedupFactor");
			this.elevationPerPixel = info.GetDouble("ElevationPerPixel");
			this.initialEyeHeight = info.GetDouble("InitialEyeHeight");
		}

		/// <summary>Speed of moving (m/s).</summary>
		public double MovementSpeed
		{
			get { return this.movementSpeed; }
			set { this.movementSpeed = value; }
		}

		/// <summary>Speed of turning (degree/s).</summary>
		public double RotationSpeed
		{
			get { return this.rotationSpeed; }
			set { this.rotationSpeed = value; }
		}

		public double RotationSensitivity
		{
			get { return this.rotationSensitivity; }
			set { this.rotationSensitivity = value; }
		}

		/// <summary>The factor moving and turning speed up by while shift is held.</summary>
		public double ShiftSpeedupFactor
		{
			get { return this.shiftSpeedupFactor; }
			set { this.shiftSpeedupFactor = value; }
		}

		/// <summary>The height step per pixel of mouse movement (m).</summary>
		public double ElevationPerPixel
		{
			get { return this.elevationPerPixel; }
			set { this.elevationPerPixel = value; }
		}

		/// <summary>The height of the eye above the floor when the walkthrough starts (m).</summary>
		public double InitialEyeHeight
		{
			get { return this.initialEyeHeight; }
			set { this.initialEyeHeight = value; }
		}

		/// <summary>
		/// With no args no page is added and false is returned. Otherwise the page goes under the
		/// parent node when there is one, else at the top level of the container.
		/// </summary>
		public bool AddDialogPages(CyDialogPageArgs args)
		{
			if (args == null)
			{
				return false;
			}
			WalkthroughSettingsPage page = new WalkthroughSettingsPage();
			page.SetDataReference(this);
			if (args.ParentPageNode != null)
			{
				args.ParentPageNode.PageNodes.Add(page);
			}
			else
			{
				args.PageContainer.PageNodes.Add(page);
			}
			return true;
		}

		/// <summary>
		/// Each key falls back to the current value, so missing keys leave fields as they are. For
		/// example, a category holding only MovementSpeed = 4 changes that field alone. Without a
		/// category, nothing changes and false is returned.
		/// </summary>
		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			this.movementSpeed = category.GetValue<double>("MovementSpeed", this.movementSpeed);
			this.rotationSpeed = category.GetValue<double>("RotationSpeed", this.rotationSpeed);
			this.rotationSensitivity = category.GetValue<double>("RotationSensitivity", this.rotationSensitivity);
			this.shiftSpeedupFactor = category.GetValue<double>("ShiftSpeedupFactor", this.shiftSpeedupFactor);
			this.elevationPerPixel = category.GetValue<double>("ElevationPerPixel", this.elevationPerPixel);
			this.initialEyeHeight = category.GetValue<double>("InitialEyeHeight", this.initialEyeHeight);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			// All six values are set before one PersistChanges call, whose result is returned.
			category.SetValue("MovementSpeed", this.movementSpeed);
			category.SetValue("RotationSpeed", this.rotationSpeed);
			category.SetValue("RotationSensitivity", this.rotationSensitivity);
			category.SetValue("ShiftSpeedupFactor", this.shiftSpeedupFactor);
			category.SetValue("ElevationPerPixel", this.elevationPerPixel);
			category.SetValue("InitialEyeHeight", this.initialEyeHeight);
			return category.Configuration.PersistChanges();
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			WalkthroughSettings target = destination as WalkthroughSettings;
			// For a target of another type, or for this object itself, only the base copy happens.
			if (target == null || target == this)
			{
				return;
			}
			target.movementSpeed = this.movementSpeed;
			target.rotationSpeed = this.rotationSpeed;
			target.rotationSensitivity = this.rotationSensitivity;
			target.shiftSpeedupFactor = this.shiftSpeedupFactor;
			target.elevationPerPixel = this.elevationPerPixel;
			target.initialEyeHeight = this.initialEyeHeight;
		}

		public override object Clone()
		{
			return new WalkthroughSettings(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("MovementSpeed", this.movementSpeed);
			info.AddValue("RotationSpeed", this.rotationSpeed);
			info.AddValue("RotationSensitivity", this.rotationSensitivity);
			info.AddValue("ShiftSpeedupFactor", this.shiftSpeedupFactor);
			info.AddValue("ElevationPerPixel", this.elevationPerPixel);
			info.AddValue("InitialEyeHeight", this.initialEyeHeight);
		}
	}
}
