using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo.Configuration;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// The sun (and, at night, the moon) of a 3D view: the place on earth, the date and the time
	/// give the position of the sun; <see cref="ApplyToViewMap"/> turns the view's main light into
	/// that sun. North is the y axis of the model turned by <see cref="NorthAngle"/>.
	/// </summary>
	[Serializable]
	public class SunAndMoonData : BaseProperties, ICyDialogDefaultsProvider
	{
		private bool enabled;
		private double latitude = 50.0;
		private double longitude = 10.0;
		private DateTime dateTime = new DateTime(2000, 6, 21, 12, 0, 0);
		private double northAngle;
		private double sunIntensity = 1.0;
		private double moonIntensity = 0.15;

		public SunAndMoonData()
			: base(typeof(BView3D), 0)
		{
		}

		public SunAndMoonData(SunAndMoonData source)
			: base(source)
		{
			source.CopyValuesTo(this);
		}

		protected SunAndMoonData(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			this.enabled = info.GetBoolean("Enabled");
			this.latitude = info.GetDouble("Latitude");
			this.longitude = info.GetDouble("Longitude");
			this.dateTime = info.GetDateTime("DateTime");
			this.northAngle = info.GetDouble("NorthAngle");
			this.sunIntensity = info.GetDouble("SunIntensity");
			this.moonIntensity = info.GetDouble("MoonIntensity");
		}

		/// <summary>True when the view is lit by the sun instead of its standard lights.</summary>
		public bool Enabled { get { return this.enabled; } set { this.enabled = value; } }

		/// <summary>Latitude of the place (degree, north positive).</summary>
		public double Latitude { get { return this.latitude; } set { this.latitude = value; } }

		/// <summary>Longitude of the place (degree, east positive).</summary>
		public double Longitude { get { return this.longitude; } set { this.longitude = value; } }

		/// <summary>Local solar date and time.</summary>
		public DateTime DateTime { get { return this.dateTime; } set { this.dateTime = value; } }

		/// <summary>The angle from the model's y axis to north (radians, counter-clockwise).</summary>
		public double NorthAngle { get { return this.northAngle; } set { this.northAngle = value; } }

		public double SunIntensity { get { return this.sunIntensity; } set { this.sunIntensity = value; } }

		public double MoonIntensity { get { return this.moonIntensity; } set { this.moonIntensity = value; } }

		/// <summary>
		/// The elevation of the sun above the horizon (radians); negative at night.
		/// </summary>
		public double SunElevation
		{
			get
			{
				double declination, hourAngle;
				GetSunAngles(out declination, out hourAngle);
				double phi = this.latitude * Math.PI / 180.0;
				return Math.Asin(Math.Sin(phi) * Math.Sin(declination) + Math.Cos(phi) * Math.Cos(declination) * Math.Cos(hourAngle));
			}
		}

		/// <summary>
		/// The azimuth of the sun (radians, from north over east).
		/// </summary>
		public double SunAzimuth
		{
			get
			{
				double declination, hourAngle;
				GetSunAngles(out declination, out hourAngle);
				double phi = this.latitude * Math.PI / 180.0;
				double elevation = this.SunElevation;
				double denominator = Math.Cos(elevation) * Math.Cos(phi);
				if (Math.Abs(denominator) < 1e-12)
				{
					return 0.0;
				}
				double cosAzimuth = (Math.Sin(declination) - Math.Sin(elevation) * Math.Sin(phi)) / denominator;
				double azimuth = Math.Acos(Math.Max(-1.0, Math.Min(1.0, cosAzimuth)));
				return hourAngle > 0.0 ? 2.0 * Math.PI - azimuth : azimuth;
			}
		}

		private void GetSunAngles(out double declination, out double hourAngle)
		{
			int dayOfYear = this.dateTime.DayOfYear;
			declination = 23.44 * Math.PI / 180.0 * Math.Sin(2.0 * Math.PI * (284 + dayOfYear) / 365.0);
			double hours = this.dateTime.Hour + this.dateTime.Minute / 60.0 + this.dateTime.Second / 3600.0;
			hourAngle = (hours - 12.0) * 15.0 * Math.PI / 180.0;
		}

		/// <summary>
		/// The direction the light of the sun travels in model coordinates.
		/// </summary>
		public Vector3 GetSunDirection()
		{
			double elevation = this.SunElevation;
			double azimuth = this.SunAzimuth - this.northAngle;
			// from the model towards the sun: north is +y, east is +x
			double x = Math.Sin(azimuth) * Math.Cos(elevation);
			double y = Math.Cos(azimuth) * Math.Cos(elevation);
			double z = Math.Sin(elevation);
			return new Vector3(-x, -y, -z);
		}

		/// <summary>
		/// Lights the view: by day the main light shines from the sun's position; at night it is the
		/// dimmer light of the moon opposite the sun. When the sun is off the standard lights return.
		/// </summary>
		public void ApplyToViewMap(ViewMap3D viewMap)
		{
			if (viewMap == null)
			{
				return;
			}
			if (!this.enabled)
			{
				viewMap.ResetLights();
				return;
			}
			ILightNode light = viewMap.LightSource0;
			if (light == null)
			{
				return;
			}
			Vector3 direction = GetSunDirection();
			if (this.SunElevation >= 0.0)
			{
				light.Direction = direction;
				light.LightColor = new Color4(1.0, 1.0, 0.9, 0.0);
				light.Intensity = this.sunIntensity;
			}
			else
			{
				light.Direction = new Vector3(-direction.x, -direction.y, direction.z);
				light.LightColor = new Color4(0.7, 0.75, 1.0, 0.0);
				light.Intensity = this.moonIntensity;
			}
			light.Enabled = true;
		}

		public bool ReadDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			this.enabled = category.GetValue<bool>("Enabled", this.enabled);
			this.latitude = category.GetValue<double>("Latitude", this.latitude);
			this.longitude = category.GetValue<double>("Longitude", this.longitude);
			this.sunIntensity = category.GetValue<double>("SunIntensity", this.sunIntensity);
			this.moonIntensity = category.GetValue<double>("MoonIntensity", this.moonIntensity);
			return true;
		}

		public bool WriteDefaults(CyDialogDefaultsEventArgs eventArgs)
		{
			CyConfigCategory category = eventArgs.ConfigCategory;
			if (category == null)
			{
				return false;
			}
			category.SetValue("Enabled", this.enabled);
			category.SetValue("Latitude", this.latitude);
			category.SetValue("Longitude", this.longitude);
			category.SetValue("SunIntensity", this.sunIntensity);
			category.SetValue("MoonIntensity", this.moonIntensity);
			return category.Configuration.PersistChanges();
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			base.CopyValuesTo(destination);
			SunAndMoonData target = destination as SunAndMoonData;
			if (target == null || target == this)
			{
				return;
			}
			target.enabled = this.enabled;
			target.latitude = this.latitude;
			target.longitude = this.longitude;
			target.dateTime = this.dateTime;
			target.northAngle = this.northAngle;
			target.sunIntensity = this.sunIntensity;
			target.moonIntensity = this.moonIntensity;
		}

		public override object Clone()
		{
			return new SunAndMoonData(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			base.GetObjectData(info, context);
			info.AddValue("Enabled", this.enabled);
			info.AddValue("Latitude", this.latitude);
			info.AddValue("Longitude", this.longitude);
			info.AddValue("DateTime", this.dateTime);
			info.AddValue("NorthAngle", this.northAngle);
			info.AddValue("SunIntensity", this.sunIntensity);
			info.AddValue("MoonIntensity", this.moonIntensity);
		}
	}
}
