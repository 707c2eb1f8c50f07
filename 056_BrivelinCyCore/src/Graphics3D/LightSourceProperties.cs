/*
 * Stores the settings of one light so they can be copied, saved and put back onto a light.
 * CopyValuesFrom(ILightNode) reads a light, including its scene-node name, into the fields, and
 * CopyValuesTo(ILightNode) writes them back. CopyValuesTo(CyDialogData), used by the copy
 * constructor and Clone, copies them to another instance. The serialization constructor and
 * GetObjectData save and restore every field under matching keys except the two preview nodes,
 * which are NonSerialized and come back null.
 */
using System;
using System.Runtime.Serialization;
using Torvolio.CyGUI.Base;
using Torvolio.CyMath;
using Torvolio.CyVisu;
using Torvolio.CyVisu.Public;
using Torvolio.PrilaZo;

namespace Torvolio.CyCore.Graphics3D
{
	/// <summary>
	/// The settings of one light source of a mesh (its name, colour, intensities, position,
	/// direction, cone, attenuation and shadows). A mesh object keeps one per light of its mesh,
	/// PreviewIndex being the light's place among the mesh's lights, and puts them back onto the
	/// lights when the mesh is loaded again. For editing, PreviewNode may hold a copy of the scene
	/// the light shines on.
	/// </summary>
	[Serializable]
	public class LightSourceProperties : BaseProperties
	{
		private bool enabled;
		private Color4 lightColor;
		private double intensity;
		private double ambientIntensity;
		private Vector3 position;
		private Vector3 direction;
		private double cutoffAngle;
		private double cutoffExponent;
		private double constantAttenuation;
		private double linearAttenuation;
		private double quadraticAttenuation;
		private double power;
		private bool castsShadows;
		private double radius;
		private int shadowSamples;
		private bool castsSmoothShadows;
		/// <summary>
		/// Starts at -1, so a new instance is tied to no light until it is set; the value survives
		/// copying and saving.
		/// </summary>
		private int previewIndex = -1;
		/// <summary>
		/// Both preview nodes are left out of serialization and are null after loading until they
		/// are set again.
		/// </summary>
		[NonSerialized]
		private ISceneNode externalPreviewNode;
		[NonSerialized]
		private ISceneNode previewNode;

		/// <summary>
		/// Uses typeof(BMeshObject) with sub type 0, the same base object type that
		/// MeshObjectProperties passes.
		/// </summary>
		public LightSourceProperties()
			: this(typeof(BMeshObject), 0)
		{
		}

		public LightSourceProperties(Type baseObjectType, int subType)
			: base(baseObjectType, subType)
		{
		}

		public LightSourceProperties(LightSourceProperties source)
			: base(source)
		{
			// Runs the virtual CopyValuesTo(CyDialogData) after base(source), so the copy gets
			// clones of the colour and vectors and shares the preview nodes.
			source.CopyValuesTo(this);
		}

		protected LightSourceProperties(SerializationInfo info, StreamingContext context)
			: base(info, context)
		{
			// Each key read here must match a name written in GetObjectData. A missing key makes
			// the SerializationInfo getter throw a SerializationException.
			this.enabled = info.GetBoolean("Enabled");
			this.lightColor = (Color4)info.GetValue("LightColor", typeof(Color4));
			this.intensity = info.GetDouble("Intensity");
			this.ambientIntensity = info.GetDouble("AmbientIntensity");
			this.position = (Vector3)info.GetValue("Position", typeof(Vector3));
			this.direction = (Vector3)info.GetValue("Direction", typeof(Vector3));
			this.cutoffAngle = info.GetDouble("CutoffAngle");
			this.cutoffExponent = info.GetDouble("CutoffExponent");
			this.constantAttenuation = info.GetDouble("ConstantAttenuation");
			this.linearAttenuation = info.GetDouble("LinearAttenuation");
			this.quadraticAttenuation = info.GetDouble("QuadraticAttenuation");
			this.power = info.GetDouble("Power");
			this.castsShadows = info.GetBoolean("CastsShadows");
			this.radius = info.GetDouble("Radius");
			this.shadowSamples = info.GetInt32("ShadowSamples");
			this.castsSmoothShadows = info.GetBoolean("CastsSmoothShadows");
			this.previewIndex = info.GetInt32("PreviewIndex");
		}

		/// <summary>
		/// The place of the light among the lights of the mesh (-1: none).
		/// </summary>
		public int PreviewIndex
		{
			get { return this.previewIndex; }
			set { this.previewIndex = value; }
		}

		/// <summary>
		/// The copy of the scene that the light was taken from (not saved).
		/// </summary>
		public ISceneNode ExternalPreviewNode
		{
			get { return this.externalPreviewNode; }
			set { this.externalPreviewNode = value; }
		}

		/// <summary>
		/// The scene that shows the light while it is edited (not saved).
		/// </summary>
		public ISceneNode PreviewNode
		{
			get { return this.previewNode; }
			set { this.previewNode = value; }
		}

		/// <summary>
		/// Takes the settings (and the name) of the light.
		/// </summary>
		public void CopyValuesFrom(ILightNode light)
		{
			if (light == null)
			{
				throw new BaseArgumentNullException("light");
			}

			// The light must also be an ISceneNode, or the cast throws InvalidCastException. Its
			// node name becomes ObjectName.
			this.ObjectName = ((ISceneNode)light).Name;
			this.enabled = light.Enabled;
			// Colour, position and direction are stored as clones taken from the light, not as the
			// light's own objects.
			this.lightColor = (Color4)light.LightColor.Clone();
			this.intensity = light.Intensity;
			this.ambientIntensity = light.AmbientIntensity;
			this.position = (Vector3)light.Position.Clone();
			this.direction = (Vector3)light.Direction.Clone();
			this.cutoffAngle = light.CutoffAngle;
			this.cutoffExponent = light.CutoffExponent;
			this.constantAttenuation = light.ConstantAttenuation;
			this.linearAttenuation = light.LinearAttenuation;
			this.quadraticAttenuation = light.QuadraticAttenuation;
			this.power = light.Power;
			this.castsShadows = light.CastsShadows;
			this.radius = light.Radius;
			this.shadowSamples = light.ShadowSamples;
			this.castsSmoothShadows = light.CastsSmoothShadows;
		}

		/// <summary>
		/// Gives the light these settings (and the name).
		/// </summary>
		public void CopyValuesTo(ILightNode light)
		{
			// The same ISceneNode cast as in CopyValuesFrom follows, writing ObjectName back as
			// the node name before the light settings.
			if (light == null)
			{
				throw new BaseArgumentNullException("light");
			}

			((ISceneNode)light).Name = this.ObjectName;
			light.Enabled = this.enabled;
			light.LightColor = this.lightColor;
			light.Intensity = this.intensity;
			light.AmbientIntensity = this.ambientIntensity;
			light.Position = this.position;
			light.Direction = this.direction;
			light.CutoffAngle = this.cutoffAngle;
			light.CutoffExponent = this.cutoffExponent;
			light.ConstantAttenuation = this.constantAttenuation;
			light.LinearAttenuation = this.linearAttenuation;
			light.QuadraticAttenuation = this.quadraticAttenuation;
			light.Power = this.power;
			light.CastsShadows = this.castsShadows;
			light.Radius = this.radius;
			light.ShadowSamples = this.shadowSamples;
			light.CastsSmoothShadows = this.castsSmoothShadows;
		}

		public override void CopyValuesTo(CyDialogData destination)
		{
			if (destination == null)
			{
				throw new BaseArgumentNullException("destination");
			}

			// The base part is copied before the type check, so a destination of another type
			// still goes through base.CopyValuesTo.
			base.CopyValuesTo(destination);
			LightSourceProperties target = destination as LightSourceProperties;
			if (target == null || target == this)
			{
				return;
			}

			target.enabled = this.enabled;
			// Colour and vectors are cloned when they are not null; a null value stays null in the
			// target.
			target.lightColor = this.lightColor != null ? (Color4)this.lightColor.Clone() : null;
			target.intensity = this.intensity;
			target.ambientIntensity = this.ambientIntensity;
			target.position = this.position != null ? (Vector3)this.position.Clone() : null;
			target.direction = this.direction != null ? (Vector3)this.direction.Clone() : null;
			target.cutoffAngle = this.cutoffAngle;
			target.cutoffExponent = this.cutoffExponent;
			target.constantAttenuation = this.constantAttenuation;
			target.linearAttenuation = this.linearAttenuation;
			target.quadraticAttenuation = this.quadraticAttenuation;
			target.power = this.power;
			target.castsShadows = this.castsShadows;
			target.radius = this.radius;
			target.shadowSamples = this.shadowSamples;
			target.castsSmoothShadows = this.castsSmoothShadows;
			target.previewIndex = this.previewIndex;
			// The preview nodes are passed by reference, not cloned, so both instances point at
			// the same scene nodes.
			target.externalPreviewNode = this.externalPreviewNode;
			target.previewNode = this.previewNode;
		}

		public override object Clone()
		{
			return new LightSourceProperties(this);
		}

		public override void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			// Base data is written first. The keys below mirror the serialization constructor one
			// for one, and the preview nodes are left out.
			base.GetObjectData(info, context);
			info.AddValue("Enabled", this.enabled);
			info.AddValue("LightColor", this.lightColor);
			info.AddValue("Intensity", this.intensity);
			info.AddValue("AmbientIntensity", this.ambientIntensity);
			info.AddValue("Position", this.position);
			info.AddValue("Direction", this.direction);
			info.AddValue("CutoffAngle", this.cutoffAngle);
			info.AddValue("CutoffExponent", this.cutoffExponent);
			info.AddValue("ConstantAttenuation", this.constantAttenuation);
			info.AddValue("LinearAttenuation", this.linearAttenuation);
			info.AddValue("QuadraticAttenuation", this.quadraticAttenuation);
			info.AddValue("Power", this.power);
			info.AddValue("CastsShadows", this.castsShadows);
			info.AddValue("Radius", this.radius);
			info.AddValue("ShadowSamples", this.shadowSamples);
			info.AddValue("CastsSmoothShadows", this.castsSmoothShadows);
			info.AddValue("PreviewIndex", this.previewIndex);
		}
	}
}
