using System.Collections.Generic;
using System.Drawing;
using Torvolio.PrilaZo.Drawing;

namespace Torvolio.PrilaZo.Drawing
{
    /// <summary>
    /// This class holds a cache for GDI pens. As such, it
    /// has a GetPen method. Used pens are not
    /// disposed immediately, instead a cache entry is maintained for
    /// each pen used. Before a new system resource is allocated,
    /// the cache is checked whether the resource exists. If yes,
    /// the resource will be used, otherwise a new resource is allocated
    /// and stored in the cache for future use.
    /// </summary>
    public class GdiCache : Singleton<GdiCache>
	{
		private readonly Dictionary<int, Pen> _pens = new Dictionary<int, Pen>();				

		protected GdiCache()
		{
		}

		/// <summary>
		/// Gets a Pen with the specified Color from the cache, and creates the Pen if not already in the cache.  
		/// </summary>
		/// <param name="color">The Color of the Pen.</param>
		/// <returns>A Pen matching the Color, with round start and end caps</returns>
		public Pen GetPen(Color color)
		{
		    // The key is the full ARGB value, so colours that differ only in alpha get separate
		    // pens.
		    int hash = color.ToArgb();

		    lock (_pens)
		    {
		        if (_pens.TryGetValue(hash, out Pen pen))
		        {
		            // A shared cached pen: callers must neither dispose nor change it.
		            return pen;
		        }

		        Pen alloc_pen = new Pen(color) { EndCap = System.Drawing.Drawing2D.LineCap.Round, StartCap = System.Drawing.Drawing2D.LineCap.Round };
		        _pens.Add(hash, alloc_pen);
		        return alloc_pen;
		    }
		} //end of the function

        /// <summary>
        /// Disposes all cached pens and clears the cache.
        /// </summary>
        public void ClearCache()
		{
            // Locked, like GetPen, so the dictionary does not change while it is enumerated.
            lock (_pens)
            {
                foreach (KeyValuePair<int, Pen> kvp in _pens)
                {
                    kvp.Value.Dispose();
                }
                _pens.Clear();
            }
        } //end of the function  
    } //end of the class
}
