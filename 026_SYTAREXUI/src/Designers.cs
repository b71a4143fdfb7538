using System.Drawing.Design;
using System.Windows.Forms.Design;

namespace SYTAREX.UI
{
    /// <summary>
    /// Designer of the Graphite spin controls: the pickers' text baseline snap line.
    /// </summary>
    public class SpinSliderDesigner : Lists.ComboPickerBaseDesigner { }

    /// <summary>
    /// Designer of the drop-down list controls: a text baseline snap line.
    /// </summary>
    public class GalleryComboDesigner : SpinSliderDesigner { }

    /// <summary>
    /// Designer of StackLayoutPanel: a container that takes dropped controls.
    /// </summary>
    public class StackLayoutPanelDesigner : ParentControlDesigner { }

    /// <summary>
    /// Edits a [Flags] enum property with a check box per flag.
    /// </summary>
    public class FlagEnumUIEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context) => UITypeEditorEditStyle.DropDown;

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            var service = (IWindowsFormsEditorService)provider?.GetService(typeof(IWindowsFormsEditorService));
            if (service == null || value == null)
                return value;
            var type = value.GetType();
            long current = Convert.ToInt64(value);
            var list = new CheckedListBox { CheckOnClick = true, BorderStyle = BorderStyle.None };
            foreach (var name in Enum.GetNames(type))
            {
                long flag = Convert.ToInt64(Enum.Parse(type, name));
                if (flag != 0)
                    list.Items.Add(name, (current & flag) == flag);
            }
            service.DropDownControl(list);
            long result = 0;
            foreach (string name in list.CheckedItems)
                result |= Convert.ToInt64(Enum.Parse(type, name));
            return Enum.ToObject(type, result);
        }
    }

    /// <summary>
    /// The application's splash form, which is hidden before an update dialog shows.
    /// </summary>
    public static class SplashScreen
    {
        public static Form Current { get; set; }

        public static void HideSplash() => Current?.Hide();
    }
}
