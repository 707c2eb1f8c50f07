/*
 * Flags enum for viewer toolbar options; its one member, None, is zero.
 */
namespace Torvolio.DalbeNia {

   using System;

   using Torvolio.CyCore.Collections;

   [Flags]
   public enum ViewerToolbarFlags {
      None              = 0x00,
   }
}
