/*
 * Holds a 3D polygon outline together with the object it belongs to, and supplies static 2D
 * polygon helpers for clipping and union. ClipPoly2Ex splits a clip result into outer contours and
 * holes and reassembles them into polygons with holes. Union merges a list of polygons by
 * repeatedly joining pairs that combine into a single piece, using UnionTwo2Exs. UnionTwo2Exs
 * lifts the contours to z = 0 and unions them in 3D. On any exception, ClipPoly2Ex returns null
 * and Union returns an empty list.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Torvolio.CyMath;
using Torvolio.CyMath.Geo3D;
using Torvolio.CyMath.Geo2D;
using Torvolio.CyMath.Collections;

using Torvolio.CyCore;
using Torvolio.CyCore.Guides;


using FenviVan.MelvaTix.Elements.Beams;
using Torvolio.CyRoof;

namespace FenviVan.MelvaTix.Tools.VisualSurfaceDectetion
{
    public class VisibleSurface
    {

        private Object parentObject;
        private Poly3Ex poly3Ex;
        private ViewMan2D viewMan2D;
       
        #region Public properties

        public Object ParentObject
        {
            get
            {
                return parentObject;
            }
        }

        public Poly3Ex Conturs
        {
            get
            {
                return poly3Ex;
            }
        }

        public ViewMan2D ViewMan2D
        {
            get { return viewMan2D; }
            set { viewMan2D = value; }
        }

        #endregion end Public properties



/// <summary>
/// Keeps both references as given; nothing is copied or validated.
/// </summary>
public VisibleSurface(Object parentObject, Poly3Ex conturs) 
        {
            

            this.poly3Ex = conturs;
             this.parentObject = parentObject;
            
        
        }

        /// <summary>
        /// Applies the operation type to sub against every contour of ope. Returns null when
        /// clipping yields nothing, when no usable outer contour remains, or when any step throws.
        /// </summary>
        public static List<Poly2Ex> ClipPoly2Ex(Poly2Clipper.OperationType type, Poly2Ex sub, Poly2Ex ope)
        {
            try
            {
                List<Poly2Ex> listPoly2Ex = new List<Poly2Ex>();

                Poly2List poly2List = Poly2Clipper.Clip(type, sub, ope.Contours);
                if (poly2List == null || poly2List.Count < 1)
                    return null;

                Poly2List unioned = new Poly2List();

                foreach (Poly2 item in poly2List)
                {
                    // Each result is marked closed before its winding is read.
                    item.Closed = true;
                    if (item.Winding == Torvolio.CyMath.Util.WindingRule.POSITIVE)
                    {
                        item.RemoveUnnecessaryPoints();
                        // Contours left with two or fewer points after cleanup are dropped as
                        // degenerate.
                        if (item.Points.Count > 2)
                        {
                            unioned.Add(item);
                        }
                    }
                }
                if (unioned.Count < 1)
                    return null;


                Poly2List holes = new Poly2List();

                foreach (Poly2 item in poly2List)
                {
                    // are there internal holes ?
                    if (item.Winding == Torvolio.CyMath.Util.WindingRule.HOLE)
                    {

                        item.RemoveUnnecessaryPoints();
                        if (item.Points.Count > 2)
                        {
                            holes.Add(item);
                        }
                    }
                }

                foreach (Poly2 item in unioned)
                {
                    Poly2Ex poly2ex = new Poly2Ex();
                    poly2ex.AddPoly(item);

                    // Every hole that overlaps an outer contour is attached to it, so a hole
                    // overlapping two outers is added to both.
                    foreach (Poly2 holeItem in holes)
                    {
                      
                        Poly2List intersectedHole = Poly2Clipper.Clip(Poly2Clipper.OperationType.Intersection, item, holeItem);

                        if (intersectedHole != null && intersectedHole.Count > 0)
                        {
                            poly2ex.AddHole(holeItem);
                        }
                    }


                    listPoly2Ex.Add(poly2ex);

                }
                return listPoly2Ex;
            }
            catch
            {

                return null;
            }
        }



        /// <summary>
        /// Places all contours of both inputs at z = 0, unions them, and projects each resulting
        /// Poly3 back along Z into its own single-contour Poly2Ex.
        /// </summary>
        static List<Poly2Ex> UnionTwo2Exs(Poly2Ex a, Poly2Ex b)
        {
            Poly3List a3 = new Poly3List();
            foreach (Poly2 item in a.Contours)
            {
                a3.Add(new Poly3(item, 0));
            }
            foreach (Poly2 item in b.Contours)
            {
                a3.Add(new Poly3(item, 0));
            }
            Poly3List outPoly3 = Poly3W.Union(a3);
            List<Poly2Ex> poly2ExList = new List<Poly2Ex>();
            foreach (Poly3 item in outPoly3)
            {
                poly2ExList.Add(new Poly2Ex(new Poly2(item, Torvolio.CyMath.Util.AxisType.Z)));
            }

            return poly2ExList;
        }

        /// <summary>
        /// An empty input gives a new empty list, and a single-item input is returned as the same
        /// list instance.
        /// </summary>
        public static List<Poly2Ex> Union(List<Poly2Ex> toUnion2D)
        {
            try
            {
                if (toUnion2D.Count < 1)
                    return new List<Poly2Ex>();

                if (toUnion2D.Count == 1)
                    return toUnion2D;

                List<Poly2Ex> clearedPoly2Ex = new List<Poly2Ex>();
               
                foreach (Poly2Ex item in toUnion2D)
                {
                    
                    Poly2Ex itemCopy = new Poly2Ex();
                    foreach (Poly2 item2 in item.Contours)
                    {
                      Poly2 clearedItem = item2.Clone() as Poly2;
                      if (clearedItem != null)
                      {
                          clearedItem.RemoveUnnecessaryPoints();
                          if (clearedItem.Points.Count > 2)
                          {
                              itemCopy.AddContour(clearedItem);
                          }
                      }
                    }
                    // Inputs whose first surviving contour is a hole are skipped. For the rest,
                    // every contour, holes included, becomes its own Poly2Ex.
                    if (itemCopy.ContourCount > 0 && !itemCopy.ContourIsHole(0))
                    {
                        
                        foreach (Poly2 item3 in itemCopy.Contours)
                        {
                            clearedPoly2Ex.Add(new Poly2Ex(item3));
                        }
                    }
                       
                }

                // With only one usable piece, a copy of the original input list is returned, not
                // the cleaned piece.
                if (clearedPoly2Ex.Count == 1)
                    return new List<Poly2Ex>(toUnion2D);



               List<Poly2Ex> unioned = new List<Poly2Ex>();
             
                if (clearedPoly2Ex.Count == 2)
                {

                    unioned = UnionTwo2Exs(clearedPoly2Ex[0], clearedPoly2Ex[1]);
                    if (unioned == null)
                        return  toUnion2D;

                     

                }
                else
                {
                    List<Poly2Ex> poly2Exes = new List<Poly2Ex>();
                    foreach (Poly2Ex p in  clearedPoly2Ex)
                    {
                        poly2Exes.Add(p.Clone() as Poly2Ex);
                    }

                    // Greedy merge: the first entry is tried against each later one until a pair
                    // unions into one piece. Example with A overlapping C but not B: A∪C replaces
                    // A and C is removed. A∪C then fails against B, so it moves to the output, and
                    // B alone follows.
                    while (poly2Exes.Count > 0)
                    {
                        Poly2Ex sub = poly2Exes[0];
                        Poly2Ex ope = null;
                        List<Poly2Ex> uni = null;
                        for (int i = 1; i < poly2Exes.Count; i++)
                        {
                            Poly2Ex poly2Ex = poly2Exes[i];
                            uni = UnionTwo2Exs(sub, poly2Ex);
                            // A count of 1 means the two outlines merged into one piece; more
                            // pieces mean they stay separate.
                            if (uni != null && uni.Count == 1)
                            {
                                sub = poly2Exes[0];
                                ope = poly2Exes[i];
                                break;
                            }
                        }
                        if (ope == null)
                        {
                            unioned.Add(sub);
                            poly2Exes.Remove(sub);
                        }
                        else
                        {
                            poly2Exes.Remove(ope);
                            // The merged outline overwrites the first entry, and the next pass
                            // starts again from it.
                            poly2Exes[0].CopyValuesFrom(uni[0]);
                        }

                    }

                }
                List<Poly2Ex> resultPoly2Ex = new List<Poly2Ex>();

                // Rebuilds each result: contours flagged as holes by their index are added as
                // holes, and the rest as outer polygons.
                foreach (Poly2Ex item in unioned)
                {
                    Poly2Ex poly2ex2 = new Poly2Ex();
                    foreach (Poly2 item2 in item.Contours)
                    {
                        if (item.ContourIsHole(item.Contours.IndexOf(item2)))
                        {
                            poly2ex2.AddHole(item2);
                        }
                        else
                        {
                            poly2ex2.AddPoly(item2);
                        }

                    }
                    resultPoly2Ex.Add(poly2ex2);
                }

                return resultPoly2Ex;

            }
            catch 
            {
                // Any failure during the union yields an empty list.
                return new List<Poly2Ex>();
            }

            
        }
     
    
    
    
    }
}
