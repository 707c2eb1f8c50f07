/*
 * Splits a closed polyhedron, given as faces of mesh node indices, into tetrahedra. Refresh builds
 * a per-node adjacency from the current face list: a ModelNode per index, with EdgeInfo entries
 * ordered in a ring around it. FindTetraeder uses that adjacency to pick a node with three
 * neighbours as apex, emits a MacroTetraeder from it, and rewrites the face list so the apex is
 * cut away. When peeling stops with more than three faces left, Divide cuts the solid at one node
 * into new ALL instances, which Calc processes recursively under one iteration counter held by the
 * root. Tetrahedra collect in Result, and Calc consumes the face list, so each instance computes
 * once.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Brivelin.PlugIns.PsiTherm3D.Mesh;
using Brivelin.CyMath;

namespace A
{
  internal class ALL : IDisposable
  {
    /// <summary>
    /// Node keys come from el.nodes when it is set, otherwise from the distinct indices of all
    /// faces in first-seen order; faces [1,2,3] and [3,2,4] give 1,2,3,4. Every index a face uses
    /// must be one of these keys, since Refresh indexes m_ModelNodes directly.
    /// </summary>
    public ALL( MacroMesh mesh , MacroBaseEle el , MacroSolidSurface[] surfaces )
    {
      m_Mesh = mesh ;
      m_El = el;
      if ( m_El.nodes == null )
      {
        var NodeGuids = new List<int>();
        foreach ( var surface in surfaces )
        {
          foreach ( var index in surface.indexList )
          {
            if ( !NodeGuids.Contains( index ) )
            {
              NodeGuids.Add( index ) ;
            }
          }
        }
        m_NodeGuids = NodeGuids.ToArray();
      }
      else
      {
        m_NodeGuids = new int[ m_El.nodes.Length ];
        for ( int i = 0 ; i < m_El.nodes.Length ; i++ )
        {
          m_NodeGuids[i] = m_El.nodes[i] ;
        }
      }
      // The working list holds new MacroSolidSurface objects built from the inputs, and later
      // steps remove and rewrite entries only in this list.
      m_SolidSurfaces = new List<MacroSolidSurface>();
      foreach ( var macroSolidSurface in surfaces )
      {
        m_SolidSurfaces.Add( new MacroSolidSurface( macroSolidSurface ) );
      }
      // Pre-filling the node table makes the first Refresh take its update branch instead of
      // rebuilding from the faces.
      m_ModelNodes = new Dictionary<int, ModelNode>();
      for ( int i = 0 ; i < m_NodeGuids.Length ; i++ )
      {
        m_ModelNodes.Add( m_NodeGuids[i] , new ModelNode() { guid = m_NodeGuids[i] } ) ;
      }
    }

    /// <summary>
    /// Collects tetrahedra from this instance and, through Calc, from every piece Divide produced.
    /// Read it before Dispose, which clears it and sets it to null.
    /// </summary>
    public List<MacroBaseEle> Result { get; set; } = new List<MacroBaseEle>() ;
 
    public void Dispose()
    {
      m_NodeGuids = null;
      m_ModelNodes = null;
      m_SolidSurfaces.Clear();
      m_SolidSurfaces = null;
      Result.Clear();
      Result = null;
    }

    /// <summary>
    /// Resets the shared counter and runs the recursive pass with this instance as root. The pass
    /// empties m_SolidSurfaces in its finally block, so a second call finds no faces and only
    /// reports whether Result already holds tetrahedra.
    /// </summary>
    public bool Calc()
    {
      m_iteration = 0;
      return Calc(this);
    }

    /// <summary>
    /// Peels as many tetrahedra as possible, then, if more than three faces remain and the root's
    /// counter is below MaxIterations, splits the rest with Divide and runs each piece with the
    /// same root. Each piece's Result is appended to this one. Because only the root counts, at
    /// most 20 Divide steps happen across the whole recursion. Any exception makes the call return
    /// false, while tetrahedra already added stay in Result.
    /// </summary>
    private bool Calc( ALL all )
    {
      try
      {
        MoreRegularTetrasGenerate();

        if ( m_SolidSurfaces.Count > 3 )
        {
          if ( all.m_iteration < MaxIterations )
          {
            all.m_iteration++;
            var Ks = Divide() ;
            foreach ( var key in Ks )
            {
              // The return value is ignored; a piece that yields nothing simply adds no
              // tetrahedra.
              bool erg = key.Calc( all ) ;
              if ( key.Result != null )
              {
                Result.AddRange( key.Result ) ;
              }
            }
          }
        }
        return Result.Count > 0 ;
      }
      catch
      {
        return false;
      }
      finally
      {
        m_SolidSurfaces.Clear();
      }
    }

    /// <summary>
    /// Adds one tetrahedron at the first node, in dictionary order, that passes isPyramidAt. It
    /// does not rewrite the face list, has no volume check and no exception handler. The faces are
    /// gathered from each edge's first face, and any count other than three distinct faces returns
    /// false.
    /// </summary>
    public bool CalcRegular()
    {
      Refresh();

      int key = -1;
      foreach ( var item in m_ModelNodes )
      {
        if ( isPyramidAt( item.Value ) )
        {
          key = item.Key;
          break;
        }
      }

      // kein Knoten ist eine Spitze einer Pyramide
      if ( key < 0 ) return false;

      var node = m_ModelNodes[key];

      int nAim = node.guid;
      int n0 = node.surfaceNodes[0].end;
      int n1 = node.surfaceNodes[1].end;
      int n2 = node.surfaceNodes[2].end;

      List<MacroSolidSurface> surfaces = new List<MacroSolidSurface>();
      foreach (var item in node.surfaceNodes)
      {
        if ( !surfaces.Contains( item.first ) ) surfaces.Add( item.first );
      }
      //zu viele Flaeschen an einem Punkt
      if ( surfaces.Count != 3 ) return false;


      int[] pyramidsIndizes = null;
      int[] triangleIndizes = null;
      List<MacroSolidSurface> triangles = new List<MacroSolidSurface>();
      // Runs only for i = 0. It finds the face holding the apex and its first two neighbours, then
      // reads which of the two directly follows the apex in that face's index order.
      for (int i = 0 ; i < 1 ; i++)
      {
        int next = (i + 1) % 3;

        n0 = node.surfaceNodes[i].end;
        n1 = node.surfaceNodes[next].end;

        MacroSolidSurface mss = null;
        foreach ( var surface in surfaces )
        {
          if ( surface.indexList.Contains( nAim ) && surface.indexList.Contains( n0 ) && surface.indexList.Contains( n1 ) )
          {
            mss = surface;
            break;
          }
        }

        List<int> aim = mss.indexList.ToList();
        int idx = aim.IndexOf( nAim );

        pyramidsIndizes = new int[3];
        pyramidsIndizes[0] = nAim;
        var sih = aim[( idx + 1 ) % aim.Count];
        pyramidsIndizes[1] = sih;
        // Example: apex 5 with ring neighbours 7, 8, 9 and face [5,8,7]. idx is 0 and sih is 8, so
        // this entry becomes 7 and triangleIndizes is {7, 8}.
        pyramidsIndizes[2] = sih == n0 ? n1 : n0;
        if ( triangleIndizes == null )
        {
          triangleIndizes = new int[] { pyramidsIndizes[2] , pyramidsIndizes[1] };
        }
      }

      pyramidsIndizes = new int[3];
      pyramidsIndizes[0] = triangleIndizes[0];
      pyramidsIndizes[1] = triangleIndizes[1];
      // The base is that pair plus the first ring neighbour not already in it; in the example
      // above this gives 7, 8, 9 with apex 5.
      for (int i = 0 ; i < 3 ; i++)
      {
        if ( !pyramidsIndizes.Contains( node.surfaceNodes[i].end ) )
        {
          pyramidsIndizes[2] = node.surfaceNodes[i].end;
          break;
        }
      }



      int n0Py = pyramidsIndizes[0];
      int n1Py = pyramidsIndizes[1];
      int n2Py = pyramidsIndizes[2];
      int nSpitzeTet = nAim;
      var tet = new MacroTetraeder( m_El.parent , n0Py , n1Py , n2Py , nSpitzeTet , false );

      Result.Add( tet );

      return Result.Count > 0;
    }

    /// <summary>
    /// Uses the same apex search and base selection as CalcRegular, and also cuts the apex out of
    /// the face list like FindTetraeder. It returns the tetrahedron instead of storing it. It
    /// returns null when fewer than three faces remain, no apex is found, the apex touches other
    /// than three faces, or an exception occurs. Unlike FindTetraeder it has no volume check.
    /// </summary>
    private MacroTetraeder CalcRegularLinq()
    {
      try
      {
        if ( m_SolidSurfaces.Count < 3 )
        {
          return null;
        }

        // dictionary austauschen, mit der Angabe welche Flächen zu welchem Knoten gehören
        Refresh();


        // richtige Spitze der Pyramide finden
        int index = -1;
        foreach ( var item in m_ModelNodes )
        {
          if ( isPyramidAt( item.Value ) )
          {
            index = item.Key;
            break;
          }
        }

        // kein Knoten ist eine Spitze einer Pyramide
        if ( index < 0 ) return null;

        // wir haben richtigen Punkt es folgt das Finden der Dreiecke zum Teilen des Polyeders
        var node = m_ModelNodes[index];

        int nAim = node.guid;
        int n0 = node.surfaceNodes[0].end;
        int n1 = node.surfaceNodes[1].end;
        int n2 = node.surfaceNodes[2].end;

        // Welche Flächen an diesem Knoten?
        List<MacroSolidSurface> surfaces = new List<MacroSolidSurface>( node.surfaces );


        //zu viele Flaeschen an einem Punkt
        if ( surfaces.Count != 3 ) return null;

        // Flaeche mit den Punkten von der Pyramidenspitze
        int[] pyramidsIndizes = null;

        // Berührungskante zwischen den beiden Pyramiden
        int[] triangleIndizes = null;

        List<MacroSolidSurface> triangles = new List<MacroSolidSurface>();
        for ( int i = 0 ; i < 1 ; i++ )
        {
          int next = ( i + 1 ) % 3;

          // und jetzt die Flaechen mit den passenden Kanten 
          n0 = node.surfaceNodes[i].end;
          n1 = node.surfaceNodes[next].end;

          MacroSolidSurface mss = null;
          foreach ( var surface in surfaces )
          {
            if ( surface.indexList.Contains( nAim ) && surface.indexList.Contains( n0 ) && surface.indexList.Contains( n1 ) )
            {
              mss = surface;
              break;
            }
          }

          List<int> aim = mss.indexList.ToList();
          int idx = aim.IndexOf( nAim );

          pyramidsIndizes = new int[3];
          pyramidsIndizes[0] = nAim;
          var sih = aim[( idx + 1 ) % aim.Count];
          pyramidsIndizes[1] = sih;
          pyramidsIndizes[2] = sih == n0 ? n1 : n0;
          if ( triangleIndizes == null )
          {
            triangleIndizes = new int[] { pyramidsIndizes[2] , pyramidsIndizes[1] };
          }
        }

        pyramidsIndizes = new int[3];
        pyramidsIndizes[0] = triangleIndizes[0];
        pyramidsIndizes[1] = triangleIndizes[1];
        for ( int i = 0 ; i < 3 ; i++ )
        {
          if ( !pyramidsIndizes.Contains( node.surfaceNodes[i].end ) )
          {
            pyramidsIndizes[2] = node.surfaceNodes[i].end;
            break;
          }
        }

        // neuen Tetraeder erzeugen aus unserer verdrehten Pyramide

        int n0Py = pyramidsIndizes[0];
        int n1Py = pyramidsIndizes[1];
        int n2Py = pyramidsIndizes[2];
        int nSpitzeTet = nAim;
        var tet = new MacroTetraeder( m_El.parent , n0Py , n1Py , n2Py , nSpitzeTet , false );
        if ( tet == null )
        {
          return null;
        }

        //Dreieck aus der alten Flaeche entfernen und neue Flaeche einsetzen 
        //per indizes wird das Dreieck aus der Flaeche entfernt
        List<MacroSolidSurface> platten = new List<MacroSolidSurface>();

        // Same face rewrite as in FindTetraeder: faces lose the apex, and faces left with two
        // indices are dropped.
        foreach ( var macroSolidSurface in m_SolidSurfaces )
        {
          if ( macroSolidSurface.indexList.Contains( nSpitzeTet ) )
          {
            var l = macroSolidSurface.indexList.ToList();
            int aim = l.IndexOf( nSpitzeTet );
            if ( aim >= 0 )
            {
              l.RemoveAt( aim );
              if ( l.Count > 2 )
              {
                macroSolidSurface.indexList = l.ToArray();
              }
              else
              {
                platten.Add( macroSolidSurface );
              }
            }
          }
        }

        if ( platten.Count > 0 )
        {
          foreach ( var macroSolidSurface in platten )
          {
            var baseref = m_SolidSurfaces.Remove( macroSolidSurface );
          }
        }


        // neue MacroSolidSurface an Polyeder adden
        var s = new MacroSolidSurface( pyramidsIndizes.Reverse().ToArray() );
        m_SolidSurfaces.Add( s );

        // Dictionary wieder leeren
        m_ModelNodes.Clear();

        return tet;
      }
      catch (Exception ex)
      {
        return null;
      }
    }


    /// <summary>
    /// Sums |a × b| over consecutive ring neighbours, with both edge vectors scaled by 100. Each
    /// pair therefore adds 20000 times the area of the triangle it spans with the node. Example:
    /// unit vectors along x and y give a = (100,0,0) and b = (0,100,0), adding 10000. FindTetraeder
    /// uses the sum only to rank candidate apexes.
    /// </summary>
    private double CalcVolume( ModelNode el )
    {
      // Versuch den Tetraedervolumen zu berechnen (Spatprodukt)
      double vol = 0;

      // Knoten in der Mitte
      Vector3 aim = m_Mesh.coords[el.guid].coord;

      for ( int i = 0 ; i < el.surfaceNodes.Count ; i++ )
      {
        int next = ( i + 1 ) % el.surfaceNodes.Count;

        Vector3 a = ( m_Mesh.coords[el.surfaceNodes[i].end].coord - aim ) * 100;
        Vector3 b = ( m_Mesh.coords[el.surfaceNodes[next].end].coord - aim ) * 100;

        var crossP = a.CrossProduct( b );
        if ( crossP != null )
        {
          vol += crossP.Length;
        }

      }

      return vol;
    }


    /// <summary>
    /// Peels one tetrahedron: it picks an apex with exactly three neighbours, builds the
    /// tetrahedron from it and them, removes the apex from the face list and closes the hole with
    /// the base triangle. It returns null when fewer than three faces remain, no apex qualifies,
    /// the apex touches other than three faces, the volume magnitude is below 1.25e-10, or an
    /// exception occurs. Except in the exception case, a null return leaves the faces unchanged.
    /// </summary>
    private MacroTetraeder FindTetraeder(  bool collect)
    {
      try
      {
        if ( m_SolidSurfaces.Count < 3 )
        {
          return null;
        }
        // dictionary austauschen, mit der Angabe welche Flächen zu welchem Knoten gehören
        Refresh();

        // richtige Spitze der Pyramide finden
        int index = -1;
        // With collect, candidates are tried in descending CalcVolume order, so the node with the
        // largest surrounding fan wins. Otherwise the first qualifying node in dictionary order is
        // taken.
        if ( collect )
        {
          // Test: die Spitze zuordnen, welche am weitesten herausragt
          foreach ( var kvp in m_ModelNodes ) kvp.Value.vol = CalcVolume( kvp.Value );
          foreach ( var item in m_ModelNodes.OrderByDescending( k => k.Value.vol ).ToList() )
          {
            if ( isPyramidAt( item.Value ) )
            {
              index = item.Key;
              break;
            }
          }
        }
        else
        {
          foreach ( var item in m_ModelNodes )
          {
            if ( isPyramidAt( item.Value ) )
            {
              index = item.Key;
              break;
            }
          }
        }

        // kein Knoten ist eine Spitze einer Pyramide
        if ( index < 0 ) return null;

        // wir haben richtigen Punkt es folgt das Finden der Dreiecke zum Teilen des Polyeders
        var node = m_ModelNodes[index];

        int nAim = node.guid;
        int n0 = node.surfaceNodes[0].end;
        int n1 = node.surfaceNodes[1].end;
        int n2 = node.surfaceNodes[2].end;

        // Welche Flächen an diesem Knoten?
        List<MacroSolidSurface> surfaces = new List<MacroSolidSurface>( node.surfaces );

        //zu viele Flaeschen an einem Punkt
        if ( surfaces.Count != 3 ) return null;

        // Flaeche mit den Punkten von der Pyramidenspitze
        int[] pyramidsIndizes = null;

        // Berührungskante zwischen den beiden Pyramiden
        int[] triangleIndizes = null;

        List<MacroSolidSurface> triangles = new List<MacroSolidSurface>();
        // Same single-pass base selection as CalcRegular, traced there with apex 5 and neighbours
        // 7, 8, 9.
        for ( int i = 0 ; i < 1 ; i++ )
        {
          int next = ( i + 1 ) % 3;
          // und jetzt die Flaechen mit den passenden Kanten 
          n0 = node.surfaceNodes[i].end;
          n1 = node.surfaceNodes[next].end;

          MacroSolidSurface mss = null;
          foreach ( var surface in surfaces )
          {
            if ( surface.indexList.Contains( nAim ) && surface.indexList.Contains( n0 ) && surface.indexList.Contains( n1 ) )
            {
              mss = surface;
              break;
            }
          }

          List<int> aim = mss.indexList.ToList();
          int idx = aim.IndexOf( nAim );

          pyramidsIndizes = new int[3];
          pyramidsIndizes[0] = nAim;
          // immer das nächste
          var sih = aim[( idx + 1 ) % aim.Count];
          pyramidsIndizes[1] = sih;
          pyramidsIndizes[2] = sih == n0 ? n1 : n0;
          if ( triangleIndizes == null )
          {
            triangleIndizes = new int[] { pyramidsIndizes[2] , pyramidsIndizes[1] };
          }
        }

        pyramidsIndizes = new int[3];
        pyramidsIndizes[0] = triangleIndizes[0];
        pyramidsIndizes[1] = triangleIndizes[1];
        for ( int i = 0 ; i < 3 ; i++ )
        {
          if ( !pyramidsIndizes.Contains( node.surfaceNodes[i].end ) )
          {
            pyramidsIndizes[2] = node.surfaceNodes[i].end;
            break;
          }
        }

        #region "schaunmermal"
        // neuen Tetraeder erzeugen aus unserer verdrehten Pyramide
        int n0Py = pyramidsIndizes[0];
        int n1Py = pyramidsIndizes[1];
        int n2Py = pyramidsIndizes[2];
        int nSpitzeTet = nAim;
        var tet = new MacroTetraeder( m_El.parent , n0Py , n1Py , n2Py , nSpitzeTet , false );
        // Near-flat tetrahedra are rejected before any face changes, so the solid stays intact for
        // Divide. The absolute value lets either orientation pass.
        if ( Math.Abs( tet.CalcVolume( m_Mesh ) ) < 1.25e-10 )
        {
          tet = null;
        }
        if ( tet == null )
        {
          return tet;
        }
        #endregion

        //Dreieck aus der alten Flaeche entfernen und neue Flaeche einsetzen 
        //per indizes wird das Dreieck aus der Flaeche entfernt
        List<MacroSolidSurface> platten = new List<MacroSolidSurface>();

        // Each face holding the apex loses it. A face with more than two indices left keeps the
        // shortened list; a triangle would shrink to an edge and is dropped. Example: with faces
        // [5,8,7], [5,7,9] and [5,9,8] around apex 5, all three are dropped. A quad [5,7,9,10]
        // would become [7,9,10] instead.
        foreach ( var macroSolidSurface in m_SolidSurfaces )
        {
          if ( macroSolidSurface.indexList.Contains( nSpitzeTet ) )
          {
            var l = macroSolidSurface.indexList.ToList();
            int aim = l.IndexOf( nSpitzeTet );
            if ( aim >= 0 )
            {
              l.RemoveAt( aim );
              if ( l.Count > 2 )
              {
                macroSolidSurface.indexList = l.ToArray();
              }
              else
              {
                platten.Add( macroSolidSurface );
              }
            }
          }
        }

        // Removal happens after the loop because removing from m_SolidSurfaces while a foreach
        // runs over it would throw.
        if ( platten.Count > 0 )
        {
          foreach ( var macroSolidSurface in platten )
          {
            var baseref = m_SolidSurfaces.Remove( macroSolidSurface );
          }
        }

        // neue MacroSolidSurface an Polyeder adden
        var s = new MacroSolidSurface( pyramidsIndizes.Reverse().ToArray() );
        // The base triangle closes the hole in reversed order; for base 7, 8, 9 the new face is
        // [9,8,7].
        m_SolidSurfaces.Add( s );

        // Dictionary wieder leeren
        m_ModelNodes.Clear();

        // m_ModelNodes was cleared just above, so the next Refresh rebuilds every node, including
        // its surfaces list, from the remaining faces. The update branch of Refresh would not
        // reset those lists, and the removed apex now drops out of the table.
        return tet;
      }
      catch (Exception ex)
      {
        return null;
      }
    }
    /// <summary>
    /// Peels up to MaxTetraeders tetrahedra into Result and stops at the first null. Only the first
    /// attempt ranks apexes by CalcVolume.
    /// </summary>
    private void MoreRegularTetrasGenerate()
    {
      for ( int i = 0 ; i < MaxTetraeders ; i++ )
      {
        // beim ersten Mal Maximum suchen
        var tet = FindTetraeder( i == 0 ) ;
        if ( tet == null )
        {
          break;
        }
        Result.Add( tet );
      }
    }
    /// <summary>
    /// Runs the same loop as MoreRegularTetrasGenerate.
    /// </summary>
    private void AllTetrasGenerate()
    {
      for ( int i = 0 ; i < MaxTetraeders ; i++ )
      {
        var tet = FindTetraeder( i == 0 ) ;
        if ( tet == null )
        {
          break;
        }
        Result.Add( tet );
      }
    }

    /// <summary>
    /// Treats two faces as the same when at least three indices of fl occur in mss, regardless of
    /// order. Example: [1,2,3] against [3,2,1,4] gives true; [1,2,5] against [1,2,3] gives false.
    /// </summary>
    private bool pointIsIn(MacroSolidSurface fl, MacroSolidSurface mss)
    {
      int i = 0;
      foreach ( int point in fl.indexList )
      {
        if ( mss.indexList.Contains( point ) )
        {
          i++;
        }
        // mehr als 2 Knoten gleich: gleiche Flaeche
        if ( i > 2 )
        {
          return true;
        }
      }
      return false;
    }

    /// <summary>
    /// True when fl matches any face in the list by the rule above; an empty list gives false.
    /// </summary>
    private bool pointIsIn(MacroSolidSurface fl, List<MacroSolidSurface> mss)
    {
      foreach ( var surface_i in mss )
      {
        if ( pointIsIn( fl , surface_i ) )
        {
          return true;
        }
      }
      return false;
    }



    /// <summary>
    /// Zerlegung eines Polyeders in 2 Pyramiden
    /// </summary>
    /// <returns></returns>
    private List<ALL> Divide()
    {
      // Cuts the solid at one node. The node's neighbour ring becomes a cut face. One piece is the
      // faces around the node closed by the cut; the other is the remaining faces closed by the
      // reversed cut. Returns zero, one or two new ALL instances, and an empty list when no node
      // qualifies.
      List<ALL> erg = new List<ALL>() ;
      // synchronisieren
      Refresh();

      // Knoten mit der kleinsten Anzahl von Teilflaechen finden
      int modelIndex = -1;
      // Picks the node with the fewest neighbours among those with more than two that pass
      // AreBaseColinear. Ties keep the first in dictionary order because the comparison is strict.
      int minPointCount = 1000000;
      foreach ( var node in m_ModelNodes )
      {
        // mehr als 2 Nachbarknoten
        if ( node.Value.surfaceNodes.Count > 2 )
        {
          // aber auch alle Punkte muesse in einer Ebene liegen
          if ( AreBaseColinear( node.Value ) )
          {
            if ( node.Value.surfaceNodes.Count < minPointCount )
            {
              minPointCount = node.Value.surfaceNodes.Count;
              modelIndex = node.Key;
            }
          }
        }
      }
      if ( modelIndex < 0 )
      {
        return erg;
      }

      ModelNode node_Selected = m_ModelNodes[modelIndex];

      // Knoten des Ueberstandes, der nun zu zwei Pyramiden zerteilt wird
      List<int> nodes = new List<int>();
      foreach ( var surfaceNode in node_Selected.surfaceNodes )
      {
        nodes.Add( surfaceNode.end );
      }

      MacroSolidSurface mss = new MacroSolidSurface( nodes.ToArray() );
      List<MacroSolidSurface> heteros = new List<MacroSolidSurface>();
      // A non-planar ring is fanned from its first node into nodes.Count - 2 triangles; ring
      // [a,b,c,d] gives [a,b,c] and [a,c,d]. A planar ring stays one polygon face.
      if ( !mss.ArePointsPlanar( m_Mesh ) )
      {
        for ( int i = 2 ; i < nodes.Count ; i++ )
        {
          int[] faceIndizes = { nodes[0], nodes[i - 1], nodes[i] };
          heteros.Add( new MacroSolidSurface( faceIndizes.ToArray() ) );
        }
      }
      else
      {
        heteros.Add( mss ) ;
      }

      // The first piece needs more than two faces at the node. Cut faces that match one of those
      // faces by pointIsIn are not added again.
      if ( node_Selected.surfaces.Count > 2 )
      {
        List<MacroSolidSurface> existsSurfaces = new List<MacroSolidSurface>( node_Selected.surfaces );

        // Zuerst neue SolidSurface hinzufuegen damit keine Ueberscheidunegn ( Flaechen inklusive Punkt 'node_Selected' von 'heteros' schon in 'solidSurfaces' enthalten ) vorkommen
        foreach ( var item in heteros )
        {
          if ( !pointIsIn( item , existsSurfaces ) )
          {
            existsSurfaces.Add( item ) ;
          }
        }
        ALL all;
        MacroSolid solid = new MacroSolid( m_El.parent );
        // Both pieces reuse m_El, so their node tables come from el.nodes when it is set, and from
        // their own faces otherwise.
        all = new ALL( m_Mesh , m_El , existsSurfaces.ToArray() )
        {
        };
        erg.Add( all );
      }

      List<MacroSolidSurface> restFlaechen = new List<MacroSolidSurface>();

      // The second piece keeps every face not attached to the chosen node, dropping any face that
      // matches one already kept.
      foreach ( var surface in m_SolidSurfaces )
      {
        // eigentlich ist ein gemeinsamer Knoten schon ausreichend, muesste aber noch bewiesen werden ...
        if ( !node_Selected.surfaces.Contains( surface ) )
        {
          if ( !pointIsIn( surface , restFlaechen ) )
          {
            restFlaechen.Add( surface );
          }
        }
      }

      // Alle heteros sind der Rest es gilt keine Ueberschneidungen zu bilden
      if ( restFlaechen.Count + heteros.Count >= 4 )
      {
        // Built only when kept faces plus cut faces number at least four, the face count of a
        // tetrahedron. The cut faces go in reversed, so the two pieces hold the cut with opposite
        // index order.
        foreach ( var item in heteros )
        {
          MacroSolidSurface tempSurface = new MacroSolidSurface( item ) ;
          tempSurface.Reverse();
          if ( !pointIsIn( tempSurface , restFlaechen ) )
          {
            restFlaechen.Add( tempSurface ) ;
          }
        }
        MacroSolid solid = new MacroSolid( m_El.parent );
        ALL all;
        all = new ALL( m_Mesh , m_El , restFlaechen.ToArray() )
        {
        };
        erg.Add( all );
      }
      return erg ;
    }



    /// <summary>
    /// Caps the number of Divide steps across one whole recursion, counted on the root instance.
    /// </summary>
    private const int MaxIterations = 20;
    /// <summary>
    /// Caps the tetrahedra peeled by one MoreRegularTetrasGenerate run of one instance.
    /// </summary>
    private const int MaxTetraeders = 100;

    private MacroMesh m_Mesh;
    private MacroBaseEle m_El;
    private int[] m_NodeGuids;
    /// <summary>
    /// Maps node index to its adjacency; filled by Refresh and cleared after each successful peel.
    /// </summary>
    private Dictionary<int , ModelNode> m_ModelNodes;
    /// <summary>
    /// Working face list, shrunk and rewritten by each peel and emptied when Calc finishes.
    /// </summary>
    private List<MacroSolidSurface> m_SolidSurfaces;

    private int m_iteration = 0;


    /// <summary>
    /// One edge from the owning node to end, with up to two faces that contain it. Refresh fills
    /// first and second through AddSurface.
    /// </summary>
    private class EdgeInfo
    {
      public MacroSolidSurface first;
      public MacroSolidSurface second;
      public int end;
    }

    /// <summary>
    /// Adjacency of one mesh node: surfaceNodes holds one EdgeInfo per neighbour, surfaces holds
    /// each face touching the node, and vol holds the CalcVolume ranking value.
    /// </summary>
    private class ModelNode
    {
      public int guid;
      public double vol;
      public List<EdgeInfo> surfaceNodes = new List<EdgeInfo>();
      public List<MacroSolidSurface> surfaces = new List<MacroSolidSurface>();
      public EdgeInfo FindElement(int matched)
      {
        foreach ( var item in surfaceNodes )
        {
          if ( item.end == matched )
          {
            return item ;
          }
        }
        return null;
      }
      /// <summary>
      /// Refresh calls this twice per face edge, once from each end. The first face on an edge
      /// creates its EdgeInfo. The second face fills second, and the two are swapped unless
      /// nodeGuid sits right after this node in first. Example: node 5 with first face [5,8,7] and
      /// nodeGuid 7 gives next 1, but 7 is at 2, so they swap. A third face on the edge overwrites
      /// second.
      /// </summary>
      public void AddSurface(int nodeGuid , MacroSolidSurface surface)
      {

        if ( !this.surfaces.Contains( surface ) )
        {
          this.surfaces.Add( surface );
        }
        var el =  FindElement( nodeGuid ) ;
        if ( el != null )
        {
          el.second = surface ;
          var last = el.first;
          var next = ( last.IndexOf( guid ) + 1 ) % el.first.indexList.Length;
          if ( el.first.IndexOf( nodeGuid ) != next )
          {
            var n = el.first;
            el.first = el.second;
            el.second = n;
          }
        }
        else
        {
          var item = new EdgeInfo() { end = nodeGuid , first = surface } ;
          surfaceNodes.Add( item );
        }

      }
      /// <summary>
      /// Reorders surfaceNodes into a ring around the node. Starting from the first entry, it steps
      /// into that entry's second face and takes the next remaining entry whose end lies in that
      /// face. The list is replaced only once every entry is placed; a null face or a failed search
      /// returns early and keeps the old order. CalcVolume, AreBaseColinear and isPyramidAt read
      /// consecutive entries of this ring.
      /// </summary>
      public void MakeSurfaceCyclic()
      {
        if ( surfaceNodes.Count < 2 )
        {
          return;
        }
        var rest = new List<EdgeInfo>( surfaceNodes );
        var sorted = new List<EdgeInfo>();
        var start = surfaceNodes[0];
        rest.Remove( start );
        sorted.Add( start );
        MacroSolidSurface surface = start.second;
        EdgeInfo found = null;
        int i = 0;
        while ( i < surfaceNodes.Count && rest.Count > 0 )
        {
          if ( surface == null )
          {
            return;
          }
          foreach ( var item in rest )
          {
            if ( surface.indexList.Contains( item.end ) )
            {
              found = item;
              break;
            }
          }
          if ( found != null )
          {
            sorted.Add( found );
            rest.Remove( found );
            surface = found.second;
          }
          else
          {
            return;
          }
          i++;
        }
        if ( rest.Count == 0 )
        {
          surfaceNodes.Clear();
          surfaceNodes.AddRange( sorted );
        }
      }
    }

    /// <summary>
    /// Rebuilds adjacency from m_SolidSurfaces. An empty table is refilled with one node per index
    /// found in the faces. A non-empty table keeps its nodes and their surfaces lists and only
    /// clears surfaceNodes. A face index missing from the table makes the dictionary indexer throw.
    /// </summary>
    private void Refresh()
    {
      if ( m_ModelNodes.Count == 0 )
      {
        foreach ( var surface in m_SolidSurfaces )
        {
          foreach ( int nodeGuid in surface.indexList )
          {
            if ( !m_ModelNodes.ContainsKey( nodeGuid ) )
            {
              m_ModelNodes.Add( nodeGuid , new ModelNode() { guid = nodeGuid } );
            }
          }
        }
      }
      else
      {
        using ( var it = m_ModelNodes.GetEnumerator() )
        {
          while ( it.MoveNext() )
          {
            var kvp = it.Current;
            kvp.Value.surfaceNodes.Clear();
          }
        }
      }

      using ( var it = m_SolidSurfaces.GetEnumerator() )
      {
        while ( it.MoveNext() )
        {
          MacroSolidSurface macroSurface = it.Current;
          int len = macroSurface.indexList.Length;
          for ( int index = 0 ; index < len ; index++ )
          {
            int start = macroSurface.indexList[index];
            // Wraps around so the last index pairs with the first: [5,8,7] yields edges 5-8, 8-7
            // and 7-5, each registered at both ends.
            int end = macroSurface.indexList[( index + 1 ) % len];

            m_ModelNodes[start].AddSurface( end , macroSurface ) ;
            m_ModelNodes[end].AddSurface( start , macroSurface ) ;
          }
        }
      }
      using ( var it = m_ModelNodes.GetEnumerator() )
      {
        while ( it.MoveNext() )
        {
          var kvp = it.Current;
          kvp.Value.MakeSurfaceCyclic();
        }
      }
    }
    /// <summary>
    /// Überprüfung ob alle Flächen in einer Reihe liegen
    /// </summary>
    /// <param name="el"></param>
    /// <returns></returns>
    private bool AreBaseColinear(ModelNode el)
    {
      // For each consecutive pair of ring neighbours it takes the normalised dot product of their
      // vectors from the node. It returns false when that value is outside [-1, 1] or its angle
      // exceeds 180 degrees. An empty ring gives true. Divide uses it to filter candidate nodes.
      for ( int i = 0 ; i < el.surfaceNodes.Count ; ++i )
      {
        int nextI = ( i + 1 ) % el.surfaceNodes.Count;
        var a = m_Mesh.coords[el.surfaceNodes[i].end].coord - m_Mesh.coords[el.guid].coord;
        var b = m_Mesh.coords[el.surfaceNodes[nextI].end].coord - m_Mesh.coords[el.guid].coord;

        var monoxen = Vector3.DotProduct( a , b ) / ( a.Length * b.Length );
        if ( monoxen < -1 ||  monoxen > 1 )
        {
          return false;
        }
        // Winkel groeßer 180 ergeben verdrillte Flaeche
        if ( Math.Acos( monoxen ) * 180d / Math.PI > 180d )
        {
          return false;
        }
      }
      return true;
    }

    /// <summary>
    /// Requires exactly three neighbours, then applies the same consecutive-pair angle test as
    /// AreBaseColinear. Here both vectors point toward the node, which leaves the dot-product ratio
    /// unchanged.
    /// </summary>
    private bool isPyramidAt(ModelNode el)
    {
      if ( el.surfaceNodes.Count != 3 ) return false;

      for ( int i = 0 ; i < el.surfaceNodes.Count ; ++i )
      {
        int nextI = ( i + 1 ) % el.surfaceNodes.Count;
        var a = m_Mesh.coords[el.guid].coord - m_Mesh.coords[el.surfaceNodes[i].end].coord;
        var b = m_Mesh.coords[el.guid].coord - m_Mesh.coords[el.surfaceNodes[nextI].end].coord;

        var monoxen = Vector3.DotProduct( a , b ) / ( a.Length * b.Length );
        if ( monoxen < -1 ||  monoxen > 1 )
        {
          return false;
        }
        // Winkel groeßer 180 ergeben verdrillte Flaeche
        if ( Math.Acos( monoxen ) * 180 / Math.PI > 180 )
        {
          return false;
        }
      }
      return true;
    }
    /// <summary>
    /// Returns the summed distance from the node to its neighbours, for example 3 for three
    /// neighbours at distance 1.
    /// </summary>
    private double Volume(ModelNode el)
    {
      double sum = 0;
      foreach ( var item in el.surfaceNodes )
      {
        sum += m_Mesh.coords[el.guid].coord.GetDistanceTo( m_Mesh.coords[item.end].coord );
      }
      return sum;
    }
    /// <summary>
    /// Returns the mean distance from the node to its neighbours, or 0 when it has none.
    /// </summary>
    private double Area(ModelNode el)
    {
      double sum = 0;
      if ( el.surfaceNodes.Count > 0 )
      {
        foreach ( var item in el.surfaceNodes )
        {
          sum += m_Mesh.coords[el.guid].coord.GetDistanceTo( m_Mesh.coords[item.end].coord );
        }
        sum /= el.surfaceNodes.Count;
      }
      return sum;
    }
  }
}
