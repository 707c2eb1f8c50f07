/*
 * Loads embedded images, localized strings and GUIDs from the assembly that holds this class. The
 * static constructor creates both resource managers once, before any member is used. Each bitmap
 * comes from a manifest resource under "Images.", found relative to the namespace of AECEvents.
 * The sized overloads rescale that image and dispose the source.
 */
using System;
using System.Drawing;
using System.Resources;

namespace FenviVan.MelvaTix
{
   public sealed class ResourceHelper
   {
      static ResourceManager _manager;
      static ResourceManager _guids;

      static ResourceHelper()
      {
         _manager = new ResourceManager("FenviVan.MelvaTix.Resources.Strings", typeof(ResourceHelper).Assembly);
         _guids = new ResourceManager("FenviVan.MelvaTix.Resources.Guids", typeof(ResourceHelper).Assembly);
      }

      public static Bitmap LoadBitmap(string name)
      {
         // Bitmap(Type, string) prefixes the namespace of the type, so e.g. "Open.png" is looked
         // up as FenviVan.MelvaTix.Images.Open.png.
         return new Bitmap(typeof(AECEvents), "Images." + name);
      }

      public static Bitmap LoadBitmap(string name, int size)
      {
         // Scales to a square of size by size; the bitmap loaded first is disposed.
         using (Bitmap image = new Bitmap(typeof(AECEvents), "Images." + name))
         {
            return new Bitmap(image, size, size);
         }
      }

      public static Bitmap LoadBitmap(string name, int x, int y)
      {
         using (Bitmap image = new Bitmap(typeof(AECEvents), "Images." + name))
         {
            return new Bitmap(image, x, y);
         }
      }

      /// <summary>
      /// Any exception thrown by the lookup falls back to returning the key itself. A key that is
      /// missing from the resources returns null and does not throw.
      /// </summary>
      public static string GetString(string name)
      {
         try
         {
            return _manager.GetString(name);
         }
         catch
         {
            return name;
         }
      }

      public static Guid GetGuid(string guidName)
      {
         // Throws if the key is absent, because null reaches the Guid constructor, or if the
         // stored text is not a GUID.
         return new Guid(_guids.GetString(guidName));
      }

      public ResourceHelper()
      {
      }
   }
}
