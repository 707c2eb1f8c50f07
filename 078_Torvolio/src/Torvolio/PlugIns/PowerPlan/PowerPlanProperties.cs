/*
 * Holds the settings for a power plan: the selected equipment type index, the per-room data, the
 * line colour and the symbol properties shared by all symbols. Copies are deep, which lets a
 * dialog edit a separate set of values. CopyValuesTo checks its target and then hands off to
 * CopyValuesInternal, and both the copy constructor and Clone go through that path. AddWizardPages
 * passes this object itself to the one wizard page it adds, not a copy.
 */
using Torvolio.CyGUI.Base;
using Torvolio.PrilaZo;
using Torvolio.PlugIns.PowerPlan.Properties;
using Torvolio.PlugIns.PowerPlan.Wizard;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Torvolio.PlugIns.PowerPlan
{
    public class PowerPlanProperties : CyDialogData, ICyWizardPageProvider
    {
        private int m_nEquipmentTypeIndex;
        private readonly List<PowerRoomInfo> m_rooms = new List<PowerRoomInfo>();
        private Color m_LineColor = Color.CornflowerBlue;
        private PowerSymbolProperties m_CommonSymbolProps = new PowerSymbolProperties();

        #region Constructors

        /// <summary>
        /// The starting index is 0 when the shared PowerPlan.equipmentTypes list has entries, and
        /// -1 when it is empty, so an empty list makes EquipmentType return null.
        /// </summary>
        public PowerPlanProperties(List<PowerEquipmentType> equipmentTypes)
        {
            this.m_nEquipmentTypeIndex = PowerPlan.equipmentTypes.Count > 0 ? 0 : -1;
        }

        internal PowerPlanProperties(PowerPlanProperties props)
        {
            // The field initializers have already run, so m_CommonSymbolProps is not null here and
            // the copy fills it in place rather than replacing it.
            props.CopyValuesTo(this);
        }

        #endregion

        #region Properties

        internal PowerEquipmentType EquipmentType
        {
            get
            {
                // An index outside the list, such as -1, or 3 when the list has 3 entries, gives
                // null instead of throwing.
                if (this.m_nEquipmentTypeIndex < 0 || this.m_nEquipmentTypeIndex >= PowerPlan.equipmentTypes.Count)
                {
                    return null;
                }
                else
                {
                    return PowerPlan.equipmentTypes[this.m_nEquipmentTypeIndex];
                }
            }
        }

        internal List<PowerRoomInfo> Rooms
        {
            get
            {
                return this.m_rooms;
            }
        }

        internal Color LineColor
        {
            get
            {
                return this.m_LineColor;
            }
            set
            {
                this.m_LineColor = value;
            }
        }

        /// <summary>
        /// Matches the starting value of m_LineColor.
        /// </summary>
        internal static Color DefaultColor
        {
            get
            {
                return Color.CornflowerBlue;
            }
        }

        public PowerSymbolProperties CommonSymbolProps
        {
            get
            {
                return this.m_CommonSymbolProps;
            }
            set
            {
                this.m_CommonSymbolProps = value;
            }
        }

        internal static double DefaultSymbolWidth
        {
            get
            {
                return 0.3;
            }
        }

        internal static double DefaultSymbolHeight
        {
            get
            {
                return 0.3;
            }
        }

        internal int EquipmentTypeIndex
        {
            get
            {
                return this.m_nEquipmentTypeIndex;
            }
            set
            {
                this.m_nEquipmentTypeIndex = value;
            }
        }

        #endregion

        #region Methods

        public override void CopyValuesTo(CyDialogData destination)
        {
            if (destination == null)
            {
                throw new BaseArgumentNullException("destination");
            }

            // The early return is needed because CopyValuesInternal clears the destination's rooms
            // before it reads the source's rooms, so copying an object onto itself would empty its
            // own room list.
            if (destination == this)
            {
                return;
            }

            PowerPlanProperties powerPlanProperties = destination as PowerPlanProperties;
            if (powerPlanProperties == null)
            {
                throw new BaseArgumentException("Parameter 'destination' is not of type 'PowerPlanProperties'.");
            }

            this.CopyValuesInternal(powerPlanProperties);
        }

        /// <summary>
        /// Rooms are replaced, not merged, and each one is copied so edits in a clone never reach
        /// the source. LineColor is copied as well.
        /// </summary>
        private void CopyValuesInternal(PowerPlanProperties destParams)
        {
            destParams.m_rooms.Clear();
            foreach (PowerRoomInfo roomInfo in this.m_rooms)
            {
                destParams.Rooms.Add(new PowerRoomInfo(roomInfo));
            }

            destParams.m_nEquipmentTypeIndex = this.m_nEquipmentTypeIndex;
            destParams.m_LineColor = this.m_LineColor;

            // When a symbol-properties object already exists, it is kept and given the source
            // values, so anything holding that object sees the update.
            if (destParams.m_CommonSymbolProps == null)
            {
                destParams.m_CommonSymbolProps = new PowerSymbolProperties(this.m_CommonSymbolProps);
            }
            else
            {
                destParams.m_CommonSymbolProps.CopyValuesFrom(this.m_CommonSymbolProps);
            }
        }

        public override object Clone()
        {
            // Goes through the copy constructor, so a clone gets its own room and symbol objects.
            return new PowerPlanProperties(this);
        }

        /// <summary>
        /// Returns false and adds nothing when args is null, and otherwise adds one page whose
        /// title is the resource string with "1" put in.
        /// </summary>
        public bool AddWizardPages(CyWizardPageArgs args)
        {
            if (args == null)
            {
                return false;
            }

            PowerPlanWizard page = new PowerPlanWizard();
            page.SetDataReference(this);
            page.Text = string.Format(Resources.strElectricalWizard, "1");
            args.WizardDialog.AddWizardPage(page);
            return true;
        }

        #endregion
    }
}
