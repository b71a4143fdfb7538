using SYTAREX.UI.Containers;

namespace SYTAREX.Parameters
{
    /// <summary>
    /// A column layout of parameter editors.
    /// </summary>
    [Designer(typeof(ParameterPanelDesigner))]
    public class ParameterPanel : ColumnLayoutPanel { }
}
