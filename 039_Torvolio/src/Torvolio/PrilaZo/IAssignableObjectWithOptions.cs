using System.Reflection;
using System.Windows.Forms;

namespace Torvolio.PrilaZo
{
    /// <summary>
    /// An object that takes assigned property values by the choices of an options control: it is
    /// called before (<see cref="SettingValue"/>) and after (<see cref="SetValue"/>) a property is
    /// written.
    /// </summary>
    public interface IAssignableObjectWithOptions
    {
        /// <summary>Called before the property is assigned.</summary>
        void SettingValue(PropertyInfo propertyInfo, UserControl optionsControl);

        /// <summary>Called after the property was assigned.</summary>
        void SetValue(PropertyInfo propertyInfo, UserControl optionsControl);
    }
}
