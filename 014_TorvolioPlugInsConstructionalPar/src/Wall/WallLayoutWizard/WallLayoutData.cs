using System;
using System.Collections.Generic;
using System.Linq;
using Torvolio.CaltaRa;
using Torvolio.CaltaRa.Elements;
using Torvolio.CaltaRa.Model;
using Torvolio.CyCore;
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.ConstructionalParts.Resources;

namespace Torvolio.PlugIns.ConstructionalParts.Wall.WallLayoutWizard
{
    /// <summary>
    /// Data class representing data needed to change a wall. 
    /// </summary>
    public class WallLayoutData : CyDialogData, ICyWizardPageProvider
    {

        /// <summary>
        /// Scope used by ComputeWalls to collect the walls.
        /// </summary>
        private ItemListSearchOptions searchOption;

        private List<WallLayoutType> wallLayoutTypes = new List<WallLayoutType>();
        private List<ChosenWallType> chosenWallTypes = new List<ChosenWallType>();

        private int currentIndex;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="WallLayoutData"/> class.
        /// </summary>
        public WallLayoutData(ItemListSearchOptions searchOptions)
        {
            searchOption = searchOptions;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="WallLayoutData"/> class.
        /// </summary>
        /// <param name="source">Another instance of this class.</param>
        public WallLayoutData(WallLayoutData source)
            : base(source)
        {
            // Copying goes through CopyValuesTo, so the new instance gets cloned lists and never
            // shares them with the source.
            source.CopyValuesTo(this);
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the option for search.
        /// </summary>
        public ItemListSearchOptions SearchOptions
        {
            get { return searchOption; }
            set { searchOption = value; }
        }

        /// <summary>
        /// Gets or sets the wall layout types.
        /// </summary>
        public List<WallLayoutType> WallLayoutTypes
        {
            get { return wallLayoutTypes; }
            set { wallLayoutTypes = value; }
        }

        /// <summary>
        ///  Gets or sets the chosen wall types.
        /// </summary>
        public List<ChosenWallType> ChosenWallTypes
        {
            get { return chosenWallTypes; }
            set { chosenWallTypes = value; }
        }

        /// <summary>
        /// Gets or sets the current index.
        /// </summary>
        public int CurrentIndex
        {
            get { return currentIndex; }
            set { currentIndex = value; }
        }
        #endregion

        #region Public Methods

        /// <see cref="CyDialogData.CopyValuesTo" />
        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
                throw new BaseArgumentNullException("destination");

            // Copying onto itself would first clear its own lists and then iterate over the fresh
            // empty ones, losing all data, so the method returns instead.
            if (destination == this)
                return;

            WallLayoutData destinationAsWallLayoutData = destination as WallLayoutData;

            if (destinationAsWallLayoutData == null)
                throw new BaseArgumentException("Parameter 'destination' is not of type 'WallLayoutData'.");

            CopyValuesTo(destinationAsWallLayoutData);
        }

        private void CopyValuesTo(WallLayoutData ThePartner)
        {
            ThePartner.searchOption = this.searchOption;
            // New lists are created before the loops, so the destination never keeps entries it
            // held earlier.
            ThePartner.WallLayoutTypes = new List<WallLayoutType>();
            ThePartner.chosenWallTypes = new List<ChosenWallType>();
            ThePartner.currentIndex = this.currentIndex;

            foreach (WallLayoutType type in this.wallLayoutTypes)
            {
                ThePartner.wallLayoutTypes.Add((WallLayoutType)type.Clone());
            }

            foreach (ChosenWallType chosenType in this.ChosenWallTypes)
            {
                ThePartner.chosenWallTypes.Add((ChosenWallType)chosenType.Clone());
            }
        }

        /// <see cref="CyDialogData.Clone" />
        public override object Clone()
        {
            return new WallLayoutData(this);
        }

        /// <summary>
        /// Called when [get wizard pages].
        /// </summary>
        /// 
        /// <param name="args">The <see cref="CyWizardPageArgs"/> with the wizard page arguments.</param>
        public virtual bool AddWizardPages(CyWizardPageArgs args)
        {
            // Returning false adds no pages.
            if (args == null)
                return false;

            // The first page (Select 2D Representation)
            WallEditLayoutWizardPage pageSelect2DRep = new WallEditLayoutWizardPage();
            pageSelect2DRep.SetDataReference(this);
            pageSelect2DRep.Text = String.Format(Strings.strChangeWall2DRepWizard, "1");
            args.WizardDialog.AddWizardPage(pageSelect2DRep);

            WallLayoutPreviewWizardPage previewPage = new WallLayoutPreviewWizardPage();
            previewPage.SetDataReference(this);
            previewPage.Text = String.Format(Strings.strChangeWall2DRepWizard, "2");
            args.WizardDialog.AddWizardPage(previewPage);


            return true;
        }

        /// <summary>
        /// Computes the walls and creates the appropriates multidimensional view for every row. 
        /// </summary>
        /// <param name="wallTypeToIgnore">wall that will be ignored</param>
        public void ComputeWalls(BaseWall wallTypeToIgnore = null)
        {
            // Types are rebuilt from scratch on every call. Walls are read from the active
            // document each time, so results follow the current model and selection.
            wallLayoutTypes.Clear();

            //Environment
            BEnvironment environment = AECManager.GetEnvironment(CyCore.Application.ActiveDocument);

            //A list with every wall that needs to be evaluated.
            List<BaseWall> walls = new List<BaseWall>();

            switch (searchOption)
            {
                case ItemListSearchOptions.Buildings:
                    if (environment.Buildings.Count > 0)
                    {
                        foreach (BBuilding building in environment.Buildings)
                        {
                            walls.AddRange(building.GetObjects(false).OfType<BaseWall>());
                        }
                    }
                    break;
                case ItemListSearchOptions.CurrentBuilding:
                    walls.AddRange(environment.CurrentBuilding.GetObjects(false).OfType<BaseWall>().ToList());
                    break;
                case ItemListSearchOptions.CurrentStory:
                    walls.AddRange(environment.CurrentBuilding.CurrentStory.GetObjects(false).OfType<BaseWall>().ToList());
                    break;
                case ItemListSearchOptions.CurrentFoil:
                    // Here the list is replaced by the document search limited to the active foil,
                    // instead of being filled by AddRange.
                    walls = environment.Document.FindBaseObjectsByType<BaseWall>(false, CyCore.Application.ActiveFoil);
                    break;
                case ItemListSearchOptions.SelectedElements:
                    walls = new List<BaseWall>();
                    foreach (IBaseObject baseObject in environment.Document.SelectedObjects)
                    {
                        // Objects of type BaseWall or any subclass pass this check, as in the
                        // other scopes.
                        if (baseObject is BaseWall)
                        {
                            walls.Add(baseObject as BaseWall);
                        }
                    }
                    break;
            }

            //Pruning of some walls those are not allowed to customize
            for (int i = 0; i < walls.Count; i++)
            {
                BaseWall wall = walls[i];
                // Bearers, strip foundations, curtain walls and columns never form a type. A wall
                // matching wallTypeToIgnore by layout is skipped as well.
                if (!(wall is BaseBearer) && !(wall is BaseStripFoundation) && wall.Props.WallType != WallType.Curtain &&
                    wall.Props.WallType != WallType.Column && !WallLayoutType.WallLayoutEquals(wallTypeToIgnore, wall))
                {
                    //add first type always
                    if (wallLayoutTypes.Count == 0)
                    {
                        // The first wall allowed through always starts a type, since there is
                        // nothing yet to compare it with.
                        wallLayoutTypes.Add(new WallLayoutType(wall));
                        continue;
                    }

                    bool add = false;

                    //adds wall to the matching layout type
                    foreach (WallLayoutType wallLayoutType in wallLayoutTypes)
                    {
                        // The first type with an equal layout takes the wall. Otherwise the wall
                        // starts a new type, so the list order follows the order in which walls
                        // were found.
                        if (wallLayoutType.WallLayoutEquals(wall))
                        {
                            wallLayoutType.Walls.Add(wall);
                            add = true;
                            break;
                        }
                    }

                    if (!add)
                    {
                        //create new layout type
                        wallLayoutTypes.Add(new WallLayoutType(wall));
                    }

                }
            }

        }



        #endregion
    }
}
