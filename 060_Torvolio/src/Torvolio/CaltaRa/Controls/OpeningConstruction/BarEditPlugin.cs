using System;
using System.ComponentModel;
using System.Text;
using Torvolio.PrilaZo;
using Torvolio.CyMath;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Elements.OpeningConstruction;

namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
	/// <summary>
	/// The plugin to edit instances of the class <b>BarBase</b>.
	/// </summary>
	class BarEditPlugin : CyCore.BaseObject
	{
		Torvolio.CaltaRa.Controls.OpeningConstruction.BarEditorControl barEditorControl;

		protected readonly Torvolio.CaltaRa.Elements.OpeningConstruction.BarBase bar;

		public BarEditPlugin (CyCore.Document document, Torvolio.CaltaRa.Elements.OpeningConstruction.BarBase bar)
			: base (document)
		{
			this.bar = bar;

			// The properties hold a clone of the bar, so page edits stay off the live bar until
			// OnAppliedData copies them back.
			this.objectProps.Add(new Torvolio.CaltaRa.Controls.OpeningConstruction.BaseBarProperties(bar));
		}

		/// <summary>
		/// The copy shares the same bar instance as the source; the bar is not cloned.
		/// </summary>
		public BarEditPlugin (BarEditPlugin source) : base (source)
		{
			this.bar = source.bar;
		}

		public override bool IsMutableBy (Torvolio.CyCore.Modifications modification)
		{
			// Connect modifications are always refused; every other modification is allowed.
			if (FlagSet.AnyFlagsSet (
				(Torvolio.CyCore.Modifications)modification,
				Torvolio.CyCore.Modifications.Connect))
			{
				return false;
			}

			return true;
		}

		public override void  UpdateModified(Torvolio.CyCore.BaseObjectEventArgs eventArgs)
		{
			// Only DataChanged triggers a recompute, and null is passed to ComputeGeometry.
			if (eventArgs.Description == BaseObjectEventDescription.DataChanged && this.bar != null)
			{
				bar.ComputeGeometry(null);
			}
		}

		protected override void OnAppliedData(CyCore.AppliedDataEventArgs eventArgs)
		{
			base.OnAppliedData(eventArgs);

			Torvolio.CaltaRa.Controls.OpeningConstruction.BaseBarProperties barProps = 
				this.objectProps.GetTypedObject(typeof(Torvolio.CaltaRa.Controls.OpeningConstruction.BaseBarProperties))
				as Torvolio.CaltaRa.Controls.OpeningConstruction.BaseBarProperties;
			if (barProps != null)
			{
				// Values are copied into the bar's existing position objects, so the live bar
				// keeps its own instances rather than sharing the clone's.
				bar.StartPos.CopyValuesFrom(barProps.Bar.StartPos);
				bar.EndPos.CopyValuesFrom(barProps.Bar.EndPos);

				bar.FixStartPosX = barProps.Bar.FixStartPosX;
				bar.FixStartPosY = barProps.Bar.FixStartPosY;
				bar.FixEndPosX = barProps.Bar.FixEndPosX;
				bar.FixEndPosY = barProps.Bar.FixEndPosY;
			}
		}
 
		/// <summary>
		/// Translates the object by a given offset.
		/// </summary>
		/// <param name="translation">The amount coordinate translation.</param>
		/// <param name="createUndoEntry">True to create an undo entry.</param>
		public override void Move(
			Torvolio.CyMath.Vector3 translation,
			bool createUndoEntry)
		{
			base.Move(translation, createUndoEntry);

			// Only x and y are applied to the bar, so the z part of the translation has no effect
			// on it.
			bar.Translate(translation.x, translation.y);
		}
 
		/// <summary>
		/// Inserts a 2D representation of the object into the associated 2D rendering viewport,
		/// e.g. TORVOLIO viewport.
		/// </summary>
		/// <param name="viewMan">The view manager.</param>
		public override void Insert2DRep(
			CyCore.ViewMan2D viewMan)
		{
			// A bar that is not computed draws nothing, because its contour is only used once
			// IsComputed is set.
			if (bar != null && bar.IsComputed)
			{
				viewMan.InsertPoly2(this,
					bar.Contour,
					Torvolio.CyGUI.Drawing.LineProperties.Default,
					Torvolio.CyCore.Hatchures.HatchFillProperties.Empty,
					Torvolio.CyCore.V2D.V2DObjectBehaviorFlags.Selectable);
			}
		}

		/// <summary>
		/// Inserts a 3D representation of the object into the associated 3D rendering viewport.
		/// </summary>
		/// <param name="viewMan">The view manager.</param>
		public override void Insert3DRep(
			CyCore.ViewMan3D viewMan)
		{
		}
 
		/// <summary>
		/// Gets the geometric representation of this object in the 2D rendering viewport.
		/// </summary>
		/// <returns>
		/// Returns the geometric representation of this object in the 2D rendering
		/// viewport.
		/// </returns>
		public override Torvolio.CyMath.Geo2D.Poly2 GetPoly2D(CyCore.ViewMan2D viewMan)
		{
			if (bar != null && bar.IsComputed)
				return new Torvolio.CyMath.Geo2D.Poly2(bar.Contour);

			return base.GetPoly2D (viewMan);
		}
 
		/// <summary>
		/// Creates a copy of the object.
		/// </summary>
		/// <returns>The copy.</returns>
		public override object Clone()
		{
			BarEditPlugin clone = new BarEditPlugin(this);
			// Clone gets a fresh Guid so it is a distinct object. CloneUndo keeps the Guid so the
			// undo copy still identifies the same object.
			clone.objectGuid = System.Guid.NewGuid();
			return clone;
		}
 
		/// <summary>
		/// Creates a copy of the object that will be used as an undo copy.
		/// </summary>
		/// <returns>The copy.</returns>
		public override object CloneUndo()
		{
			return new BarEditPlugin(this);
		}

		/// <summary>
		/// Gets the name of the type.
		/// </summary>
		/// <param name="nameCase">The kind of the type name that is wanted.</param>
		/// <returns>The name.</returns>
		public override string GetTypeName(Torvolio.CyGUI.Base.TypeNameCase nameCase)
		{
			switch (nameCase)
			{
				case TypeNameCase.Singular:
					return ResourceHelper.GetString ("strBarSingular");
				case TypeNameCase.Plural:
					return ResourceHelper.GetString ("strBarPlural");
				case TypeNameCase.Genitive:
					return ResourceHelper.GetString ("strBarGenitive");
				default:
					return base.GetTypeName (nameCase);
			}
		}

		public override void FinalizeUpdate(bool initializeResult)
		{
			base.FinalizeUpdate(initializeResult);

			// Update the BarArrangement
			if (bar != null && bar.Parent != null)
			{
				// The parent arrangement is recomputed after every update. The editor control is
				// reassigned even when the parent is unchanged, so that it refreshes.
				bar.Parent.ComputeGeometry();
				// The editor control has to be updated in any case.
				if (barEditorControl != null)
				{
					barEditorControl.BarArrangement = bar.Parent;
				}
			}
		}

		// Properties
		public Torvolio.CaltaRa.Elements.OpeningConstruction.BarBase Bar
		{
			get { return this.bar; }
		}

		internal Torvolio.CaltaRa.Controls.OpeningConstruction.BarEditorControl EditorControl
		{
			get{ return this.barEditorControl; }
			set{ this.barEditorControl = value; }
		}

	}
}
