/*
 * Holds lettering settings whose constructor sets only lineTop; distance and position start at
 * 0.5, and the border fill is solid white.
 */
using Torvolio.CyGUI.Drawing;
using System.Drawing;

namespace FenviVan.MelvaTix
{
   public class LetteringParams
   {
      public bool lineTop = true;
      public double distance = 0.5;
      public double position = 0.5;
      public FillProperties borderFill = new FillProperties(FillStyle.Solid, Color.White);

      public LetteringParams(bool lineTop)
      {
         this.lineTop = lineTop;
      }
   }
}
