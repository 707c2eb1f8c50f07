/*
 * Returns a new AutoCNC attribute with value "1" on each call, and carries an isAutoCnc flag.
 */
using Torvolio.CyNcStruct;

namespace FenviVan.MelvaTix
{
   public class CncParaEvents
   {
      public bool isAutoCnc;

      public static NcAttribute CreateAutoNcAttribute()
      {
         NcAttribute a = new NcAttribute("AutoCNC", "1", false);
         return a;
      }
   }
}
