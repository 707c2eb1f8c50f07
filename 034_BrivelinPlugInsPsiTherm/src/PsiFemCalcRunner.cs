/*
 * Drives a two-dimensional heat-conduction calculation for a PsiDetailElement and writes the
 * results as text. NewCalcPsiProceed and NewCalcFValProceed each reuse or build a mesh
 * (FemCalcPsiFirst), create a HeatConduction2D model, solve it in ConvergenceCheck001 and
 * optionally refine it in ConvergenceOutputAndCheckUp. The first then evaluates boundary flows in
 * femOutputPsiP or femOutputPsiF; the second solves one clone per room to fill a room coupling
 * matrix. All text passes through femWriteln and femWrite, which report to a BackgroundWorker or
 * write to the protocol, and where a pending cancel becomes an exception. The element's model,
 * mesh and result objects are replaced as the run advances.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using Brivelin;
using System.Windows.Forms;
using Application = System.Windows.Forms.Application;
using System.Globalization;
using System.ComponentModel;
using System.Threading;
using Torvolio.CyMath.Geo2D;
using DraraLio;
using DraraLio.Fem2DHeat;
using Brivelin.PlugIns.PsiTherm.Elements;
using Brivelin.PlugIns.PsiTherm.Elements.SuperElements;
using Brivelin.PlugIns.PsiTherm.Elements.Boundarys;
using Torvolio.CyCore;
using Torvolio.CyCore.Collections;
using Torvolio.CyMath;
using DraraLio.FemMath;
using Brivelin.PlugIns.PsiTherm.Mesh;
using Brivelin.PlugIns.PsiTherm.Forms;
using Brivelin.PlugIns.PsiTherm.Calculation;
using Torvolio.CaltaRa;
using Brivelin.PlugIns.PsiTherm.L2DMatrix;
using ZT = A.ZT;
using MeshNode = A.MeshNode;
using MeshFace = A.KM;
using FaceLink = A.WM;

namespace Brivelin.PlugIns.PsiTherm
{
    class PsiFemCalcRunner
    {
        /// <summary>
        /// Threshold on a boundary entry's rs in ResultOfConvergence: an fvalue02_Flow entry whose
        /// rs is below it makes the convergence comparison fall back to the total heat flow per
        /// meter of both models.
        /// </summary>
        internal const double AeStarDrawingStandard = 0.005;
        /// <summary>
        /// Threshold on rs in the flow tables and sums: rs values below it are printed as 0, and
        /// positive flows only count toward the inside sums of femOutputPsiP when their rs is above
        /// it.
        /// </summary>
        internal const double cSmallZero = 0.0051;

        /// <summary>
        /// Target of all text when no BackgroundWorker is set; many output blocks test it and are
        /// skipped entirely when it is null.
        /// </summary>
        PsiThermCalcProtocol femProtocol;
        IView myView;
        PsiDetailElement myPsiElement;
        /// <summary>
        /// Mesh the runner works on; taken from or stored into myPsiElement.Mesh when a calculation
        /// starts, and used again by the refinement passes and as the source of the per-room
        /// models.
        /// </summary>
        FemMesh2D femCalc;
        /// <summary>
        /// Optional worker; when it is set, text goes out as progress reports instead of protocol
        /// writes, and its CancellationPending flag is polled on every full line.
        /// </summary>
        BackgroundWorker worker;
        /// <summary>
        /// DoWork arguments belonging to the worker; CancelBackgroundWorker sets Cancel on this
        /// instance, and the error boxes test it to stay silent after a user cancel.
        /// </summary>
        DoWorkEventArgs eWorker;

        /// <summary>
        /// Lets the caller read the Cancel flag set during the run, since the calculation methods
        /// themselves only report success as a bool.
        /// </summary>
        internal DoWorkEventArgs DoWorkEventArgsWorker
        {
            get { return eWorker; }
        }

        /// <summary>
        /// Creates a runner without a worker: every line then goes straight to the protocol, so the
        /// protocol has to be non-null for output to work.
        /// </summary>
        public PsiFemCalcRunner(PsiThermCalcProtocol protocol, IView m_view, PsiDetailElement psiElement)
        {
            femProtocol = protocol;
            myView = m_view;
            myPsiElement = psiElement; 
        }

        /// <summary>
        /// Creates a runner that reports through a BackgroundWorker; the given DoWorkEventArgs is
        /// the instance whose Cancel flag is set when the user cancels.
        /// </summary>
        public PsiFemCalcRunner(PsiThermCalcProtocol protocol, IView m_view,
        PsiDetailElement psiElement, BackgroundWorker worker, DoWorkEventArgs e)
        {
            femProtocol = protocol;
            myView = m_view;
            myPsiElement = psiElement; 
            this.worker = worker;
            this.eWorker = e;
        }

        /// <summary>
        /// These properties read through myPsiElement on every access, so after FemHeat or a result
        /// object is replaced (for example by the refinement steps) they return the new instance,
        /// not the one current when the runner was created.
        /// </summary>
        private PsiDetailProperties psiProps
        {
            get { return myPsiElement.PsiProps; }
        }
        private HeatConduction2D myFem
        {
            get { return myPsiElement.FemHeat; }
        }
        private ResultPsiValuesClass resultsPsiCalc
        {
            get { return myPsiElement.ResultsPsiCalc; }
        }
        private ResultFValuesClass resultsFValCalc
        {
            get { return myPsiElement.ResultsFValCalc; }
        }
        /// <summary>
        /// Position of the lowest inside surface temperature; femOutputPsiF stores it on the
        /// element and copies it into the FRsi position properties.
        /// </summary>
        private Vector2 psi_PosOfMinTempInside
        {
            get { return myPsiElement.PosOfMinTempInside; }
            set { myPsiElement.PosOfMinTempInside = value;}
        }

        /// <summary>
        /// Turns a pending cancellation into an exception: Cancel is set on the DoWork arguments
        /// first so the worker ends as cancelled, then FemExceptionCancelByUser unwinds the
        /// calculation. It is private and called only from femWriteln, so a cancel request takes
        /// effect at the next full line of output.
        /// </summary>
        private void CancelBackgroundWorker()
        {
            if (worker != null)
            {
                if (worker.CancellationPending == true)
                {
                    eWorker.Cancel = true;
                    throw new FemExceptionCancelByUser();
                }
            }
        }
        /// <summary>
        /// Runs a complete psi- or f-value calculation and returns false on failure. Order: header
        /// text, element initialisation, mesh reuse or creation, mode adjustments, model creation,
        /// first solve, optional convergence and refinement, result output. Every exception,
        /// including the cancellation thrown from femWriteln, is caught at the end and becomes
        /// false, so only the DoWork arguments tell a cancel apart from an error.
        /// </summary>
        public bool NewCalcPsiProceed()
        {    
            try
            {
                // Header text is written only when the FEM calculation is requested; the same flag
                // later decides whether anything is solved at all.
                if (psiProps.CalcWithFemCalculation)
                {
                    switch (psiProps.CalcType)
                    {
                        case ePsiThermTypeOfCalculation.psiValue:
                            femWriteln(ZT.L(73037));
                            femRessourceText(ZT.L(73179), ZT.L(18424));
                            femWriteln(ZT.L(73037));
                            femWriteln("");
                            break;
                        case ePsiThermTypeOfCalculation.fValue:
                            femWriteln(ZT.L(73037));
                            femRessourceText(ZT.L(73226), ZT.L(18449));
                            femWriteln(ZT.L(73037));
                            femWriteln("");
                            break;
                    }
                }
                // The element is initialised from the view before its mesh is built or reused,
                // because the mesh and its boundary data are derived from the element.
                myPsiElement.InitFromData(myView);
                // An existing mesh on the element is reused unchanged; only a newly created one
                // gets the event handler and the preparation in FemCalcPsiFirst (initialisation,
                // material check, optional topology optimisation, net generation).
                if ((femCalc = myPsiElement.Mesh) == null)
                {
                    femCalc = myPsiElement.Mesh = myPsiElement.New2DMesh();
                    // Subscribed before FemCalcPsiFirst so the mesh's own progress events during
                    // preparation already reach the protocol through OnCalculateForm.
                    femCalc.MeshEvent += new A.LR.TM(OnCalculateForm);
                   
                    if (!FemCalcPsiFirst(myView))
                    {
                        // No error box when the failure followed a user cancel, which has already
                        // set Cancel.
                        if (eWorker.Cancel == false)
                        {
                            String msg0 = ResourceHelper.GetString(ZT.L(20978));
                            String msg1 = ResourceHelper.GetString(ZT.L(771));

                            DialogResult result1 = MessageBox.Show(msg0, msg1, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }

                        return false;
                    }               
                }
                // Refreshed on every run, also when the mesh is reused, because the element's
                // boundary conditions may have changed since the mesh was built.
                myPsiElement.CountOfDifferentTemperatureBCs = myPsiElement.CountMyTemperatureBCs();

                // In reference mode with the reference or real-geometry module type, convergence
                // checking and automatic refinement are switched off on the properties themselves,
                // so the change persists after this run and ConvergenceOutputAndCheckUp does
                // nothing.
                if (psiProps.Modus == ePsiThermModus.psiTherm_Refenz)
                {
                    if ((psiProps.ModuleCalcType == ePsiThermModuleCalcType.reference) |
                        (psiProps.ModuleCalcType == ePsiThermModuleCalcType.real_geometry))
                    {
                         psiProps.CalcCheckConvergence =  psiProps.CalcWithAutoRefine = false;                       
                    }
                }

                // Any stored plot belongs to the previous model and is dropped before a new model
                // is created.
                myPsiElement.FemPlot = null;
                switch (psiProps.CalcType)
                {
                    case ePsiThermTypeOfCalculation.psiValue:
                        // The worker and its arguments are handed to the new model; a fresh result
                        // object is created only for the selected calculation type, the other one
                        // stays as it was.
                        myPsiElement.FemHeat = femCalc.CreateFemHeat(eMeshCalcType.psiValue, worker, eWorker);
                        myPsiElement.ResultsPsiCalc =  new ResultPsiValuesClass();
                        break;
                    case ePsiThermTypeOfCalculation.fValue:
                        myPsiElement.FemHeat = femCalc.CreateFemHeat(eMeshCalcType.fValue, worker, eWorker);
                        myPsiElement.ResultsFValCalc = new ResultFValuesClass();
                        break;
                }
                if (psiProps.CalcWithFemCalculation)
                {
                    if (myPsiElement.FemHeat != null)
                    {
                        // Meshes whose node count reaches PsiTherm.MaxCountNodes are neither
                        // solved nor evaluated, yet the method still returns true.
                        if (femCalc.ik.Count < (int)PsiTherm.MaxCountNodes)
                        {
                            bool b_convergence;
                            double convergence;
                            // First solve of the new model. ConvergenceCheck001 always reports
                            // b_convergence as true, so ConvergenceOutputAndCheckUp below takes
                            // its branches for hasFlowTemperature true.
                            if (!ConvergenceCheck001(out b_convergence, out convergence))
                                return false;
                            // May replace myPsiElement.FemHeat with a refined model; the output
                            // methods below then evaluate that refined model through the myFem
                            // property.
                            if (!ConvergenceOutputAndCheckUp(b_convergence, ref convergence))
                                return false;

                            switch (psiProps.CalcType)
                            {
                                case ePsiThermTypeOfCalculation.psiValue:
                                    femOutputPsiP();
                                    break;
                                case ePsiThermTypeOfCalculation.fValue:
                                    femOutputPsiF();
                                    break;
                            }
                            // The closing banner is written only with a protocol, unlike the
                            // opening one.
                            if (femProtocol != null)
                            {
                                femWriteln(ZT.L(73269));
                                femRessourceText(ZT.L(73386), ZT.L(19468));
                                femWriteln(ZT.L(73269));
                                femWriteln("");
                            }
                        }
                    }
                }

                return true;
            }
            catch (Exception)
            {
                // Every exception ends here, so a failed and a cancelled calculation give the same
                // return value; eWorker.Cancel distinguishes them.
                return false;
            }
        }

        /// <summary>
        /// Computes the coupling between the rooms of the room matrix. A base model is solved and
        /// optionally refined; then one clone of the final model per room is solved with a unit
        /// load on that room's boundaries only, and the flows found on each room's boundaries fill
        /// that room's HeatFlowList. There is no catch here, so the cancellation thrown by
        /// femWriteln and any solver exception reach the caller.
        /// </summary>
        public bool NewCalcFValProceed()
        {
            if (psiProps.CalcWithFemCalculation)
            {
                switch (psiProps.CalcType)
                {
                    case ePsiThermTypeOfCalculation.psiValue:
                        femWriteln(ZT.L(73037));
                        femRessourceText(ZT.L(73503), ZT.L(18214));
                        femWriteln(ZT.L(73037));
                        femWriteln("");
                        break;
                    case ePsiThermTypeOfCalculation.fValue:
                        femWriteln(ZT.L(73037));
                        femRessourceText(ZT.L(73635), ZT.L(18649));
                        femWriteln(ZT.L(73037));
                        femWriteln("");
                       break;
                }
            }
            myPsiElement.InitFromData(myView);

            // Only this runner's field is tested, not myPsiElement.Mesh, so a runner that has not
            // calculated before always builds, registers and stores a new mesh on the element.
            if (femCalc == null)
            {
                femCalc = myPsiElement.Mesh = myPsiElement.New2DMesh();
                femCalc.MeshEvent += new A.LR.TM(OnCalculateForm); 
                if (!FemCalcPsiFirst(myView))
                {
                    if (eWorker.Cancel == false)
                    {
                        String msg0 = ResourceHelper.GetString(ZT.L(20978));
                        String msg1 = ResourceHelper.GetString(ZT.L(771));

                        DialogResult result1 = MessageBox.Show(msg0, msg1, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    return false;
                }
            }

            myPsiElement.FemPlot = null;
            switch (psiProps.CalcType)
            {
                case ePsiThermTypeOfCalculation.psiValue:
                    myPsiElement.FemHeat = femCalc.CreateFemHeat(eMeshCalcType.psiValue, null, null);
                    myPsiElement.ResultsPsiCalc =  new ResultPsiValuesClass();
                    break;
                case ePsiThermTypeOfCalculation.fValue:
                    myPsiElement.FemHeat = femCalc.CreateFemHeat(eMeshCalcType.fValue, null, null);
                    myPsiElement.ResultsFValCalc = new ResultFValuesClass();
                    break;
            }
            // With convergence checking on, the base model is solved and refined here; otherwise
            // it is solved later, just before the room loop, after its boundary table has been
            // rebuilt.
            if (psiProps.CalcCheckConvergence)
            {
                bool b_convergence;
                double convergence;
                if (!ConvergenceCheck001(out b_convergence, out convergence))
                    return false;
                if (!ConvergenceOutputAndCheckUp(b_convergence, ref convergence))
                    return false;
            }

            myPsiElement.FemPlot = null;
            // Filled by femCalc.P and then passed to every A.LR.V call below, so the base model
            // and each room clone receive the same list.
            List<FaceLink> bf = null;
            femWriteln(ZT.L(73037));
            femRessourceText(ZT.L(73769), ZT.L(18922));
            femWriteln(ZT.L(73037));
            femWriteln("");

            HeatConduction2D myEndFEM = null;
            switch (psiProps.CalcType)
            {
                case ePsiThermTypeOfCalculation.psiValue:
                    // myEndFEM is only used as a topology template: each room solves a clone of
                    // it, while the base solve works on myFem.
                    myEndFEM = femCalc.P(eMeshCalcType.psiValue, false, out bf, null, null);
                    break;
                case ePsiThermTypeOfCalculation.fValue:
                    myEndFEM = femCalc.P(eMeshCalcType.fValue, false, out bf, null, null);
                    break;
            }
            if (myEndFEM != null)
            {
                // As in NewCalcPsiProceed, meshes at or above the node limit skip the room
                // calculation and the method still returns true.
                if (femCalc.ik.Count < (int)PsiTherm.MaxCountNodes)
                {
                    List<BoundaryColum> tempPlotList;
                    bool b_convergence;
                    double convergence;
                    // Without an earlier convergence check the base model has not been solved yet;
                    // its boundary table is rebuilt from the mesh columns before that first solve.
                    if (psiProps.CalcCheckConvergence == false)
                    {
                        myFem.ExternStep001_InitBoundaryTable();
                        A.LR.V(femCalc.BoundaryColums, myFem, bf, false);
                        if (!ConvergenceCheck001(out b_convergence, out convergence))
                            return false;
                    }

                    // psi-value runs take the mesh's BoundaryColums and f-value runs its
                    // AdiabatBoundaryColums; the chosen list is the template for every room's
                    // boundary set.
                    tempPlotList = femCalc.BoundaryColums;
                    if (psiProps.CalcType == ePsiThermTypeOfCalculation.fValue)
                    {
                        tempPlotList = femCalc.AdiabatBoundaryColums;
                    }

                    bool nonHomogeneousZones = false;
                    // One pass per room; the room's index in RoomList is also the position in each
                    // room's NeigIdList that stands for the room itself.
                    for (int roomListIndex = 0; roomListIndex < psiProps.RoomMatrix.RoomList.Count; roomListIndex++)
                    {
                        L2DRoomData refRoom = psiProps.RoomMatrix.RoomList[roomListIndex];
                        int i_Core_roomNumber = refRoom.RoomID;

                        if (femProtocol != null)
                        {
                            femWriteln("");
                            femRessourceText2(ZT.L(73844), ZT.L(19789));
                            femWrite(refRoom.RoomID.ToString());
                            femWriteln("");
                        }

                        // A fresh clone per room keeps the room solutions apart; the handler is
                        // attached so the clone's solver events are written like those of the base
                        // model.
                        HeatConduction2D roomFEM = myEndFEM.CloneTopologie();
                        roomFEM.OnCalculate += new MeFemThermEvents.OnCalculateEventHandler(OnCalculateFormP);

                        if (femProtocol != null)
                        {
                            femRessourceText2(ZT.L(73941), ZT.L(19814));
                        }

                        // Copies every template column owned by a BoundaryElement and drops the
                        // others. The current room's boundaries get f0 = 1 and all others 0,
                        // placed in bcTemp for fvalue02_Flow columns and in bcValue for
                        // HeatGenerator columns; other types keep their values. New column objects
                        // are made so the template list stays unchanged for the next room.
                        List<BoundaryColum> tempPlotList2 = new List<BoundaryColum>();
                        foreach (BoundaryColum kn in tempPlotList)
                        {
                            BoundaryElement tempBEl = kn.owner as BoundaryElement;
                            if (tempBEl != null)
                            {
                                double f0 = 0.0d;
                                if (tempBEl.BoundProps.RoomNumber == refRoom.RoomID)
                                {
                                    f0 = 1.0;
                                }
                                BoundaryColum kn2 = new BoundaryColum(kn.line, kn.bcTyp, kn.bcValue, kn.bcTemp, kn.owner);
                                if (kn2.bcTyp == BCType.fvalue02_Flow)
                                    kn2.bcTemp = f0;
                                else if (kn2.bcTyp == BCType.HeatGenerator)
                                    kn2.bcValue = f0;
                                tempPlotList2.Add(kn2);
                            }
                        }

                        // The clone's boundary table is rebuilt from the modified copies before
                        // solving, so it sees this room's unit load.
                        roomFEM.ExternStep001_InitBoundaryTable();
                        A.LR.V(tempPlotList2, roomFEM, bf, false);
                                                
                        if (femProtocol != null)
                        {
                            femRessourceText2(ZT.L(74006), ZT.L(19839));
                        }
                        if (!roomFEM.ExternStep005_Solve())
                        {
                            if (eWorker.Cancel == false)
                            {
                                String msg0 = ResourceHelper.GetString(ZT.L(20914));
                                String msg1 = ResourceHelper.GetString(ZT.L(771));

                                DialogResult result1 = MessageBox.Show(msg0, msg1, MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                            return false;
                        }
                        // A room solution with practically no heat flow (below 1e-6 in magnitude)
                        // ends the whole run with an error box, leaving later rooms uncalculated.
                        if (Math.Abs(roomFEM.HeatFlowPerMeter) < 0.000001)
                        {
                            String msg0 = ResourceHelper.GetString(ZT.L(23295));
                            String msg1 = ResourceHelper.GetString(ZT.L(771));
                            DialogResult result1 = MessageBox.Show(msg0, msg1, MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return false;
                        }

                        // now we have successful also an temperature solution for each room

                        refRoom.FemPlot = roomFEM.GetSolutionToDraw(0.0f, psiProps.GetFreeIsothermesTemperatures());

                        // Flows on the clone's boundaries, printed as a table and used both for
                        // the outflow sum and for the neighbour sums below.
                        List<BoundaryFlowEntry> roomBF = roomFEM.CalcBoundaryFlowList();

                        femOutputBoundaryPart3(roomBF);

                        // sum of positive outflow.
                        double i_plus_flow = 0.0;
                        // Entries at or below 1e-8 are treated as zero and are not added.
                        foreach (BoundaryFlowEntry bfe in roomBF)
                        {
                            if (bfe.q > 0.00000001)
                            {
                                i_plus_flow += bfe.q;
                            }
                        }


                        // now calculate NeighbourDegree
                        refRoom.HeatFlowList.Clear();
                        // HeatFlowList is reset to one zero per NeigIdList entry so that each
                        // position can be assigned by index below.
                        for (int i = 0; i < refRoom.NeigIdList.Count; i++)
                        {
                            double df = 0.0;
                            refRoom.HeatFlowList.Add(df);
                        }
                        List<String> iminTextList = new List<String>();



                        // Position i receives the summed flow of all copied boundaries belonging
                        // to room NeigIdList[i], except that the room's own position uses RoomID.
                        // Example: NeigIdList [5, 7, 9], RoomID 7 and roomListIndex 1: position 1
                        // sums the room's own boundaries, positions 0 and 2 those of rooms 5 and
                        // 9.
                        for (int i = 0; i < refRoom.NeigIdList.Count; i++)
                        {
                            String imText = "";

                            double dHeatFlow = 0.0;


                            int iNeigID = refRoom.NeigIdList[i];
                            if (roomListIndex == i) { iNeigID = refRoom.RoomID; }

                            // Fall homogene geschlossene Zonen
                            if (!nonHomogeneousZones)
                            {
                                foreach (BoundaryColum kn in tempPlotList2)
                                {
                                    BoundaryColum kn2 = kn;
                                    BoundaryElement tempBEl = kn2.owner as BoundaryElement;
                                    if (tempBEl != null)
                                    {
                                        if (tempBEl.BoundProps.RoomNumber == iNeigID)
                                        {
                                            // Finds the flow entry of the copied column; columns
                                            // without an entry add nothing.
                                            BoundaryFlowEntry foundbfe = PsiDetailElement.FindBoundFlowEntry(roomBF, kn2);

                                            if (foundbfe != null)
                                            {
                                                dHeatFlow += foundbfe.q;
                                                // All found flows add to the sum, but only those
                                                // above 1e-6 in magnitude go into the detail text,
                                                // joined by the separator once the text already has
                                                // content.
                                                if (Math.Abs(foundbfe.q) > 0.000001)
                                                {
                                                    if (imText.Length > 1) { imText += ZT.L(74019); }
                                                    imText += String.Format(ZT.L(32524), foundbfe.q);
                                                }
                                            }
                                        }
                                    }
                                }
                                iminTextList.Add(imText);
                                refRoom.HeatFlowList[i] = dHeatFlow;

                            }
                            else        // also erlaubt nicht-homogene Zonen im Gebäude
                            {
                                dHeatFlow = i_plus_flow;

                                // Fall für Raum gleich aktuellen Raum, erste Raumangaben machen
                                if (i_Core_roomNumber != iNeigID)
                                {
                                    dHeatFlow = 0.0;
                                    int i_neigMyRoomNumber = refRoom.NeigIdList[i];

                                    imText += String.Format(ZT.L(74026),
                                        (i_plus_flow * -1.0));

                                    foreach (BoundaryColum kn in tempPlotList2)
                                    {
                                        BoundaryColum kn2 = kn;
                                        BoundaryElement tempBEl = kn2.owner as BoundaryElement;
                                        if (tempBEl != null)
                                        {
                                            if ((tempBEl.BoundProps.RoomNumber != i_Core_roomNumber) &&
                                                (tempBEl.BoundProps.RoomNumber != i_neigMyRoomNumber))
                                            {
                                                BoundaryFlowEntry foundbfe = PsiDetailElement.FindBoundFlowEntry(roomBF, kn2);
                                                if (foundbfe != null)
                                                {
                                                    if ((Math.Abs(foundbfe.q) > 0.000001) && (foundbfe.q < 0.0))
                                                    {
                                                        dHeatFlow += foundbfe.q;
                                                        if (imText.Length > 1) { imText += ZT.L(74019); }
                                                        imText += String.Format(ZT.L(32524), (foundbfe.q * -1.0));
                                                    }
                                                }
                                            }
                                        }
                                    }
                                    dHeatFlow = (-i_plus_flow) - dHeatFlow;
                                }
                                iminTextList.Add(imText);
                                refRoom.HeatFlowList[i] = dHeatFlow;
                            }
                        }

                        // The per-room block lists each neighbour flow (rounded to 6 decimals for
                        // display) with its detail text, then dCheckRes, the unrounded sum of the
                        // listed flows, as a balance for that room.
                        if (femProtocol != null)
                        {
                            femWriteln("");
                            String text_part0 = ZT.L(74043);
                            String text_part1 = ZT.L(19343);
                            femRessourceText(text_part0, text_part1, refRoom.RoomID.ToString());

                            double dCheckRes = 0.0;

                            for (int i = 0; i < refRoom.NeigIdList.Count; i++)
                            {
                                int room_id = refRoom.RoomID;
                                int neig_id = refRoom.NeigIdList[i];
                                if (roomListIndex == i) { neig_id = refRoom.RoomID; }

                                // Negative neighbour ids are left out of both the listing and the
                                // balance sum.
                                if (neig_id > -1)
                                {
                                    String imText = iminTextList[i];
                                    String s_1 = ZT.L(32539) + room_id.ToString() + ZT.L(32548) + neig_id.ToString() + ZT.L(74114);

                                    double heatflowRound = Math.Round(refRoom.HeatFlowList[i], 6);

                                    dCheckRes += refRoom.HeatFlowList[i];
                                    s_1 += String.Format(ZT.L(32524), heatflowRound);

                                    s_1 += ZT.L(74123);

                                    if (imText.Length > 1)
                                    {
                                        s_1 += ZT.L(60421);
                                        s_1 += imText;
                                        s_1 += ZT.L(32551);
                                    }

                                    femWriteln(s_1);
                                }
                            }

                            femWriteln(String.Format(ResourceHelper.GetString(ZT.L(20516)), dCheckRes));

                            femWriteln("");

                        }

                    }

                    // The coupling matrix is printed once after all rooms: a header of room ids,
                    // then one row per room with its HeatFlowList values. The inner loop indexes
                    // HeatFlowList by room position, so it relies on every room having one
                    // NeigIdList entry per room in RoomList.
                    if (femProtocol != null)
                    {
                        Brivelin.PlugIns.PsiTherm.L2DMatrix.L2DRoomMatrix roomMatrix = psiProps.RoomMatrix;
                        if (roomMatrix.RoomList.Count > 0)
                        {
                            if (roomMatrix.RoomList[0].HeatFlowList.Count > 0)
                            {
                                femRessourceText(ZT.L(74134), ZT.L(19195));
                                femWriteln("");
                                femWriteln("");

                                femRessourceText2(ZT.L(74191), ZT.L(19864));
                                for (int i = 0; i < roomMatrix.RoomList.Count; i++)
                                {
                                    femWrite(String.Format(ZT.L(74204), roomMatrix.RoomList[i].RoomID));
                                }

                                femWriteln("");

                                for (int i = 0; i < roomMatrix.RoomList.Count; i++)
                                {
                                    L2DRoomData RoomLine_i = roomMatrix.RoomList[i];
                                    femWrite(String.Format(ZT.L(74223), RoomLine_i.RoomID));
                                    for (int j = 0; j < roomMatrix.RoomList.Count; j++)
                                    {
                                        femWrite(String.Format(ZT.L(74242), RoomLine_i.HeatFlowList[j]));
                                    }
                                    femWriteln("");
                                }
                            }
                        }
                    }
                    femWriteln("");
                    if (femProtocol != null)
                    {
                        femWriteln(ZT.L(73269));
                        femRessourceText(ZT.L(73386), ZT.L(19468));
                        femWriteln(ZT.L(73269));
                        femWriteln("");
                    }

                }
            }

            return true;
        }

        #region HelpMessageClass

        /// <summary>
        /// Validierung: zwecks message um die message moeglichst weit von der fem-rechnung zu trennen
        /// </summary>
        /// <param name="text"></param>
        internal void femWriteln(String text)
        {
            // Every full line is a cancel point: a pending cancellation throws here before
            // anything is written.
            this.CancelBackgroundWorker();

            if (worker != null)
            {
                // With a worker the text travels as a progress report whose description is the
                // same key OnCalculateFormP forwards to femWriteln, and Application.DoEvents lets
                // pending window messages run; without a worker the protocol is written directly.
                worker.ReportProgress(0, 
                    new Mesh2DEventArgs(ZT.L(45289), this, text));
                Application.DoEvents();
            }
            else
            {
                femProtocol.Writeln(text, true);
            }
        }
        /// <summary>
        /// Validierung: zwecks message um die message moeglichst weit von der fem-rechnung zu trennen
        /// </summary>
        /// <param name="text"></param>
        internal void femWrite(String text)
        {
            // No cancellation check is made here, so partial-line writes never abort the run; the
            // next femWriteln does.
            if (worker  != null)
            {
                worker.ReportProgress(0, 
                    new Mesh2DEventArgs(ZT.L(45304), this, text));           
                Application.DoEvents();
            }
            else
            {
                femProtocol.Write(text, true);
            }
        }
        /// <summary>
        /// Looks the text up through ResourceHelper by resourceKey and writes it as a full line.
        /// </summary>
        public void femRessourceText(String text, String resourceKey)
        {
            this.femWriteln(ResourceHelper.GetString(resourceKey));
        }
        /// <summary>
        /// Same lookup, written without ending the line so the next write continues it, as for a
        /// label followed by a number.
        /// </summary>
        public void femRessourceText2(String text, String resourceKey)
        {
            this.femWrite(ResourceHelper.GetString(resourceKey)); 
        }
        /// <summary>
        /// Same lookup with the suffix appended before the line ends; used for labels followed by a
        /// count or an id.
        /// </summary>
        public void femRessourceText(String text, String resourceKey, String suffix)
        {
            this.femWriteln(ResourceHelper.GetString(resourceKey) + suffix);
        }

        /// <summary>
        /// Turns mesh events into protocol text by comparing e.description with a fixed set of
        /// keys; without a protocol or without a description nothing happens. Most keys write a
        /// fixed resource text, some also read e.data as text, as a count or as a model.
        /// </summary>
        private void OnCalculateForm(Mesh2DEventArgs e)
        {
            if (femProtocol != null)
            {
                if (e.description == null)
                    return;

                if (e.description == ZT.L(34666))
                {
                    // Text events carry their text in e.data; data of another type is ignored.
                    String text = e.data as String;
                    if (text != null)
                    {
                        femWriteln(text);
                    }
                }
                else if (e.description == ZT.L(56697))
                {
                    femRessourceText(ZT.L(74322), ZT.L(18945));
                }
                else if (e.description == ZT.L(35194))
                {
                    femRessourceText(ZT.L(75055), ZT.L(19095));
                }
                else if (e.description == ZT.L(34631))
                {
                    // For this key e.data must hold a boxed int; the cast throws otherwise.
                    int imei_count = (int)e.data;
                    femRessourceText(ZT.L(74261), ZT.L(18370), imei_count.ToString());
                }
                else if (e.description == ZT.L(56728))
                {
                    femRessourceText(ZT.L(74381), ZT.L(18970));
                    femWriteln("");
                }
                else if (e.description == ZT.L(35262))
                {
                    femRessourceText(ZT.L(74462), ZT.L(18995));
                }
                else if (e.description == ZT.L(35225))
                {
                    femRessourceText2(ZT.L(74555), ZT.L(19839));
                }
                else if (e.description == ZT.L(56613))
                {
                    femRessourceText(ZT.L(74680), ZT.L(19020));
                }
                else if (e.description == ZT.L(35299))
                {
                    femRessourceText2(ZT.L(74555), ZT.L(19839));
                    // e.data is expected to be the model; its element and node counts are written.
                    HeatConduction2D herx = e.data as HeatConduction2D;
                    int i0 = herx.CntElements;
                    femRessourceText(ZT.L(74570), ZT.L(19368), i0.ToString());
                    i0 = herx.CntNodes;
                    femRessourceText(ZT.L(74625), ZT.L(19393), i0.ToString());
                    femWriteln("");
                }
                else if (e.description == ZT.L(56652))
                {
                    femRessourceText2(ZT.L(74751), ZT.L(19889));
                }
                else if (e.description == ZT.L(35124))
                {
                    femRessourceText2(ZT.L(75102), ZT.L(19914));
                }
                else if (e.description == ZT.L(34584))
                {
                    femRessourceText(ZT.L(74772), ZT.L(19045));
                }
                else if (e.description == ZT.L(34814))
                {
                    // For this key the sender is the mesh itself. The ulong comparison with
                    // MaxCountNodes - 1 is true once the node count reaches MaxCountNodes, the
                    // same limit at which the calculation methods skip solving.
                    FemMesh2D launcher = e.sender as FemMesh2D;
                    if ((ulong)launcher.ik.Count > PsiTherm.MaxCountNodes - 1ul)
                    {
                        femWriteln("");
                        femWriteln(ZT.L(74831));
                        femWriteln("");
                        femRessourceText(ZT.L(74983), ZT.L(19070));
                        femWriteln("");
                        femWriteln(ZT.L(74831));
                        femWriteln(String.Format(ResourceHelper.GetString(ZT.L(20087)), (int)PsiTherm.MaxCountNodes));
                        femWriteln(String.Format(ResourceHelper.GetString(ZT.L(20112))));
                        femWriteln("");
                        femWriteln(ZT.L(74831));
                        femWriteln("");
                        // Over the limit, element drawing is switched on in drawing mode 3, and
                        // e.description and e.data are rewritten in place, so any code that holds
                        // the same event arguments after the event sees the new description and
                        // the limit as data.
                        psiProps.SetDrawingElementsModus(3);
                        psiProps.DrawFEMElements = true;
                        e.description = ZT.L(34867);
                        e.data = (int)PsiTherm.MaxCountNodes;
                        return;
                    }
                    // Under the limit only the node count with its unit suffix is written.
                    femRessourceText(ZT.L(75022), ZT.L(20037),
                        launcher.ik.Count.ToString() + ResourceHelper.GetString(ZT.L(20062)));
                }
            }
        }


        /// <summary>
        /// Handles solver events of HeatConduction2D models; like OnCalculateForm it dispatches on
        /// e.description and writes nothing without a protocol. The last two keys are the
        /// descriptions femWriteln and femWrite use for progress reports, so text reported that way
        /// is written again through the same writers.
        /// </summary>
        private void OnCalculateFormP(MeFemEventArgs e)
        {
            if (femProtocol != null)
            {
                if (e.description == ZT.L(76253))
                {
                    femRessourceText(ZT.L(76568), ZT.L(19120));
                    femRessourceText(ZT.L(76708), ZT.L(19145));
                }
                else if (e.description == ZT.L(76274))
                {
                    HeatConduction2D aFemL2D = e.sender as HeatConduction2D;
                    femRessourceText2(ZT.L(76761), ZT.L(19939));
                    int i0 = aFemL2D.CntNodes;
                    femWrite(i0.ToString());
                    femRessourceText(ZT.L(76800), ZT.L(19170));
                }
                else if (e.description == ZT.L(76331))
                {
                    femRessourceText2(ZT.L(74555), ZT.L(19839));
                }
                else if (e.description == ZT.L(76394))
                {
                    femRessourceText(ZT.L(76915), ZT.L(19218));
                }
                else if (e.description == ZT.L(76444))
                {
                    // Not written when the event comes from the sparse matrix.
                    if ((e.sender is StiffnessMatrixSparse) == false)
                    {
                        femRessourceText(ZT.L(76962), ZT.L(19243));
                    }

                }
                else if (e.description == ZT.L(76419))
                {
                    // Iteration progress is thinned out in OnEvent instead of being written for
                    // every step.
                    OnEvent(e);
                }
                else if (e.description == ZT.L(76502))
                {
                    femRessourceText(ZT.L(77104), ZT.L(19268));
                    // e.data is expected to hold an int; if the cast fails the count line is left
                    // out, while the texts before and after it are still written.
                    try
                    {
                        int n1 = (int)e.data - 2;
                        femRessourceText(ZT.L(77195), ZT.L(19691), n1.ToString());
                    }
                    catch
                    {
                    }
                    femRessourceText(ZT.L(77250), ZT.L(19293));
                }
                else if (e.description == ZT.L(76473))
                {
                    femRessourceText(ZT.L(77357), ZT.L(19318));
                    femWriteln("");
                }
                else if (e.description == ZT.L(45289))
                {
                    String t = (String)e.data;
                    femWriteln(t);
                }
                else if (e.description == ZT.L(45304))
                {
                    String t = (String)e.data;
                    femWrite(t);
                }
            }
            return;
        }

        /// <summary>
        /// Writes iteration progress at intervals. For the three stiffness-matrix types a line is
        /// written at every positive multiple of 100 of e.data. For other senders the count is
        /// e.data minus 2: counts not divisible by 75 write a short marker, multiples end the line,
        /// and multiples above 1 print the count first. Example: e.data 77 gives 75, so count and
        /// line end; e.data 2 gives 0, so only the line end.
        /// </summary>
        private void OnEvent(MeFemEventArgs e)
        {
            String sSlicer = ResourceHelper.GetString(ZT.L(20137));
            if ((e.sender is StiffnessMatrixSLI) || (e.sender is StiffnessMatrixDIC) ||
                (e.sender is StiffnessMatrixSparse))
            {
                int i_slicer = 100;
                int n1 = (int)e.data;
                if ((n1 % i_slicer == 0) && (n1 > 1))
                {
                    String s_aus_1 = ZT.L(34691);
                    s_aus_1 += n1.ToString();
                    s_aus_1 += sSlicer;
                    femWriteln(s_aus_1);
                }
            }
            else
            {
                int i_slicer = 75;
                int n1 = (int)e.data - 2;
                if ((n1 % i_slicer) == 0)
                {
                    if (n1 > 1)
                    {
                        String s_aus_1 = ZT.L(56917);
                        s_aus_1 += n1.ToString();
                        s_aus_1 += sSlicer;
                        femWrite(s_aus_1);
                    }
                    femWriteln(ZT.L(56910));
                }
                else
                {
                    femWrite(ZT.L(56924));
                }
            }
        }

        /// <summary>
        /// Stores one value per node in its T. In temperature mode (CalcGradient false) the ref
        /// value is first set to the model's heat flow per meter, then each node tagged with a
        /// MeshFace gets that face's temperature. In gradient mode the ref value is left unchanged.
        /// </summary>
        private static void GetPlotTemperature(bool CalcGradient, ref double combined_minTempFace,
            List<MeshNode> tempPlotList, HeatConduction2D myEndFEM)
        {
            if (CalcGradient == false)
            {
                combined_minTempFace = myEndFEM.HeatFlowPerMeter;

                foreach (MeshNode kn in tempPlotList)
                {
                    MeshFace tempFace = kn.Tag as MeshFace;
                    if (tempFace != null)
                    {
                        kn.T = tempFace.GetTemperature(myEndFEM);
                    }
                }
            }
            else
            {
                // Gradient mode, first pass: each node's Tag is replaced by Txmin * dist of its
                // face's minimum, or 0 when it has no face or no minimum, and fmin keeps the
                // largest such value. Afterwards the Tags hold doubles, no longer MeshFace
                // objects.
                double Txmin = 0.0;
                double Amin = 0.0;
                double dist = 0.0;
                double fmin = -1.0e99;
                foreach (MeshNode kn in tempPlotList)
                {
                    double fa = 0.0;
                    MeshFace tempFace = kn.Tag as MeshFace;
                    if (tempFace != null)
                    {
                        if (tempFace.GetMinTemperatureOfFace(myEndFEM, ref Txmin, ref Amin, ref dist) == true)
                        {
                            fa = Txmin * dist;
                            fmin = Math.Max(fmin, fa);
                        }
                    }
                    kn.Tag = fa;
                }
                // Differences up to 1 % of the largest value are ignored. Example: largest value
                // 4.0 gives Acorr 0.04, so a difference of 0.03 is dropped and 0.05 is kept.
                double Acorr = fmin / 100.0;
                // Second pass: for each entry wm in kn.L whose hf.hc is set, kn's value minus the
                // Tag of wm.hf.hc is taken, and T becomes the largest such difference above Acorr,
                // or 0. The cast to double requires that Tag to have been set by the first pass.
                foreach (MeshNode kn in tempPlotList)
                {
                    double fB = 0.0;
                    foreach (FaceLink wm in kn.L)
                    {
                        if (wm.hf != null)
                        {
                            if (wm.hf.hc != null)
                            {
                                double faDist = (double)kn.Tag - (double)wm.hf.hc.Tag;
                                if (Math.Abs(faDist) > Acorr)
                                {
                                    fB = Math.Max(fB, faDist);
                                }

                            }

                        }
                    }
                    kn.T = fB;
                }
            }
        }

        /// <summary>
        /// Evaluates the solved model for a psi value and writes the protocol. Boundary flows are
        /// listed, positive flows through inside boundaries are summed, divided by the temperature
        /// difference to give L2D, and then either stored on the child module (module mode) or
        /// reduced by the U-value sections and module symbols to give psi.
        /// </summary>
        private void femOutputPsiP()
        {
            List<BoundaryFlowEntry> blist = myFem.CalcBoundaryFlowList();

            // A base flow below 0.0001 is seeded from the current heat flow per meter; an existing
            // non-zero base is kept.
            if (Math.Abs(myFem.TotalHeatFlowBase) < 0.0001)
            {
                myFem.TotalHeatFlowBase = myFem.HeatFlowPerMeter;
            }

            // The thread culture's number format is changed in place when it is writable:
            // NumberDecimalDigits is the default precision of the N and F format specifiers. The
            // change is not undone and affects later formatting on this thread.
            System.Globalization.NumberFormatInfo nfi =
                System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat;

            if (nfi.IsReadOnly == false)
            {
                nfi.NumberDecimalDigits = 3;
            }

            double fmaxchange = 0.0;
            double qplusSum     = 0;
            double qplusLenSum  = 0;
            double qminusLenSum = 0;
            double qisoLenSum   = 0;

            // Without a protocol the method ends here, before any result value is stored.
            if (femProtocol == null)
                return;

            bool bhasheatsource = false;
            // A single edge region owned by a HeatSourceElement is enough to add the heat-source
            // note above the table.
            foreach (A.ForeignRegion fr in femCalc.Edges)
            {
                if (fr.Owner is HeatSourceElement)
                {
                    bhasheatsource = true;
                    break;
                }
            }

            if (bhasheatsource == true)
            {
                femWriteln("");
                femRessourceText(ZT.L(77495), ZT.L(20664));
                femWriteln("");
            }

            String papFacesLine = ZT.L(77635);
            String papBackWall = ZT.L(77744);

            femRessourceText(ZT.L(77859), ZT.L(18672));
            femRessourceText(ZT.L(77912), ZT.L(18697));
            femRessourceText(ZT.L(78054), ZT.L(18722));

            double fmaxPositiv = 0.0;
            bool all_iso = false;
            // Heat generator rows use the shorter format and stay out of all sums. For other rows
            // rs below cSmallZero prints as 0, q is added to fmaxchange and, above 1e-8, to
            // qplusSum. Any Temperature-type entry sets all_iso, which suppresses the total
            // balance line below.
            foreach (BoundaryFlowEntry bfe in blist)
            {
                if (bfe.typ == BCType.HeatGenerator)
                {
                    String ld = string.Format(papBackWall,
                        bfe.sec,
                        bfe.GetTypName(),
                        bfe.q, bfe.len);
                    femWriteln(ld);

                }
                else
                {
                    double rs = bfe.rs;
                    if (rs < cSmallZero)
                        rs = 0.0;
                    String ld = string.Format(papFacesLine,
                        bfe.sec,
                        bfe.GetTypName(),
                        bfe.q,
                        bfe.len,
                        bfe.tem,
                        rs);
                    femWriteln(ld);

                    // all summary
                    fmaxchange += bfe.q;

                    // nur pos change
                    if (bfe.q > 0.00000001)
                    {
                        qplusSum    += bfe.q;
                        qplusLenSum += bfe.len;
                        if (bfe.rs > cSmallZero)
                        {
                            fmaxPositiv += bfe.q;
                        }
                    }
                    else
                    {
                        if (bfe.q < -0.000001)
                        {
                            qminusLenSum += bfe.len;
                        }
                        else
                        {
                            qisoLenSum += bfe.len;
                        }
                    }
                }
                if (bfe.typ == BCType.Temperature)
                {
                    all_iso = true;
                }

            }

            // ffZ sums outflows (q above 1e-8 and rs above cSmallZero) on inside and insideFree
            // boundaries only; every matched boundary element also gets its flow as lettering,
            // whatever its type.
            double ffZ = 0.0;
            foreach (BoundaryColum kn in femCalc.BoundaryColums)
            {
                BoundaryFlowEntry bfe = PsiDetailElement.FindBoundFlowEntry(blist, kn);
                if (bfe != null)
                {
                    BoundaryElement myBEl = kn.owner as BoundaryElement;
                    if (myBEl != null)
                    {
                        BoundaryPropertries mp = myBEl.BoundProps;
                        if (mp != null)
                        {
                            switch (mp.BoundType)
                            {
                                case BoundaryType.inside:
                                case BoundaryType.insideFree:
                                    if ((bfe.q > 0.00000001) && (bfe.rs > cSmallZero))
                                    {
                                        ffZ += bfe.q;
                                    }
                                    break;
                            }
                        }
                        myBEl.SetLetteringHeatflow(kn.psiNumber, bfe.q);
                    }
                }
            }
            // From here fmaxPositiv holds this inside-only sum, the numerator of L2D.
            fmaxPositiv = ffZ;
            PsiDetailElement.GetNodeTemperatureListOfBoundaryFlowEntryO(blist, resultsPsiCalc.BoundaryListPsiValues);

            if (nfi.IsReadOnly == false)
            {
                nfi.NumberDecimalDigits = 5;
            }

            if (all_iso == false)
                femWriteln(String.Format(ResourceHelper.GetString(ZT.L(20162)), fmaxchange));
            femWriteln("");
            femWriteln(String.Format(ResourceHelper.GetString(ZT.L(20187)), qplusSum));
            femWriteln("");
            femWriteln(String.Format(ResourceHelper.GetString(ZT.L(20212)), fmaxPositiv));
            femWriteln(String.Format(ResourceHelper.GetString(ZT.L(20237))));


            BaseObjectCollList fwins = myPsiElement.GetUValueSectionList();
            if (psiProps.Modus != ePsiThermModus.psiTherm_Module)
            {
                femWriteln("");
                femRessourceText(ZT.L(78196), ZT.L(18747));
                femWriteln(ZT.L(78237));
            }

            double deltaTemp = 1.0;

            // Temperature difference for L2D: din4108 fixes 25, freeDefination takes the user
            // value, and automatic or any other value uses temp_ti minus temp_te read from the
            // boundary flows. Example: 20 and -5 give 25.
            switch (psiProps.CalcPsiDeltaTemType)
            {
                case ePsiThermTypeOfDeltaTemperature.din4108:
                    deltaTemp = 25.0;
                    break;

                case ePsiThermTypeOfDeltaTemperature.freeDefination:
                    deltaTemp = psiProps.CalcPsiDeltaTemValue;
                    break;

                case ePsiThermTypeOfDeltaTemperature.automatic:
                default:
                    bool bFullOut = true;
                    double temp_te = 0.0;
                    double temp_ti = 0.0;
                    PsiDetailElement.GetTemperaturValuesFromBoundaryFlowEntryOList(blist,
                        ref bFullOut, ref temp_te, ref temp_ti);
                    deltaTemp = temp_ti - temp_te;
                    break;
            }
            // Stays 1.0 here; it scales L2D and is stored as Value_f_L2D.
            double deltaTempCorrFactor = 1.0;

            if (nfi.IsReadOnly == false)
            {
                nfi.NumberDecimalDigits = 3;
            }

            femWriteln("");
            femRessourceText(ZT.L(78278), ZT.L(18872));
            femWriteln(String.Format(ResourceHelper.GetString(ZT.L(20262)), deltaTemp));

            double Lu2 = 0.0;

            // L2D = fmaxPositiv / deltaTemp * factor. Example: 12.5 over 25 gives 0.5. A
            // difference of 1e-6 or less only writes a note and returns, leaving L2D and psi
            // unset.
            if (Math.Abs(deltaTemp) > 0.000001)
            {
                Lu2 = fmaxPositiv / deltaTemp * deltaTempCorrFactor;
                femWriteln(String.Format(ResourceHelper.GetString(ZT.L(20310)), Lu2));
                femWriteln(String.Format(ZT.L(78428)));
                resultsPsiCalc.Value_f_L2D = deltaTempCorrFactor;
                resultsPsiCalc.Value_L2D = Lu2;
            }
            else
            {
                femRessourceText(ZT.L(78537), ZT.L(18897));
                femWriteln("");
                return;
            }

            // In module mode the value belongs to the child module: its contour is copied from the
            // element, missing module properties are created and added, and L2D, the larger side
            // of the contour's bounding box as module length, name, description (only when empty)
            // and module type are stored there. No psi value is computed in this mode.
            if (psiProps.Modus == ePsiThermModus.psiTherm_Module)
            {
                PsiModuleElement mymodule = myPsiElement.GetChildPsiModuleElement();
                if (mymodule != null)
                {
                    mymodule.BoundContur = myPsiElement.BoundContur;

                    PsiModuleProperties psiMP = mymodule.PsiModuleProperties;
                    if (psiMP == null)
                    {
                        psiMP = new PsiModuleProperties(typeof(PsiModuleElement), 0);
                        int i5 = mymodule.Properties.Add(psiMP);
                    }
                    psiMP.Version = ZT.L(10468);

                    psiMP.L2D_mod_window = Lu2;
                    BBox2 theBB = mymodule.BoundContur.GetBBox();
                    psiMP.L_mod_window = Math.Max(theBB.Height, theBB.Width);
                    psiMP.Name = psiProps.GenePosNum;
                    if (String.IsNullOrEmpty(psiMP.Description))
                        psiMP.Description = psiProps.GenePosName1;
                    psiMP.ModuleCalcType = psiProps.ModuleCalcType;
                    if (PsiTherm.al < 5)
                        psiMP.Version = "";
                }
            }
            else
            {
                // Otherwise psi is derived from L2D by subtracting every U-value section and every
                // module symbol that is not an attachment; when there is none of either, a note is
                // written and no psi is stored.
                List<PsiModuleSymbol> fwin = PsiDetailElement.InitModuleSymbols(((BGroup)myPsiElement.Foil).BaseObjectList);


                if (nfi.IsReadOnly == false)
                {
                    nfi.NumberDecimalDigits = 3;
                }
                int countUValueObjects = fwins.Count;

                foreach (PsiModuleSymbol fw in fwin)
                {
                    if (fw.PsiModuleProperties.IsAttachment == false)
                        countUValueObjects++;
                }


                if (countUValueObjects < 1)
                {
                    femRessourceText(ZT.L(78693), ZT.L(18772));
                    femWriteln("");
                    return;
                }

                femWriteln("");

                femRessourceText(ZT.L(78871), ZT.L(18822));
                femRessourceText(ZT.L(79063), ZT.L(18847));
                femRessourceText(ZT.L(79245), ZT.L(18343));

                int i_win = 1;
                // Sections are numbered from 1 in list order; the same order is used for the
                // subtraction below.
                foreach (UValueSectionElement UVal in fwins)
                {
                    String s2 = String.Format(ZT.L(79258),
                        i_win,
                        UVal.UValProps.Lettering,
                        UVal.UValProps.UValueLenght,
                        UVal.UValProps.UValue,
                        UVal.UValProps.GetFxName(),
                        UVal.UValProps.FxValue);
                    femWriteln(s2);
                    i_win += 1;
                }
                femWriteln(ZT.L(10609));


                if (fwin.Count > 0)
                {
                    femRessourceText(ZT.L(79379), ZT.L(18262));
                    femRessourceText(ZT.L(79504), ZT.L(18289));
                    femRessourceText(ZT.L(79245), ZT.L(18343));

                    i_win = 1;
                    // Attachments are listed with zero L2D and L_x, matching the subtraction
                    // below, which leaves them out.
                    foreach (PsiModuleSymbol win in fwin)
                    {
                        String swinKind = win.GetDescription(35);
                        PsiModuleProperties psiMP = win.PsiModuleProperties;
                        String s2 = Resources.Strings.strFEMCalc102;
                        if (psiMP.IsAttachment == false)
                        {
                            String s3 = String.Format(s2,
                                i_win,
                                swinKind,
                                psiMP.L2D_mod_window,
                                psiMP.L_mod_window,
                                psiMP.L_x);
                            femWriteln(s3);

                        }
                        else
                        {
                            String s4 = String.Format(s2,
                                i_win,
                                swinKind,
                                0.0,
                                psiMP.L_mod_window,
                                0.0);
                            femWriteln(s4);
                        }
                        i_win += 1;
                    }

                }
                femWriteln(ZT.L(10609));

                if (nfi.IsReadOnly == false)
                {
                    nfi.NumberDecimalDigits = 3;
                }

                double lu2_Value = Lu2;

                double lux_Value = 0.0;
                double Psi_Value = 0.0;
                double Psi_ref_det_Value = 0.0;
                double Psi_ref_Ers_Value = 0.0;

                femWriteln("");
                femWriteln(String.Format(Resources.Strings.strFEMCalc81a, Lu2));
                foreach (UValueSectionElement UVal in fwins)
                {
                    // Each section subtracts U * length * Fx. Example: U 0.3, length 1.2 and Fx
                    // 1.0 give -0.36.
                    double wc = -UVal.UValProps.UValue * UVal.UValProps.UValueLenght * UVal.UValProps.FxValue;
                    femWriteln(String.Format(Resources.Strings.strFEMCalc81b,
                        UVal.UValProps.UValue,
                        UVal.UValProps.UValueLenght,
                        UVal.UValProps.FxValue,
                        wc));
                    lu2_Value += wc;
                }

                foreach (PsiModuleSymbol win in fwin)
                {
                    PsiModuleProperties psiMP = win.PsiModuleProperties;
                    if (psiMP.IsAttachment == false)
                    {
                        // Each non-attachment module subtracts its L2D scaled by (L_mod + L_x) /
                        // L_mod. Example: L2D 0.5, L_mod 1.0 and L_x 0.2 give -0.6.
                        double wc = -psiMP.L2D_mod_window * (psiMP.L_mod_window + psiMP.L_x) / psiMP.L_mod_window;
                        femWriteln(String.Format(Resources.Strings.strFEMCalc81c,
                            psiMP.L2D_mod_window,
                            psiMP.L_mod_window,
                            psiMP.L_x,
                            psiMP.L_mod_window,
                            wc));
                        lu2_Value += wc;
                    }
                }

                if (nfi.IsReadOnly == false)
                {
                    nfi.NumberDecimalDigits = 3;
                }

                femWriteln(String.Format(ZT.L(79631)));

                // For the replacement module type the remainder is lux and psi adds the difference
                // of the two reference values: psi = lux + (PsiRefDet - PsiRefErs). Example: 0.05
                // + (0.08 - 0.10) = 0.03. Otherwise the remainder itself is psi and the reference
                // values stay 0.
                if (psiProps.ModuleCalcType == ePsiThermModuleCalcType.replacement)
                {
                    lux_Value = lu2_Value;
                    Psi_ref_det_Value = psiProps.ModulePsiRefDet;
                    Psi_ref_Ers_Value = psiProps.ModulePsiRefErs;
                    femWriteln(String.Format(
                        ResourceHelper.GetString(ZT.L(20689)),
                        lux_Value));
                    femWriteln("");
                    femWriteln("");
                    femWriteln(ResourceHelper.GetString(ZT.L(20714)));
                    femWriteln("");
                    Psi_Value = lux_Value + (psiProps.ModulePsiRefDet - psiProps.ModulePsiRefErs);
                    femWriteln(String.Format(
                        ResourceHelper.GetString(ZT.L(20739)),
                        lux_Value, psiProps.ModulePsiRefDet, psiProps.ModulePsiRefErs, Psi_Value));
                    femWriteln(ResourceHelper.GetString(ZT.L(20764)));
                    femWriteln(String.Format(
                        ResourceHelper.GetString(ZT.L(20689)),
                        lux_Value));
                    femWriteln(String.Format(
                        ResourceHelper.GetString(ZT.L(20789)),
                        psiProps.ModulePsiRefErs));
                    femWriteln(String.Format(
                        ResourceHelper.GetString(ZT.L(20814)),
                        psiProps.ModulePsiRefDet));
                    femWriteln("");

                }
                else
                {
                    femWriteln(String.Format(
                        ResourceHelper.GetString(ZT.L(20335)),
                        lu2_Value));
                    femWriteln("");
                    Psi_Value = lu2_Value;
                }
                // Stored for both branches; outside the replacement type lux and both reference
                // values are 0.
                resultsPsiCalc.Value_Psi_rechn_ers = lux_Value;
                resultsPsiCalc.Value_Psi_ref_det = Psi_ref_det_Value;
                resultsPsiCalc.Value_Psi_ref_Ers = Psi_ref_Ers_Value;
                resultsPsiCalc.Value_Psi = Psi_Value;
            }
        }

        /// <summary>
        /// Evaluates the solved model for the temperature factor. Boundary flows are listed, the
        /// lowest surface temperatures on inside boundaries (skipping points on windows or modules)
        /// and on outside boundaries are found, the inside minimum may be lowered by a frame
        /// correction, and with a protocol f_Rsi = (t_crit - te) / (ti - te) is computed from
        /// calculated or user values. Without a protocol nothing after the boundary list is stored.
        /// </summary>
        private void femOutputPsiF()
        {
            if (femProtocol != null)
            {
                femWriteln(ZT.L(73269));
                femRessourceText(ZT.L(79748), ZT.L(18474)); 
                femWriteln("");
            }

            HeatConduction2D myFEM = myFem;
            // As in femOutputPsiP, a base flow below 0.0001 is seeded from the current heat flow
            // per meter.
            if (Math.Abs(myFem.TotalHeatFlowBase) < 0.0001)
            {
                myFem.TotalHeatFlowBase = myFEM.HeatFlowPerMeter;
            }

            List<BoundaryFlowEntry> blist = myFEM.CalcBoundaryFlowList();
            femOutputBoundaryPart3(blist);

            double minTempOutside = 1.0e300;
            double minminTempOutside = 1.0e300;
            foreach (BoundaryFlowEntry bfe in blist)
            {
                if (bfe.q > 0.0)
                {
                    minTempOutside = Math.Min(minTempOutside, bfe.minFaceTemp);
                }
            }
            foreach (BoundaryFlowEntry bfe in blist)
            {
                if (bfe.q < 0.0)
                {
                    minminTempOutside = Math.Min(minminTempOutside, bfe.minFaceTemp);
                }
            }

            double minTempOutsideFaces = 1.0e300;
            double minminTempInside = 1.0e300;
            int ktm3NodeID = -1;
            int ktm3NodeID_min = -1;
            bool doOffset = false;
            List<BoundaryFlowEntry> heatSources = new List<BoundaryFlowEntry>();

            // Only adiabatic boundary columns are scanned. Columns owned by a heat source are
            // collected for removal from the list, and every BoundaryElement gets its flow as
            // lettering.
            foreach (BoundaryColum kn in femCalc.AdiabatBoundaryColums)
            {
                BoundaryFlowEntry bfe = PsiDetailElement.FindBoundFlowEntry(blist, kn);
                if (bfe != null)
                {
                    BoundaryElement myBEl = kn.owner as BoundaryElement;
                    if (myBEl == null)
                    {
                        if (kn.owner is HeatSourceElement)
                        {
                            heatSources.Add(bfe);
                        }
                    }
                    else
                    {
                        BoundaryPropertries bpm = myBEl.BoundProps;
                        if (bpm != null)
                        {
                            BoundaryType bt = bpm.BoundType;
                            switch (bt)
                            {
                                case BoundaryType.inside:
                                case BoundaryType.insideFree:
                                    {
                                        // A lower inside minimum is accepted only when its node
                                        // does not lie on a window or module region; components 1
                                        // and 2 of the coordinate vector serve as x and y here and
                                        // wherever this class reads node coordinates.
                                        FemVector fv = myFEM.Extern_GetCoordinate(bfe.minFaceTempNode);
                                        if (fv != null)
                                        {
                                            if ((bfe.minFaceTemp < minminTempInside) &&
                                                !IsPointOnWindowOrModule(fv[1], fv[2]))
                                            {
                                                minminTempInside = bfe.minFaceTemp;
                                                ktm3NodeID_min = bfe.minFaceTempNode;
                                            }
                                        }
                                    }
                                    break;
                                case BoundaryType.outside:
                                case BoundaryType.outsideFree:
                                    {
                                        // The outside minimum is tracked with its node id for the
                                        // output line below.
                                        if (bfe.minFaceTemp < minTempOutsideFaces)
                                        {
                                            minTempOutsideFaces = bfe.minFaceTemp;
                                            ktm3NodeID = bfe.minFaceTempNode;
                                        }

                                        break;
                                    }
                            }
                        }
                        myBEl.SetLetteringHeatflow(kn.psiNumber, bfe.q);
                    }
                }
            }
            // For replacement modules with both frame material and frame type set, a correction
            // below -0.01 is added to the inside minimum and flagged for the protocol. Example:
            // minimum 13.0 and correction -0.5 give 12.5.
            if (psiProps.ModuleCalcType == ePsiThermModuleCalcType.replacement)
            {
                if (psiProps.ModuleFrameMat != ePsiThermModuleFrameMat.None)
                {
                    if (psiProps.ModuleFrameTyp != ePsiThermModuleFrameTyp.None)
                    {
                        if (psiProps.ModuleFRSiCorr < -0.01)
                        {
                            doOffset = true;
                            minminTempInside += psiProps.ModuleFRSiCorr;
                        }
                    }
                }
            }

            // Heat source entries are removed after the scan, so neither the stored boundary list
            // nor the te and ti lookup sees them.
            foreach (BoundaryFlowEntry bfe in heatSources)
            {
                blist.Remove(bfe);
            }

            PsiDetailElement.GetNodeTemperatureListOfBoundaryFlowEntryO(blist, resultsFValCalc.BoundaryListFValues);
            if (femProtocol != null)
            {
                bool bFullOut = true;
                double values_te = 0.0;
                double values_ti = 0.0;
                PsiDetailElement.GetTemperaturValuesFromBoundaryFlowEntryOList
                    (blist,
                    ref bFullOut,
                    ref values_te,
                    ref values_ti);
                // Denominator of f_Rsi; when it is 1e-6 or less in magnitude only a note is
                // written and no f_Rsi is stored.
                double values_fRsi = (values_ti - values_te);
                resultsFValCalc.MinTemperatureInside = minminTempInside;
                resultsFValCalc.MinTemperatureOutside = minTempOutsideFaces;

                double values_critical = minminTempInside;
                // The position is updated only when an inside minimum was found; otherwise the
                // element keeps the position from an earlier run.
                if (ktm3NodeID_min >= 0)
                {
                    FemVector fv = myFEM.Extern_GetCoordinate(ktm3NodeID_min);
                    if (fv != null)
                    {
                        psi_PosOfMinTempInside = new Vector2(fv[1], fv[2]);
                    }
                }


                // Placeholder text for the correction table, replaced below when a frame
                // correction was applied.
                resultsFValCalc.Str_Tab1Corr = ZT.L(32381);
                if (doOffset == true)
                {
                    switch (psiProps.ModuleFrameTyp)
                    {
                        case ePsiThermModuleFrameTyp.Bruestung:
                            resultsFValCalc.Str_Tab1Place = Resources.Strings.strModuleParapet;
                            break;
                        case ePsiThermModuleFrameTyp.Laibung:
                            resultsFValCalc.Str_Tab1Place = Resources.Strings.strModuleWindowReveal;
                            break;
                        case ePsiThermModuleFrameTyp.Sturz:
                            resultsFValCalc.Str_Tab1Place = Resources.Strings.strModuleWindowLintel;
                            break;
                        default: resultsFValCalc.Str_Tab1Place = ZT.L(32381);
                            break;
                    }

                    switch (psiProps.ModuleFrameMat)
                    {
                        case ePsiThermModuleFrameMat.Holz_KST:
                            resultsFValCalc.Str_Tab1Mate = Resources.Strings.strModuleFrameMat1;
                            break;
                        case ePsiThermModuleFrameMat.Metall:
                            resultsFValCalc.Str_Tab1Mate = Resources.Strings.strModuleFrameMat2;
                            break;
                        default: resultsFValCalc.Str_Tab1Mate = ZT.L(32381);
                            break;
                    }
                    resultsFValCalc.Value_Tab1 = psiProps.ModuleFRSiCorr;
                    femWriteln("");
                    femRessourceText(ZT.L(79865), ZT.L(20839));
                    femWriteln("");
                    femWriteln(String.Format(
                        ZT.L(9899),
                        Resources.Strings.strModuleFrameTyp,
                        resultsFValCalc.Str_Tab1Place));
                    femWriteln(String.Format(
                        ZT.L(9899),
                        Resources.Strings.strModuleFrameMat,
                        resultsFValCalc.Str_Tab1Mate));
                    femWriteln(String.Format(Resources.Strings.strFEMCalc98,
                        resultsFValCalc.Value_Tab1));
                }

                // Each line shows the minimum with its node position, or the fixed text when no
                // node was found.
                String s_15 = outputFMin(myFEM, minminTempInside, ktm3NodeID_min);
                String s_16 = outputFMin(myFEM, minTempOutsideFaces, ktm3NodeID);

                femWriteln("");
                femRessourceText(ZT.L(79978), ZT.L(18499));
                femRessourceText(ZT.L(80043), ZT.L(19418), s_15);
                femRessourceText(ZT.L(80082), ZT.L(19443));
                femRessourceText(ZT.L(80141), ZT.L(19491), s_16);
                femRessourceText(ZT.L(80082), ZT.L(19443));
                femWriteln("");

                femRessourceText(ZT.L(80180), ZT.L(18524));

                // Calculated t_crit, ti, te and position are always stored as calculated values;
                // FRsiAutoTsi and FRsiAutoTiTe decide whether they also become the used values or
                // whether the user values replace them in the formula below.
                if (Math.Abs(values_fRsi) > 1.0e-06)
                {
                    psiProps.FRsiCalcTsi = values_critical;
                    psiProps.FRsiCalcTe = values_te;
                    psiProps.FRsiCalcTi = values_ti;
                    psiProps.FRsiCalcPosX = psi_PosOfMinTempInside.x;
                    psiProps.FRsiCalcPosY = psi_PosOfMinTempInside.y;

                    if (psiProps.FRsiAutoTsi == true)
                    {
                        psiProps.FRsiTsi = values_critical;
                    }
                    else
                    {
                        values_critical = psiProps.FRsiTsi;
                    }
                    if (psiProps.FRsiAutoTiTe == true)
                    {
                        psiProps.FRsiTe = values_te;
                        psiProps.FRsiTi = values_ti;
                    }
                    else
                    {
                        values_te = psiProps.FRsiTe;
                        values_ti = psiProps.FRsiTi;
                    }


                    femRessourceText(ZT.L(80320), ZT.L(19516), String.Format(ZT.L(80401), values_critical));
                    femRessourceText(ZT.L(80424), ZT.L(19541), String.Format(ZT.L(80401), values_ti));
                    femRessourceText(ZT.L(80505), ZT.L(19566), String.Format(ZT.L(80401), values_te));
                    femWriteln("");

                    double dout0 = psiProps.FRsiMinValue;

                    // Example: t_crit 13.2, ti 20 and te -5 give (13.2 + 5) / 25 = 0.728. The
                    // value counts as too low only when it is more than 0.00001 below
                    // FRsiMinValue, so 0.699995 against 0.7 passes and 0.69998 fails.
                    double dout1 = (values_critical - values_te) / (values_ti - values_te);

                    String minRsiFactorOK = ZT.L(80586);
                    if (dout1 < dout0 - 0.00001)
                    {
                        minRsiFactorOK = ZT.L(80589);
                    }
                    femWriteln(String.Format(
                        ResourceHelper.GetString(ZT.L(20491)),
                        dout1, minRsiFactorOK, dout0));
                    femWriteln(String.Format(ZT.L(80592)));
                    femWriteln("");

                    // The warning block follows from the same text chosen for the result line.
                    if (minRsiFactorOK == ZT.L(80589))
                    {
                        femRessourceText(ZT.L(80701), ZT.L(18549));
                        femWriteln("");
                    }

                    resultsFValCalc.CriticalTemperature = values_critical;                 // tcrit
                    resultsFValCalc.RoomTemperature = values_ti;                           // tint
                    resultsFValCalc.OutsideTemperature = values_te;                        // text
                    resultsFValCalc.Value_f_Rsi = dout1;                                   // f_rsi
                    resultsFValCalc.Value_min_f_Rsi = psiProps.FRsiMinValue;               // f_rsi_min
                }
                else
                {
                    femWriteln("");
                    femRessourceText(ZT.L(80847), ZT.L(18574));
                }
            }
            return;
        }

        /// <summary>
        /// Builds the minimum-temperature text: without a node (id below 0) a fixed resource text;
        /// otherwise the value rounded to 2 decimals away from zero (12.125 becomes 12.13),
        /// followed by the node coordinates rounded to 3 decimals.
        /// </summary>
        internal static string outputFMin(HeatConduction2D aFemHeat, double fmin, int ktm3NodeID)
        {
            String s_15 =
            ResourceHelper.GetString(ZT.L(20441));

            if (ktm3NodeID >= 0)
            {
                double fmin_2 = Math.Round((double)fmin, 2,
                    MidpointRounding.AwayFromZero);
                s_15 = String.Format(ZT.L(81029), fmin_2);
                FemVector FVtinside 
                    = aFemHeat.Extern_GetCoordinate(ktm3NodeID);
                s_15 +=
                    ResourceHelper.GetString(ZT.L(20466));
                s_15 +=
                    String.Format(ZT.L(81050),
                    Math.Round(FVtinside[1], 3),
                    Math.Round(FVtinside[2], 3));
            }
            return s_15;
        }
        /// <summary>
        /// Writes the flow table of a boundary list without any sums, using the same row formats
        /// and rs rule as femOutputPsiP.
        /// </summary>
        internal void femOutputBoundaryPart3(List<BoundaryFlowEntry> bflist)
        {
            String papFacesLine = ZT.L(77635);
            String papBackWall = ZT.L(77744);

            femRessourceText(ZT.L(81101), ZT.L(18599));
            femRessourceText(ZT.L(77912), ZT.L(18624));
            femRessourceText(ZT.L(78054), ZT.L(18672));

            foreach (BoundaryFlowEntry bfe in bflist)
            {
                if (bfe.typ == BCType.HeatGenerator)
                {
                    String ld = string.Format(papBackWall,
                        bfe.sec,
                        bfe.GetTypName(),
                        bfe.q, bfe.len);
                    femWriteln(ld);

                }
                else
                {
                    double rs = bfe.rs;
                    if (rs < cSmallZero)
                        rs = 0.0;
                    String ld = string.Format(papFacesLine,
                        bfe.sec,
                        bfe.GetTypName(),
                        bfe.q,
                        bfe.len,
                        bfe.tem,
                        rs);
                    femWriteln(ld);


                }
            }
        }
        #endregion

        #region FEMclacMehtods

        /// <summary>
        /// Prepares a new mesh in a fixed order: start report, single-temperature initialisation,
        /// material validation, optional topology optimisation, net generation, end report. Any
        /// failed step returns false before the net is generated.
        /// </summary>
        internal bool FemCalcPsiFirst(IView myDView)
        {
            femCalc.ReportProgress(ZT.L(56697), null);

            if (!myPsiElement.InitWithSingleTemperature(femCalc, myDView))
            {
                return false;
            }
            if (!femCalc.ValidateMaterials())
            {
                return false;
            }
            if (psiProps.CalcAdaptiveTopologyOptimization == true)
            {
                if (!femCalc.OptimizeTopology())
                {
                    return false;
                }
            }

            femCalc.GenerateNet();
            femCalc.ReportProgress(ZT.L(56728), null);

            return true;
        }


        /// <summary>
        /// Only in reference mode and with convergence checking or automatic refinement enabled,
        /// this compares the solved model with a refined one and, if needed, refines the mesh
        /// repeatedly. It returns false only when a solve fails. convergence_D comes from
        /// ConvergenceCheck001; 30 % of it is the threshold of the temperature refinement used when
        /// hasFlowTemperature is false.
        /// </summary>
        internal bool ConvergenceOutputAndCheckUp(bool hasFlowTemperature, ref double convergence_D)
        {
            if (psiProps.Modus != ePsiThermModus.psiTherm_Refenz)
                return true;

            // With this value the node test below selects the E4 refinement only for a model
            // without nodes; otherwise the solver type decides.
            int convergence_refine = 1;

            if ((psiProps.CalcCheckConvergence == true) ||
                (psiProps.CalcWithAutoRefine == true))
            {
                bool convergence_check = false;
                double convergence_value = 100.0;
                double combined_totalHeatFlowConvergence = 0.0;
                double combined_totalHeatFlowBase = 0.0;
                bool bCalcGradient = false;

                if (psiProps.CalcCheckConvergence == true)
                {
                    if (femProtocol != null)
                    {
                        femWriteln(ZT.L(73269));
                        femRessourceText(ZT.L(75264), ZT.L(19741));
                        femRessourceText(ZT.L(75381), ZT.L(20014));
                        femWriteln("");
                        femRessourceText(ZT.L(75498), ZT.L(20287));
                    }
                    HeatConduction2D tempFEM = null;
                    
                    // For SLICHOLESKY or DIRECT solvers the E4 refinement is used; otherwise the
                    // net is refined by temperature or by heat flow with factor 2.0, depending on
                    // hasFlowTemperature.
                    if ((myFem.CntNodes < convergence_refine)
                            || ((myFem.SolveType == DraraLio.FemMath.StiffnessMatrixBase.SolverType.SLICHOLESKY) || (myFem.SolveType == DraraLio.FemMath.StiffnessMatrixBase.SolverType.DIRECT))
                        )
                        tempFEM = myFem.CreateRefinedNetE4();
                    else
                    {
                        if (hasFlowTemperature)
                            tempFEM = myFem.CreateRefinedNetOnTemperature(2.0);
                        else
                            tempFEM = myFem.CreateRefinedNetOnHeartFlow(2.0);
                    }
                    tempFEM.OnCalculate += new MeFemThermEvents.OnCalculateEventHandler(OnCalculateFormP);
                    if (femProtocol != null)
                    {
                        femRessourceText2(ZT.L(74555), ZT.L(19839));
                        femRessourceText(ZT.L(74570), ZT.L(19368), tempFEM.CntElements.ToString());
                        femRessourceText(ZT.L(74625), ZT.L(19393), tempFEM.CntNodes.ToString());
                        femWriteln("");
                    }
                    if (!tempFEM.ExternStep005_Solve())
                    {
                        if (eWorker.Cancel == false)
                        {
                            String msg0 = ResourceHelper.GetString(ZT.L(20914));
                            String msg1 = ResourceHelper.GetString(ZT.L(771));

                            DialogResult result1 = MessageBox.Show(msg0, msg1, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                        return false;
                    }
                    HeatConduction2D aFemL2D = myPsiElement.FemHeat;
                    // Compares the refined model with the current one; the refined model then
                    // becomes the element's model, so later output evaluates it.
                    HeatConduction2D nextFemL2D = ResultOfConvergence(tempFEM, aFemL2D,
                        out combined_totalHeatFlowConvergence,
                        out combined_totalHeatFlowBase,
                        out convergence_value,
                        out bCalcGradient);

                    myPsiElement.FemHeat = tempFEM;

                    convergence_check = femOutputP(
                        bCalcGradient,
                        combined_totalHeatFlowConvergence,
                        combined_totalHeatFlowBase,
                        ref convergence_value);
                }

                double checkLimit = 0.75;
                int convergence_max = 1;
                // With automatic refinement a stricter bound of 75 % of the limit applies: limit
                // 1.0 and a deviation of 0.8 force refinement even though femOutputP accepted it.
                if (psiProps.CalcWithAutoRefine == true)
                {
                    if (convergence_value > 0.75 * psiProps.CalcLimitConvergence)
                    {
                        convergence_check = false;
                    }
                }
                if (convergence_check == false)
                {
                    if (psiProps.CalcWithAutoRefine == true)
                    {
                        if (femProtocol != null)
                        {
                            femWriteln("");
                            femRessourceText(ZT.L(75569), ZT.L(20641));
                            femWriteln("");
                        }

                        HeatConduction2D nextFEM = null;
                        HeatConduction2D aFEM = null;
                        // Refinement stops growing the mesh at a third of MaxCountNodes and runs
                        // at most six passes.
                        int maxNodes = (int)((double)PsiTherm.MaxCountNodes / 3.0);
                        int maxFullRefinements = 6;
                        double _3recalc = 2.0;
                        foreach (MeshNode kn in femCalc.ik)
                        {
                            kn.T1 = 0;
                        }
                        do
                        {
                            if (femProtocol != null)
                            {
                                femWriteln("");
                                femRessourceText(ZT.L(75701), ZT.L(19964), (convergence_max).ToString() + ZT.L(75730));
                                femWriteln("");
                            }
                            if (hasFlowTemperature == false)
                            {
                                femCalc.RefineProbeForTempRec(_3recalc, convergence_D * 0.3);
                            }
                            else
                            {
                                femCalc.RefineProbeForGradRec(_3recalc, 0.1, maxNodes, psiProps.CalcMaxCntRefinesPerElement);
                            }

                            if (psiProps.CalcAdaptiveTopologyOptimization == true)
                            {
                                femCalc.OptimizeTopology();
                            }
                            // The refinement factor is 2.0 on the first pass and 1.5 on every
                            // later one: 2.0 - 1 = 1.0 falls below 2.51 and is raised to 1.5, and
                            // 1.5 - 1 falls below again.
                            _3recalc -= 1.0;
                            if (_3recalc < 2.51)
                                _3recalc = 1.5;


                            // Each pass builds a new model on the refined mesh, without the
                            // worker.
                            myPsiElement.FemPlot = null;
                            switch (psiProps.CalcType)
                            {
                                case ePsiThermTypeOfCalculation.psiValue:
                                    nextFEM = femCalc.CreateFemHeat(eMeshCalcType.psiValue, null, null);
                                    break;
                                case ePsiThermTypeOfCalculation.fValue:
                                    nextFEM = femCalc.CreateFemHeat(eMeshCalcType.fValue, null, null);
                                    break;
                            }
                            nextFEM.OnCalculate += new MeFemThermEvents.OnCalculateEventHandler(OnCalculateFormP);

                            if (!nextFEM.ExternStep005_Solve())
                            {
                                if (eWorker.Cancel == false)
                                {
                                    String msg0 = ResourceHelper.GetString(ZT.L(20914));
                                    String msg1 = ResourceHelper.GetString(ZT.L(771));

                                    DialogResult result1 = MessageBox.Show(msg0, msg1, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                }
                                return false;
                            }
                            // Node values are recomputed from the new solution before it is
                            // compared with the element's current model.
                            GetPlotTemperature(hasFlowTemperature,
                                    ref convergence_D, femCalc.ik, nextFEM);
                            HeatConduction2D nextFemL2D = ResultOfConvergence(nextFEM, myPsiElement.FemHeat,
                            out combined_totalHeatFlowConvergence,
                            out combined_totalHeatFlowBase,
                            out convergence_value,
                            out bCalcGradient);
                            myPsiElement.FemHeat = nextFEM;
                            if (femProtocol != null)
                            {
                                double roundValue = Math.Round(Math.Abs(convergence_value), 3);

                                femRessourceText(ZT.L(75701), ZT.L(19964), (convergence_max).ToString() + ResourceHelper.GetString(ZT.L(19989)) + roundValue.ToString());
                                femWriteln("");
                            }

                            // The search ends when the node budget, the sixth pass or a deviation
                            // below 0.75 is reached. With convergence checking on, one more
                            // refined model is solved for the final comparison, unless the mesh
                            // already has more than half of MaxCountNodes, and the counter is set
                            // so the loop ends after this pass.
                            if ((nextFEM.CntNodes >= maxNodes) ||
                                (convergence_max == maxFullRefinements) ||
                                (Math.Abs(convergence_value) < checkLimit)
                                )
                            {
                                if (psiProps.CalcCheckConvergence == true)
                                {
                                    convergence_max = maxFullRefinements;

                                    if (nextFEM.CntNodes > ((int)PsiTherm.MaxCountNodes / 2))
                                    {
                                        break;
                                    }
                                    if (femProtocol != null)
                                    {
                                        femWriteln("");
                                        femRessourceText(ZT.L(75831), ZT.L(18237));
                                        femWriteln("");
                                    }
                                    if ((nextFEM.CntNodes < convergence_refine)
                                        || ((nextFEM.SolveType == DraraLio.FemMath.StiffnessMatrixBase.SolverType.SLICHOLESKY) || (nextFEM.SolveType == DraraLio.FemMath.StiffnessMatrixBase.SolverType.DIRECT))
                                        )
                                        aFEM = nextFEM.CreateRefinedNetE4();
                                    else
                                        aFEM = nextFEM.CreateRefinedNetOnTemperature(2.0);

                                    aFEM.OnCalculate += new MeFemThermEvents.OnCalculateEventHandler(OnCalculateFormP);

                                    if (!aFEM.ExternStep005_Solve())
                                    {
                                        if (eWorker.Cancel == false)
                                        {
                                            String msg0 = ResourceHelper.GetString(ZT.L(20914));
                                            String msg1 = ResourceHelper.GetString(ZT.L(771));

                                            DialogResult result1 = MessageBox.Show(msg0, msg1, MessageBoxButtons.OK, MessageBoxIcon.Error);
                                        }
                                        return false;
                                    }

                                    HeatConduction2D aFemL2D = ResultOfConvergence(aFEM, nextFEM,
                                    out combined_totalHeatFlowConvergence,
                                    out combined_totalHeatFlowBase,
                                    out convergence_value,
                                    out bCalcGradient);
                                }
                            }

                            // Post-increment: the pass that tests counter 6 is the last, so at
                            // most six passes run; otherwise the loop continues while the
                            // deviation exceeds 0.75.
                            if (convergence_max++ >= maxFullRefinements) break;
                        } while (Math.Abs(convergence_value) > checkLimit);
                        // The final comparison is written and stored in the results only when
                        // convergence checking is on.
                        if (psiProps.CalcCheckConvergence == true)
                        {
                            bool convergence_check2 = femOutputP(
                                bCalcGradient,
                                combined_totalHeatFlowConvergence,
                                combined_totalHeatFlowBase,
                                ref convergence_value);
                        }
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Compares two solved models. Positive boundary flows of the second model sum into
        /// combined_totalHeatFlowConvergence and those of the first into
        /// combined_totalHeatFlowBase; the deviation in percent is (Convergence / Base - 1) * 100,
        /// so 10.2 and 10.0 give 2.0. If the Convergence sum is below 0.0001, or the second model
        /// has a Temperature entry or an fvalue02_Flow entry with rs below AeStarDrawingStandard,
        /// both sums become the heat flow per meter and allTemp is set.
        /// </summary>
        private static HeatConduction2D ResultOfConvergence(
            HeatConduction2D aFEM, HeatConduction2D nextFEM,
            out double combined_totalHeatFlowConvergence,
            out double combined_totalHeatFlowBase,
            out double convergence_D,
            out bool allTemp)
        {
            allTemp = false;
            List<BoundaryFlowEntry> blist0 = nextFEM.CalcBoundaryFlowList();
            List<BoundaryFlowEntry> blist1 = aFEM.CalcBoundaryFlowList();
            combined_totalHeatFlowConvergence = 0.0;
            combined_totalHeatFlowBase = 0.0;

            bool convergence_TempPlot = false;
            
            foreach (BoundaryFlowEntry bfe in blist0)
            {
                if (bfe.q > 0.0)
                {
                    double fAbs = Math.Abs(bfe.q);
                    combined_totalHeatFlowConvergence += fAbs;
                }

                if ((bfe.typ == BCType.Temperature) || (bfe.rs < AeStarDrawingStandard && bfe.typ == BCType.fvalue02_Flow))
                {
                    convergence_TempPlot = true;
                }
            }

            foreach (BoundaryFlowEntry bfe in blist1)
            {
                if (bfe.q > 0.0)
                {
                    combined_totalHeatFlowBase += Math.Abs(bfe.q);
                }
            }

            if ((combined_totalHeatFlowConvergence < 0.0001) ||
                    (convergence_TempPlot)
                )
            {
                allTemp = true;
                combined_totalHeatFlowConvergence = nextFEM.HeatFlowPerMeter;
                combined_totalHeatFlowBase = aFEM.HeatFlowPerMeter;
            }

            convergence_D = ((combined_totalHeatFlowConvergence / combined_totalHeatFlowBase - 1.0) * 100.0);
            aFEM = null;
            return aFEM;
        }

        /// <summary>
        /// Accepts the deviation when its magnitude is within CalcLimitConvergence plus 0.025
        /// (limit 1.0 accepts 1.02, rejects 1.03), writes the comparison, and copies flows and the
        /// deviation rounded to one decimal into whichever result objects exist.
        /// </summary>
        private bool femOutputP(bool castGradient, double Q_out, double Q_base,
            ref double convergence_F)
        {
            bool convergence_check = (Math.Abs(convergence_F) <= psiProps.CalcLimitConvergence + 0.025);
            String convergenceMethod = "";
            // The method text tells whether the comparison used boundary flow sums or fell back to
            // heat flow per meter.
            if (castGradient == false)
            {
                convergenceMethod = ResourceHelper.GetString(ZT.L(19591));
            }
            else
            {
                convergenceMethod = ResourceHelper.GetString(ZT.L(19616));
            }
            if (femProtocol != null)
            {
                femWriteln("");
                femWriteln(convergenceMethod + ZT.L(32548));

                femRessourceText(ZT.L(75975), ZT.L(19641), Math.Round(Q_out, 3).ToString());
                femRessourceText(ZT.L(76052), ZT.L(19666), Math.Round(Q_base, 3).ToString());
                // Rounded to one decimal only when a protocol exists; the caller sees the change
                // through ref.
                convergence_F = Math.Round(Math.Abs(convergence_F), 1);
                femWriteln("");
                if (convergence_check == true)
                {
                    femRessourceText(ZT.L(76129), ZT.L(19716), convergence_F.ToString() + ZT.L(76164) + psiProps.CalcLimitConvergence.ToString());
                    femRessourceText(ZT.L(76173), ZT.L(19764));
                    femWriteln("");
                }
                else
                {
                    femRessourceText(ZT.L(76129), ZT.L(19716), convergence_F.ToString() + ZT.L(76246) + psiProps.CalcLimitConvergence.ToString() + ResourceHelper.GetString(ZT.L(20541)));
                    femRessourceText(ZT.L(76173), ZT.L(19764));
                    femWriteln("");
                }
            }

            if (resultsPsiCalc != null)
            {
                resultsPsiCalc.TextKindOfHeatflows = convergenceMethod;
                resultsPsiCalc.TotalHeatFlowBase = Q_out;
                resultsPsiCalc.TotalHeatFlowConvergence = Q_base;
                resultsPsiCalc.ConvergenzInPerCent = Math.Round(Math.Abs(convergence_F), 1);
            }

            if (resultsFValCalc != null)
            {
                resultsFValCalc.TextKindOfHeatflows = convergenceMethod;
                resultsFValCalc.TotalHeatFlowBase = Q_out;
                resultsFValCalc.TotalHeatFlowConvergence = Q_base;
                resultsFValCalc.ConvergenzInPerCent = Math.Round(Math.Abs(convergence_F), 1);
            }

            return convergence_check;
        }

        /// <summary>
        /// Solves the element's current model and checks that heat flows. The handler is attached
        /// first so solver events reach the protocol. A failed solve, a flow below 0.0001 or any
        /// exception, including a cancellation, gives false. On success bFlowGradient is true and
        /// converPercent keeps the heat flow per meter, since gradient mode leaves it untouched
        /// while node T values are set.
        /// </summary>
        private bool ConvergenceCheck001(out bool bFlowGradient, out double converPercent)
        {
            bFlowGradient = true;
            converPercent = 0.0;
            try
            {
                myPsiElement.FemHeat.OnCalculate += new MeFemThermEvents.OnCalculateEventHandler(OnCalculateFormP);
                if (!myPsiElement.FemHeat.ExternStep005_Solve())
                {
                    if (eWorker.Cancel == false)
                    {
                        String msg0 = ResourceHelper.GetString(ZT.L(20914));
                        String msg1 = ResourceHelper.GetString(ZT.L(771));

                        DialogResult result1 = MessageBox.Show(msg0, msg1, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    return false;
                }
                if (Math.Abs(myPsiElement.FemHeat.HeatFlowPerMeter) < 0.0001)
                {
                    String msg0 = ResourceHelper.GetString(ZT.L(23295));
                    String msg1 = ResourceHelper.GetString(ZT.L(771));

                    DialogResult result1 = MessageBox.Show(msg0, msg1, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }

                bFlowGradient = true;

                converPercent = myPsiElement.FemHeat.HeatFlowPerMeter;

                GetPlotTemperature(bFlowGradient, ref converPercent, femCalc.ik, myPsiElement.FemHeat);

                return true;
            }
            catch
            {
                if (eWorker.Cancel == false)
                {
                    String msg0 = ResourceHelper.GetString(ZT.L(20914));
                    String msg1 = ResourceHelper.GetString(ZT.L(771));
                    DialogResult result1 = MessageBox.Show(msg0, msg1, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                return false;
            }
        }
        #endregion

        /// <summary>
        /// Decides whether a point belongs only to window or module regions. Each edge region whose
        /// contours contain the point (tolerance 0.001) or have it on an edge segment adds its
        /// owner; the result is true only if at least one owner is a window or module super element
        /// and no other super element owner was hit. Owners that are not super elements are not
        /// counted.
        /// </summary>
        internal bool IsPointOnWindowOrModule(double tx, double ty)
        {
            Torvolio.CyCore.Collections.BaseObjectCollList myColl = new Torvolio.CyCore.Collections.BaseObjectCollList();
            Vector2 p = new Vector2(tx, ty);
            foreach (A.ForeignRegion fr in femCalc.Edges)
            {
                bool checker = false;
                foreach (Poly2Ex pl in fr.Contours)
                {
                    foreach (Poly2 js in pl.Contours)
                    {
                        if (js.IsPointOfPoly(p, 0.001) == true)
                        {
                            checker = true;
                        }
                        for (int k = 0; k < js.Points.Count; k++)
                        {
                            if (checker == true)
                                break;
                            // Wraps around so the last point connects to the first: with four
                            // points, k 3 pairs with 0.
                            int il = (k + 1) % js.Points.Count;
                            if (p.OnLineSegment(js.Points[k], js.Points[il]) == true)
                            {
                                checker = true;
                            }
                        }
                        if (checker == true)
                            break;
                    }
                    if (checker == true)
                        break;
                }
                if (checker == true)
                {
                    int iaddeObject = myColl.Add(fr.Owner);
                }
            }
            int count_fwin = 0;
            int count_other = 0;
            foreach (BaseObject w in myColl)
            {
                ISuperElement se = w as ISuperElement;
                if (se != null)
                {
                    if (se.SuperProps.IsWindow4108) { count_fwin++; }
                    else if (se.SuperProps.IsModule) { count_fwin++; }
                    else count_other++;
                }
            }
            if ((count_fwin > 0) && (count_other == 0)) { return true; }
            return false;
        }
        /// <summary>
        /// Returns true as soon as the point lies on an edge segment of a window region's contour.
        /// A point that IsPointOfPoly accepts first only ends the scan of that region without
        /// returning true, and regions that are not windows are not tested.
        /// </summary>
        private bool IsPointOnWindowOutline(double tx, double ty)
        {

            Torvolio.CyCore.Collections.BaseObjectCollList myColl = new Torvolio.CyCore.Collections.BaseObjectCollList();
            Vector2 p = new Vector2(tx, ty);
            foreach (A.ForeignRegion fr in femCalc.Edges)
            {
                ISuperElement se = fr.Owner as ISuperElement;
                if (se != null)
                {
                    if (se.SuperProps.IsWindow4108)
                    {
                        bool checker = false;
                        foreach (Poly2Ex pl in fr.Contours)
                        {
                            foreach (Poly2 js in pl.Contours)
                            {
                                if (js.IsPointOfPoly(p, 0.001) == true)
                                {
                                    checker = true;
                                }
                                for (int k = 0; k < js.Points.Count; k++)
                                {
                                    if (checker == true)
                                        break;
                                    int il = (k + 1) % js.Points.Count;
                                    if (p.OnLineSegment(js.Points[k], js.Points[il]) == true)
                                    {
                                        return true;
                                    }
                                }
                                if (checker == true)
                                    break;
                            }
                            if (checker == true)
                                break;
                        }
                    }
                }
            }
            return false;
        }

    }
}
