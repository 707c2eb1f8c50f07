/*
 * Holds the full parameter set of a scene light (colour, intensities, position, direction, cone,
 * attenuation, specular power and shadow settings) and exposes it through ILightNode. Most numeric
 * setters clamp into fixed ranges instead of throwing, and vector and colour setters copy values
 * into the stored objects rather than replacing them. Every Has* capability flag returns false
 * here; subclasses such as the ambient and directional nodes override the one that applies to
 * them. CopyFrom pulls each parameter from any ILightNode, so lights of different kinds can share
 * settings.
 */
namespace Lighting
{
	using System;

	using Torvolio.CyMath;
	using Torvolio.CyVisu;
	using Torvolio.CyVisu.Geometry;
	using Torvolio.CyVisu.Public;

	/// <summary>
	/// A base light object.
	/// </summary>
	[Serializable]
	class LightNode : SceneNode, ILightNode, ICloneable
	{
		bool enabled;
		Color4 lightColor = new Color4();
		double intensity = 1.0;
		double ambientIntensity;

		Vector3 position = new Vector3();
		Vector3 direction = new Vector3();

		/// <summary>
		/// Stored in radians: the default of 45 degrees is about 0.785.
		/// </summary>
		double cutoffAngle = Util.DegreesToRadians(45.0);
		double cutoffExponent = 1.0;
	
		/// <summary>
		/// Defaults are constant 1, linear 0, quadratic 0; each setter clamps into 0 to 1.
		/// </summary>
		double attenuationConstant = 1.0;
		double attenuationLinear;
		double attenuationQuadratic;

		double power = 100.0;	// specular power

		bool castShadows = true;
		double shadowRadius;
		int shadowSamples = 25;
		bool smoothShadows = true;


		/// <summary>
		/// Invoked by factory to construct light.
		/// </summary>
		/// <param name="creator">Factory.</param>
		public LightNode(ISceneNodeFactory creator) : base(creator)
		{
			// White with alpha 0; the light starts one unit above the origin pointing straight
			// down, so the direction is already unit length.
			this.lightColor.Set(1.0, 1.0, 1.0, 0.0);
			this.position.SetValues(0.0, 1.0, 0.0);
			this.direction.SetValues(0.0, -1.0, 0.0);
		}
		public override void CopyFrom(ISceneNode sourceNode, bool cloneMaterials, bool cloneTextures)
		{
			if((sourceNode is ILightNode) == false)
				throw new Torvolio.PrilaZo.BaseInvalidOperationException("sourceNode");

			base.CopyFrom(sourceNode, cloneMaterials, cloneTextures);

			// For a LightNode source the raw flag is read, because the Enabled getter also
			// requires Visible and a hidden but enabled light would otherwise copy as disabled.
			this.enabled = (sourceNode is LightNode) ? ((LightNode)sourceNode).enabled : ((ILightNode)sourceNode).Enabled;
			this.intensity = ((ILightNode)sourceNode).Intensity;
			this.ambientIntensity = ((ILightNode)sourceNode).AmbientIntensity;
			// Position and direction are cloned so this light does not share the source's vector
			// objects.
			this.position = (Vector3)((ILightNode)sourceNode).Position.Clone();
			this.direction = (Vector3)((ILightNode)sourceNode).Direction.Clone();
			this.cutoffAngle = ((ILightNode)sourceNode).CutoffAngle;
			this.cutoffExponent = ((ILightNode)sourceNode).CutoffExponent;
			this.attenuationConstant = ((ILightNode)sourceNode).ConstantAttenuation;
			this.attenuationLinear = ((ILightNode)sourceNode).LinearAttenuation;
			this.attenuationQuadratic = ((ILightNode)sourceNode).QuadraticAttenuation;
			this.power = ((ILightNode)sourceNode).Power;
			this.castShadows = ((ILightNode)sourceNode).CastsShadows;

            ((ILightNode)sourceNode).LightColor.CopyValuesTo(this.lightColor);
			this.shadowRadius = ((ILightNode)sourceNode).Radius;
			this.shadowSamples = ((ILightNode)sourceNode).ShadowSamples;
			this.smoothShadows = ((ILightNode)sourceNode).CastsSmoothShadows;
		}

		#region ILightNode Members

		public virtual bool Enabled
		{
			get
			{
                // True only when the stored flag is set and the node is visible; the setter stores
                // the flag alone.
                if (this.enabled && this.Visible)
                    return true;
                else
                    return false;
			}
			set { this.enabled = value; }
		}

		public virtual Color4 LightColor
		{
			get { return this.lightColor; }
			set {
				// Values are copied first and then limited by Color4.Clip.
				this.lightColor.CopyValuesFrom(value);
				this.lightColor.Clip();
			}
		}

		public virtual double Intensity
		{
			get { return this.intensity; }
			set
			{
				// Clamped into 0..1: for example 1.5 stores 1.0 and -0.2 stores 0.0.
				if(value < 0.0)
					this.intensity = 0.0;
				else if(value > 1.0)
					this.intensity = 1.0;
				else
					this.intensity = value;
			}
		}

		public virtual bool HasAmbient
		{ get { return false; } }

		public virtual double AmbientIntensity
		{
			get { return this.ambientIntensity; }
			set
			{
				if(value < 0.0)
					this.ambientIntensity = 0.0;
				else if(value > 1.0)
					this.ambientIntensity = 1.0;
				else
					this.ambientIntensity = value;
			}
		}

		public virtual bool HasPosition
		{ get { return false; } }

		public virtual Vector3 Position
		{
			get { return this.position; }
			// Copies components into the stored vector; the object held by this light is kept.
			set { this.position.CopyValuesFrom(value); }
		}

		public virtual bool HasDirection
		{ get { return false; } }

		public virtual Vector3 Direction
		{
			get { return this.direction; }
			set
			{
				// Near-zero vectors are rejected because they cannot be normalized; others are
				// stored at unit length, so (0, 0, 2) becomes (0, 0, 1).
				if(value.Length < 1e-08)
					throw new Torvolio.PrilaZo.BaseArgumentOutOfRangeException("value");
				this.direction.CopyValuesFrom(value);
				this.direction.Normalize();
			}
		}

		public virtual bool HasCone
		{ get { return false; } }

		public virtual double CutoffAngle
		{
			get { return this.cutoffAngle; }
			set
			{
				// Limited to 0 through π radians (180 degrees); 4.0 is stored as about 3.1416.
				if(value < 0.0)
					this.cutoffAngle = 0.0;
				else if(value > (Torvolio.CyMath.Util.DegreesToRadians(180.0)))
					this.cutoffAngle = (Torvolio.CyMath.Util.DegreesToRadians(180.0));
				else
					this.cutoffAngle = value;
			}
		}

		public virtual double CutoffExponent
		{
			get { return this.cutoffExponent; }
			set
			{
				// Clamped into 0..1 like the intensities.
				if(value < 0.0)
					this.cutoffExponent = 0.0;
				else if(value > 1.0)
					this.cutoffExponent = 1.0;
				else
					this.cutoffExponent = value;
			}
		}

		public virtual bool HasDistanceAttenuation
		{ get { return false; } }

		public virtual double ConstantAttenuation
		{
			get { return this.attenuationConstant; }
			set
			{
				if(value < 0.0)
					this.attenuationConstant = 0.0;
				else if(value > 1.0)
					this.attenuationConstant = 1.0;
				else
					this.attenuationConstant = value;
			}
		}

		public virtual double LinearAttenuation
		{
			get { return this.attenuationLinear; }
			set
			{
				if(value < 0.0)
					this.attenuationLinear = 0.0;
				else if(value > 1.0)
					this.attenuationLinear = 1.0;
				else
					this.attenuationLinear = value;
			}
		}

		public virtual double QuadraticAttenuation
		{
			get { return this.attenuationQuadratic; }
			set
			{
				if(value < 0.0)
					this.attenuationQuadratic = 0.0;
				else if(value > 1.0)
					this.attenuationQuadratic = 1.0;
				else
					this.attenuationQuadratic = value;
			}
		}

		public virtual double Power
		{
			get { return this.power; }
			// Specular power and the shadow settings below are stored without any range check.
			set { this.power = value; }
		}

		public virtual bool CastsShadows
		{
			get { return this.castShadows; }
			set { this.castShadows = value; }
		}

		public virtual double Radius
		{
			get { return this.shadowRadius; }
			set { this.shadowRadius = value; }
		}
		public virtual int ShadowSamples
		{
			get { return this.shadowSamples; }
			set { this.shadowSamples = value; }
		}
		public virtual bool CastsSmoothShadows
		{
			get { return this.smoothShadows; }
			set { this.smoothShadows = value; }
		}
		#endregion
	}
}
