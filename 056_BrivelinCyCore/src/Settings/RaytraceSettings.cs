/*
 * Holds the raytracer options of a 3D view and moves them between four places: a renderer
 * (ApplyToRenderer), the configuration (ReadDefaults and WriteDefaults), another instance
 * (CopyValuesTo, the copy constructor and Clone) and a serialization stream (GetObjectData and the
 * serialization constructor). Each of these paths handles the same thirteen fields, so a new field
 * must be added to all of them. The key strings must also match between ReadDefaults and
 * WriteDefaults, and between GetObjectData and the serialization constructor. The field
 * initializers give the values used until a configuration, copy or stream supplies others.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyVisu.Public;
using Torvolio.Preview;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Settings
{
	/// <summary>
	/// The settings of the raytracer of a 3D view: antialiasing, ambient occlusion, environment
	/// lighting, soft shadows and panorama; <see cref="ApplyToRenderer"/> hands them to an image
	/// renderer before it renders.
	/// </summary>
	[Serializable]
	public class RaytraceSettings : BaseProperties, ICyDialogDefaultsProvider
	{
		private AntialiasMode antialiasMode = AntialiasMode.Middle;
		/// <summary>
		/// The four feature switches (ambient occlusion, environment lighting, smooth shadows,
		/// panorama) start false. Their intensity, distance and sample fields still carry defaults,
		/// so switching one on has usable values at once.
		/// </summary>
		private bool ambientOcclusion;
		private double ambientOcclusionIntensity = 1.0;
		private bool ambientOcclusionShadowing = true;
		private double ambientOcclusionDistance = 1.0;
		private int ambientOcclusionSamples = 16;
		private bool environmentLighting;
		private int environmentLightingSamples = 16;
		private double environmentLightingIntensity = 1.0;
		private bool environmentLightingShadows = true;
		private bool smoothShadows;
		private int shadowSampleCount = 8;
		private bool panorama;

		/// <summary>
		/// Every raytracer value comes from the field initializers; the base receives the 3D view
		/// type and zero.
		/// </summary>
		public RaytraceSettings()
			: base(typeof(BView3D), 0)
		{
		}

		public RaytraceSettings(RaytraceSettings source)
			: base(source)
		{
			// The base copy constructor runs first. CopyValuesTo then calls base.CopyValuesTo
			// again and copies the thirteen fields.
			source.CopyValuesTo(this);
		}

		protected RaytraceSettings(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// The mode is read back as the enum type because GetObjectData adds it as the enum,
			// unlike the configuration, which holds it as an int. A key missing from the stream
			// makes SerializationInfo throw, so these names must stay in step with GetObjectData.
			this.antialiasMode = (AntialiasMode)info.GetValue("AntialiasMode", typeof(AntialiasMode));
			this.ambientOcclusion = info.GetBoolean("AmbientOcclusion");
			this.ambientOcclusionIntensity = info.GetDouble("AmbientOcclusionIntensity");
			this.ambientOcclusionShadowing = info.GetBoolean("AmbientOcclusionShadowing");
			this.ambientOcclusionDistance = info.GetDouble("AmbientOcclusionDistance");
			this.ambientOcclusionSamples = info.GetInt32("AmbientOcclusionSamples");
			this.environmentLighting = info.GetBoolean("EnvironmentLighting");
			this.environmentLightingSamples = info.GetInt32("EnvironmentLightingSamples");
			this.environmentLightingIntensity = info.GetDouble("EnvironmentLightingIntensity");
			this.environmentLightingShadows = info.GetBoolean("EnvironmentLightingShadows");
			this.smoothShadows = info.GetBoolean("SmoothShadows");
			this.shadowSampleCount = info.GetInt32("ShadowSampleCount");
			this.panorama = info.GetBoolean("Panorama");
		}

		public AntialiasMode AntialiasMode { get { return this.antialiasMode; } set { this.antialiasMode = value; } }
		public bool AmbientOcclusion { get { return this.ambientOcclusion; } set { this.ambientOcclusion = value; } }
		public double AmbientOcclusionIntensity { get { return this.ambientOcclusionIntensity; } set { this.ambientOcclusionIntensity = value; } }
		public bool AmbientOcclusionShadowing { get { return this.ambientOcclusionShadowing; } set { this.ambientOcclusionShadowing = value; } }
		public double AmbientOcclusionDistance { get { return this.ambientOcclusionDistance; } set { this.ambientOcclusionDistance = value; } }
		public int AmbientOcclusionSamples { get { return this.ambientOcclusionSamples; } set { this.ambientOcclusionSamples = value; } }
		public bool EnvironmentLighting { get { return this.environmentLighting; } set { this.environmentLighting = value; } }
		public int EnvironmentLightingSamples { get { return this.environmentLightingSamples; } set { this.environmentLightingSamples = value; } }
		public double EnvironmentLightingIntensity { get { return this.environmentLightingIntensity; } set { this.environmentLightingIntensity = value; } }
		public bool EnvironmentLightingShadows { get { return this.environmentLightingShadows; } set { this.environmentLightingShadows = value; } }
		public bool SmoothShadows { get { return this.smoothShadows; } set { this.smoothShadows = value; } }
		public int ShadowSampleCount { get { return this.shadowSampleCount; } set { this.shadowSampleCount = value; } }
		public bool Panorama { get { return this.panorama; } set { this.panorama = value; } }

		/// <summary>
		/// Hands the settings to the renderer.
		/// </summary>
		public void ApplyToRenderer(IRendererImage renderer)
		{
			// A null renderer is ignored, and nothing is changed.
			if (renderer == null)
			{
				return;
			}
			// Every field is assigned, including those still at their defaults, so any earlier
			// renderer setting is overwritten. The antialiasing mode goes to the property named
			// AAMode.
			renderer.AAMode = this.antialiasMode;
			renderer.AmbientOcclusion = this.ambientOcclusion;
			renderer.AmbientOcclusionIntensity = this.ambientOcclusionIntensity;
			renderer.AmbientOcclusionShadowing = this.ambientOcclusionShadowing;
			renderer.AmbientOcclusionDistance = this.ambientOcclusionDistance;
			renderer.AmbientOcclusionSamples = this.ambientOcclusionSamples;
			renderer.EnvironmentLighting = this.environmentLighting;
			renderer.EnvironmentLightingSamples = this.environmentLightingSamples;
			renderer.EnvironmentLightingIntensity = this.environmentLightingIntensity;
			renderer.EnvironmentLightingShadows = this.environmentLightingShadows;
			renderer.SmoothShadows = this.smoothShadows;
			renderer.ShadowSampleCount = this.shadowSampleCount;
			renderer.Panorama = this.panorama;
		}

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			// Without a category nothing is read, the fields keep their values and false tells the
			// caller.
			if (category == null)
			{
				return false;
			}
			// Each key falls back to the current field value, so a category holding only some keys
			// changes only those fields. The mode is kept as an int in the configuration and cast
			// back to the enum here.
			this.antialiasMode = (AntialiasMode)category.GetValue<int>("AntialiasMode", (int)this.antialiasMode);
			this.ambientOcclusion = category.GetValue<bool>("AmbientOcclusion", this.ambientOcclusion);
			this.ambientOcclusionIntensity = category.GetValue<double>("AmbientOcclusionIntensity", this.ambientOcclusionIntensity);
			this.ambientOcclusionShadowing = category.GetValue<bool>("AmbientOcclusionShadowing", this.ambientOcclusionShadowing);
			this.ambientOcclusionDistance = category.GetValue<double>("AmbientOcclusionDistance", this.ambientOcclusionDistance);
			this.ambientOcclusionSamples = category.GetValue<int>("AmbientOcclusionSamples", this.ambientOcclusionSamples);
			this.environmentLighting = category.GetValue<bool>("EnvironmentLighting", this.environmentLighting);
			this.environmentLightingSamples = category.GetValue<int>("EnvironmentLightingSamples", this.environmentLightingSamples);
			this.environmentLightingIntensity = category.GetValue<double>("EnvironmentLightingIntensity", this.environmentLightingIntensity);
			this.environmentLightingShadows = category.GetValue<bool>("EnvironmentLightingShadows", this.environmentLightingShadows);
			this.smoothShadows = category.GetValue<bool>("SmoothShadows", this.smoothShadows);
			this.shadowSampleCount = category.GetValue<int>("ShadowSampleCount", this.shadowSampleCount);
			this.panorama = category.GetValue<bool>("Panorama", this.panorama);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			// Written as an int so that ReadDefaults' GetValue<int> reads it back.
			category.SetValue("AntialiasMode", (int)this.antialiasMode);
			category.SetValue("AmbientOcclusion", this.ambientOcclusion);
			category.SetValue("AmbientOcclusionIntensity", this.ambientOcclusionIntensity);
			category.SetValue("AmbientOcclusionShadowing", this.ambientOcclusionShadowing);
			category.SetValue("AmbientOcclusionDistance", this.ambientOcclusionDistance);
			category.SetValue("AmbientOcclusionSamples", this.ambientOcclusionSamples);
			category.SetValue("EnvironmentLighting", this.environmentLighting);
			category.SetValue("EnvironmentLightingSamples", this.environmentLightingSamples);
			category.SetValue("EnvironmentLightingIntensity", this.environmentLightingIntensity);
			category.SetValue("EnvironmentLightingShadows", this.environmentLightingShadows);
			category.SetValue("SmoothShadows", this.smoothShadows);
			category.SetValue("ShadowSampleCount", this.shadowSampleCount);
			category.SetValue("Panorama", this.panorama);
			// Returns whether the configuration could persist the values just set.
			return category.Configuration.PersistChanges();
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			// The base part is copied before the type check, so it is copied even when the
			// destination is not a RaytraceSettings. The thirteen raytracer fields are copied only
			// into another RaytraceSettings instance.
			base.CopyValuesTo(destination);
			RaytraceSettings target = destination as RaytraceSettings;
			if (target == null || target == this)
			{
				return;
			}
			target.antialiasMode = this.antialiasMode;
			target.ambientOcclusion = this.ambientOcclusion;
			target.ambientOcclusionIntensity = this.ambientOcclusionIntensity;
			target.ambientOcclusionShadowing = this.ambientOcclusionShadowing;
			target.ambientOcclusionDistance = this.ambientOcclusionDistance;
			target.ambientOcclusionSamples = this.ambientOcclusionSamples;
			target.environmentLighting = this.environmentLighting;
			target.environmentLightingSamples = this.environmentLightingSamples;
			target.environmentLightingIntensity = this.environmentLightingIntensity;
			target.environmentLightingShadows = this.environmentLightingShadows;
			target.smoothShadows = this.smoothShadows;
			target.shadowSampleCount = this.shadowSampleCount;
			target.panorama = this.panorama;
		}

		public override object Clone()
		{
			// Goes through the copy constructor, so the clone is a separate instance that starts
			// with equal values.
			return new RaytraceSettings(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// The base's entries are added first, in the same order as the serialization
			// constructor, which calls base(info, context) before reading its own keys.
			base.GetObjectData(info, context);
			info.AddValue("AntialiasMode", this.antialiasMode);
			info.AddValue("AmbientOcclusion", this.ambientOcclusion);
			info.AddValue("AmbientOcclusionIntensity", this.ambientOcclusionIntensity);
			info.AddValue("AmbientOcclusionShadowing", this.ambientOcclusionShadowing);
			info.AddValue("AmbientOcclusionDistance", this.ambientOcclusionDistance);
			info.AddValue("AmbientOcclusionSamples", this.ambientOcclusionSamples);
			info.AddValue("EnvironmentLighting", this.environmentLighting);
			info.AddValue("EnvironmentLightingSamples", this.environmentLightingSamples);
			info.AddValue("EnvironmentLightingIntensity", this.environmentLightingIntensity);
			info.AddValue("EnvironmentLightingShadows", this.environmentLightingShadows);
			info.AddValue("SmoothShadows", this.smoothShadows);
			info.AddValue("ShadowSampleCount", this.shadowSampleCount);
			info.AddValue("Panorama", this.panorama);
		}
	}
}
