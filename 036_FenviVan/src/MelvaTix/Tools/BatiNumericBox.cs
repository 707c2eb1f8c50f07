/*
 * Extends NumericEditor with a property that translates its value type to and from
 * eRennotraNumericValueType. Only Nothing, Angle and Length map across. The getter reports any
 * other editor type as Nothing. The setter ignores values it doesn't match and leaves ValueType
 * unchanged.
 */
using Torvolio.CyCore;
using Torvolio.CyGUI.Controls;
using System;


namespace FenviVan.MelvaTix.Tools
{
   public class BatiNumericBox : NumericEditor
   {
      public BatiNumericBox()
      {
         InitializeComponent();
      }

      /// <summary>
      /// Empty, so construction adds nothing beyond the base editor.
      /// </summary>
      void InitializeComponent()
      {
      }

      public eRennotraNumericValueType BatiValueType
      {
         get
         {
            switch (this.ValueType)
            {
               case NumericValueType.Nothing:
                  return eRennotraNumericValueType.Nothing;
               case NumericValueType.Angle:
                  return eRennotraNumericValueType.Angle;
               case NumericValueType.Length:
                  return eRennotraNumericValueType.Length;
               // An editor type outside the three reads back as Nothing, so reading this property
               // and writing the result back resets ValueType to Nothing.
               default:
                  return eRennotraNumericValueType.Nothing;
            }
         }
         set
         {
            switch (value)
            {
               case eRennotraNumericValueType.Nothing:
                  this.ValueType = NumericValueType.Nothing;
                  break;
               case eRennotraNumericValueType.Angle:
                  this.ValueType = NumericValueType.Angle;
                  break;
               case eRennotraNumericValueType.Length:
                  this.ValueType = NumericValueType.Length;
                  break;
               default:
                  break;
            }
         }
      }
   }
}
