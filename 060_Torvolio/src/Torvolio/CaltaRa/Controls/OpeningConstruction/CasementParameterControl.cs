/*
 * Edits a Casement element in place. SetValues copies the element's fields into the editors and
 * check boxes and lays them out for arch or polygon casements, and CheckUIState hides the controls
 * that do not fit the element's type. Both set isUpdating while they run, so the change handlers
 * ignore the events that their own assignments raise. Outside those calls, each handler writes the
 * edited value straight back to the element and raises ParameterChanged. Casement must be set
 * before SetValues, which reads the base properties without checking for null.
 */
using Torvolio.CaltaRa.Elements.OpeningConstruction;
using Torvolio.CyGUI.Controls;
using Torvolio.CaltaRa.Elements;
using Torvolio.CyMath.Geo2D;
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Torvolio.CaltaRa.Controls.OpeningConstruction
{
  /// <summary>
  /// Control zur Bearbeitung der Mauerwerkseinstiegsparameter.
  /// </summary>
  public partial class CasementParameterControl : UserControl
  {
    /// <summary>
    /// The element that the handlers write into; the setter below only stores it.
    /// </summary>
    private Elements.OpeningConstruction.Casement casement;
    /// <summary>
    /// True while SetValues or CheckUIState assign control values; the handlers then neither write
    /// back nor raise ParameterChanged.
    /// </summary>
    private bool isUpdating;

    /// <summary>
    /// Erzeugt ein neues CasementParameterControl-Objekt.
    /// </summary>
    public CasementParameterControl()
    {
      this.InitializeComponent();
    }

    /// <summary>
    /// Wird ausgelöst, wenn der Benutzer die Werten verändert hat.
    /// </summary>
    [Description("Occurs when the user changed one of the parameters.")]
    public event EventHandler ParameterChanged;
    
    /// <summary>
    /// Liefert oder setzt das zu bearbeitende Objekt.
    /// </summary>
    [Browsable(false)]
    [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
    public Elements.OpeningConstruction.Casement Casement
    {
      get { return this.casement; }
      // Assigning the element does not refresh the controls; SetValues has to be called after it.
      set { this.casement = value; }
    }

    internal void SetValues()
    {
      this.isUpdating = true;
      try
      {
        // get the subtypes
        CasementArch aArch = this.casement as CasementArch;
        // An element may match neither subtype; then only the three base check boxes are filled,
        // and they are stacked from numArchRiseTop.Top.
        CasementPolygon aPolg = this.casement as CasementPolygon;

        // set specific properties
        if (aArch != null)
        {
          this.numArchRiseTop.Value = aArch.ArchRiseTop;
          this.numArchRiseBottom.Value = aArch.ArchRiseBottom;
          this.chkThreeCentered.Checked = aArch.ArchType == ArchType.ThreeCentered;
          // Only half arches have Mirrored; other arches show the box unchecked.
          this.chkMirrored.Checked = ((this.casement as CasementArchHalf) != null) ? ((CasementArchHalf)this.casement).Mirrored : false;
        }

        // set specific properties
        if (aPolg != null)
        {
          // Translation point pN fills row N, with pN.x in numXN and pN.y in numYN.
          this.numX1.Value = aPolg.Translation.p1.x;
          this.numX2.Value = aPolg.Translation.p2.x;
          this.numX3.Value = aPolg.Translation.p3.x;
          this.numX4.Value = aPolg.Translation.p4.x;

          this.numY1.Value = aPolg.Translation.p1.y;
          this.numY2.Value = aPolg.Translation.p2.y;
          this.numY3.Value = aPolg.Translation.p3.y;
          this.numY4.Value = aPolg.Translation.p4.y;

          // polygon has other labeling
          Int32 aTwins = (this.numX1.Left - this.lblX1.Left);
          // aTwins is the offset from a label to its editor, and aTracker is the offset from the X
          // label to the Y label. Both are measured from the current positions, so a repeated call
          // keeps the same spacing. Example: lblX1 at 100, numX1 at 130, lblY1 at 220 and
          // lblArchRiseTop at 10 give X labels at 10, Y labels at 130, X editors at 40 and Y
          // editors at 160.
          Int32 aTracker = this.lblY1.Left - this.lblX1.Left;

          // Each X label is aligned to lblArchRiseTop's left edge, and its Y label follows at
          // distance aTracker.
          this.lblX1.Left = this.lblArchRiseTop.Left;
          this.lblY1.Left = this.lblX1.Left + aTracker;
          this.lblX2.Left = this.lblArchRiseTop.Left;
          this.lblY2.Left = this.lblX2.Left + aTracker;
          this.lblX3.Left = this.lblArchRiseTop.Left;
          this.lblY3.Left = this.lblX3.Left + aTracker;
          this.lblX4.Left = this.lblArchRiseTop.Left;
          this.lblY4.Left = this.lblX4.Left + aTracker;

          // Each editor keeps the offset aTwins from its own label.
          this.numX1.Left = this.lblX1.Left + aTwins;
          this.numY1.Left = this.lblY1.Left + aTwins;
          this.numX2.Left = this.lblX2.Left + aTwins;
          this.numY2.Left = this.lblY2.Left + aTwins;
          this.numX3.Left = this.lblX3.Left + aTwins;
          this.numY3.Left = this.lblY3.Left + aTwins;
          this.numX4.Left = this.lblX4.Left + aTwins;
          this.numY4.Left = this.lblY4.Left + aTwins;
        }

        // other base properties
        this.chkCreateFrame.Checked = this.casement.CreateFrame;
        this.chkOpensFirst.Checked = this.casement.OpensFirst;
        this.chkIsDoor.Checked = this.casement.IsDoor;

        // adjusting the bottom margin
        Int32 aBottom = this.numArchRiseTop.Top;
        // aBottom is the first free row: the bottom of the last editor plus the top margin of the
        // first, so the gap matches the space above the editors. Example: numArchRiseBottom.Bottom
        // 50 and numArchRiseTop.Top 5 give 55.
        if (aArch != null) aBottom = this.numArchRiseBottom.Bottom + this.numArchRiseTop.Top;
        // This is evaluated after the arch case, so the polygon rows decide aBottom if an element
        // is both.
        if (aPolg != null) aBottom = this.numX4.Bottom + this.numX1.Top;

        // The row pitch is taken from the current spacing of the first two check boxes. Example:
        // tops 80 and 100 give 20, so starting from 55 the boxes land at 55, 75 and 95, and aPos
        // ends at 115.
        Int32 aUnit = this.chkOpensFirst.Top - this.chkCreateFrame.Top;
        Int32 aPos = aBottom;
        this.chkCreateFrame.Top = aPos; aPos += aUnit;
        this.chkOpensFirst.Top = aPos; aPos += aUnit;
        this.chkIsDoor.Top = aPos; aPos += aUnit;

        // This uses the same test as chkThreeCentered's visibility in CheckUIState, so a hidden
        // box takes no row.
        if (aArch != null && aArch.ArchType != ArchType.QuarterTurn)
        {
          this.chkThreeCentered.Top = aPos;
          aPos += aUnit;
        }

        // Only half arches get a row for the mirror check box.
        if ((aArch != null) && (aArch is CasementArchHalf))
        {
          this.chkMirrored.Top = aPos;
          aPos += aUnit;
        }

        // set real dimensions
        if (aPolg != null)
          this.Width = this.numY1.Right + this.lblX1.Left;
        else
          this.Width = this.numArchRiseTop.Right + this.lblArchRiseTop.Left;

        // The height ends at the last row used. The width set just above adds the left margin once
        // more on the right; for example, numY1.Right 250 with lblX1.Left 10 gives 260.
        this.Height = aPos;
      }
      finally
      {
        // The flag is cleared in finally, so an exception while loading does not leave the
        // handlers muted.
        this.isUpdating = false;
      }
    }

    /// <summary>
    /// Changes only visibility and writes nothing to the element. A null element or a plain
    /// Casement hides both the arch group and the polygon group and leaves the three base check
    /// boxes shown.
    /// </summary>
    internal void CheckUIState()
    {
      this.isUpdating = true;
      try
      {
        // arch properties
        if (this.casement is CasementArch)
        {
          lblArchRiseTop.Visible = true;
          lblArchRiseBottom.Visible = true;
          numArchRiseTop.Visible = true;
          numArchRiseBottom.Visible = true;
          // QuarterTurn arches hide the three-centered option, which matches the row that
          // SetValues skips.
          chkThreeCentered.Visible = (((CasementArch)this.casement).ArchType != ArchType.QuarterTurn);
          chkMirrored.Visible = this.casement is CasementArchHalf;
        }
        else
        {
          lblArchRiseTop.Visible = false;
          lblArchRiseBottom.Visible = false;
          numArchRiseTop.Visible = false;
          numArchRiseBottom.Visible = false;
          chkThreeCentered.Visible = false;
          chkMirrored.Visible = false;
        }

        // polygon properties
        lblX1.Visible = this.casement is CasementPolygon;
        // As with lblX1, every coordinate label and editor is shown exactly when the element is a
        // polygon.
        lblX2.Visible = this.casement is CasementPolygon;
        lblX3.Visible = this.casement is CasementPolygon;
        lblX4.Visible = this.casement is CasementPolygon;
        lblY1.Visible = this.casement is CasementPolygon;
        lblY2.Visible = this.casement is CasementPolygon;
        lblY3.Visible = this.casement is CasementPolygon;
        lblY4.Visible = this.casement is CasementPolygon;
        numX1.Visible = this.casement is CasementPolygon;
        numY1.Visible = this.casement is CasementPolygon;
        numX2.Visible = this.casement is CasementPolygon;
        numY2.Visible = this.casement is CasementPolygon;
        numX3.Visible = this.casement is CasementPolygon;
        numY3.Visible = this.casement is CasementPolygon;
        numX4.Visible = this.casement is CasementPolygon;
        numY4.Visible = this.casement is CasementPolygon;
      }
      finally
      {
        this.isUpdating = false;
      }
    }

    /// <summary>
    /// Löst das ParameterChanged-Ereignis aus.
    /// </summary>
    protected virtual void FireParameterChanged()
    {
      // Raised with this control as sender; CasementParameterEditor subscribes and passes it on as
      // its own event.
      if (this.ParameterChanged != null)
        this.ParameterChanged(this, EventArgs.Empty);
    }

    /// <summary>
    /// Wired to numArchRiseTop only; numArchRiseBottom has its own handler below.
    /// </summary>
    private void numArchRise_ValueChanged(object sender, EventArgs e)
    {
      CasementArch aArch = this.casement as CasementArch;

      // Returns while values are being loaded, so loading neither writes back nor fires; it also
      // returns when the element is not an arch.
      if (this.isUpdating || (aArch == null)) return;

      aArch.ArchRiseTop = this.numArchRiseTop.Value;
      this.FireParameterChanged();
    }

    private void numArchRiseBottom_ValueChanged(object sender, EventArgs e)
    {
      CasementArch aArch = this.casement as CasementArch;

      if (this.isUpdating || (aArch == null)) return;

      aArch.ArchRiseBottom = this.numArchRiseBottom.Value;
      this.FireParameterChanged();
    }

    /// <summary>
    /// All eight coordinate editors share this handler. It ignores the sender and copies every
    /// editor back, so one edit rewrites all four Translation points from the current editor
    /// values.
    /// </summary>
    private void numSomething_ValueChanged(object sender, EventArgs e)
    {
      CasementPolygon aCasePol = this.casement as CasementPolygon;

      if (this.isUpdating || (aCasePol == null)) return;

      aCasePol.Translation.p1.x = this.numX1.Value;
      aCasePol.Translation.p1.y = this.numY1.Value;

      aCasePol.Translation.p2.x = this.numX2.Value;
      aCasePol.Translation.p2.y = this.numY2.Value;

      aCasePol.Translation.p3.x = this.numX3.Value;
      aCasePol.Translation.p3.y = this.numY3.Value;

      aCasePol.Translation.p4.x = this.numX4.Value;
      aCasePol.Translation.p4.y = this.numY4.Value;

      this.FireParameterChanged();
    }

    private void chkCreateFrame_CheckedChanged(object sender, EventArgs e)
    {
      // These three options exist on every Casement, so only a null element is excluded.
      if (this.isUpdating || (this.casement == null)) return;

      this.casement.CreateFrame = this.chkCreateFrame.Checked;
      this.FireParameterChanged();
    }

    private void chkOpensFirst_CheckedChanged(object sender, EventArgs e)
    {
      if (this.isUpdating || (this.casement == null)) return;

      this.casement.OpensFirst = this.chkOpensFirst.Checked;
      this.FireParameterChanged();
    }

    private void chkIsDoor_CheckedChanged(object sender, EventArgs e)
    {
      if (this.isUpdating || (this.casement == null)) return;

      this.casement.IsDoor = this.chkIsDoor.Checked;
      this.FireParameterChanged();
    }

    /// <summary>
    /// The box switches only between ThreeCentered and SemiCircular. The ArchType comparisons skip
    /// the write and the event when the element already has the requested state.
    /// </summary>
    private void chkThreeCentered_CheckedChanged(object sender, EventArgs e)
    {
      CasementArch aArch = this.casement as CasementArch;

      if (this.isUpdating || (aArch == null)) return;

      // set value
      if (this.chkThreeCentered.Checked && (aArch.ArchType != ArchType.ThreeCentered))
      {
        aArch.ArchType = Torvolio.CyMath.Geo2D.ArchType.ThreeCentered;
        this.FireParameterChanged();
      }
      else if (!this.chkThreeCentered.Checked && (aArch.ArchType == ArchType.ThreeCentered))
      {
        // Unchecking always sets SemiCircular, whatever type the arch had before it became
        // three-centered.
        aArch.ArchType = Torvolio.CyMath.Geo2D.ArchType.SemiCircular;
        this.FireParameterChanged();
      }
    }

    private void chkMirrored_CheckedChanged(object sender, EventArgs e)
    {
      // Only half arches have Mirrored; other elements are ignored.
      CasementArchHalf aArch = this.casement as CasementArchHalf;

      if (this.isUpdating || (aArch == null)) return;

      // set value
      aArch.Mirrored = this.chkMirrored.Checked;
      this.FireParameterChanged();
    }
  }
}
