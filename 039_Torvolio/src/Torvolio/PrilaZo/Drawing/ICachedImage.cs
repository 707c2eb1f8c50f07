/*
 * Exposes an image together with its file name, both read-only.
 */
using System.Drawing;

namespace Torvolio.PrilaZo.Drawing {
  public interface ICachedImage {
    string FileName { get; }
    Image Image { get; }
  }
}
