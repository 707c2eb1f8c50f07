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

      void InitializeComponent()
      {
      }

      /// <summary>
      /// Maps the base ValueType onto the add-on's own enum; any base type other than these three
      /// reads back as Nothing.
      /// </summary>
      public eBatiNumericValueType BatiValueType
      {
         get
         {
            switch (this.ValueType)
            {
               case NumericValueType.Common:
                  return eBatiNumericValueType.Nothing;
               case NumericValueType.Angle:
                  return eBatiNumericValueType.Angle;
               case NumericValueType.Length:
                  return eBatiNumericValueType.Length;
               default:
                  return eBatiNumericValueType.Nothing;
            }
         }
         set
         {
            switch (value)
            {
               case eBatiNumericValueType.Nothing:
                  this.ValueType = NumericValueType.Common;
                  break;
               case eBatiNumericValueType.Angle:
                  this.ValueType = NumericValueType.Angle;
                  break;
               case eBatiNumericValueType.Length:
                  this.ValueType = NumericValueType.Length;
                  break;
               // Values outside the three known ones leave ValueType unchanged.
               default:
                  break;
            }
         }
      }
   }
}
