using SYTAREX.UI.Lists;

/// <summary>
/// The library's plain change notification: only the sender is passed.
/// </summary>
public delegate void SimpleEventHandler(object sender);

namespace SYTAREX.UI
{
    public delegate void ItemClickedHandler(object sender, string key);

    public delegate void GenericMessageHandler(object sender, string message);

    public enum CaptionAlignments { Left, Center, Right }

    /// <summary>
    /// What a value measures, which decides its display unit and conversion.
    /// </summary>
    public enum UnitModes { Normal, Custom, Percent, Length, Velocity, Time, Temperature, Frequency, Angle, Quantity }

    /// <summary>
    /// Straight, over, double and total time; HourChartDay keeps one value per member.
    /// </summary>
    public enum TimeTypes { ST, OT, DT, TT }

    public enum SpinComboDisplayModes { Edit, Readout }

    public enum ContentSizeModes { Combo, Content }

    public enum SelectionModes { None, Single, Multi }

    /// <summary>
    /// Top, centre, bottom by left, centre, right.
    /// </summary>
    public enum RectAlignment { TL, TC, TR, CL, CC, CR, BL, BC, BR }

    public enum GroupBoxStyles { Metal, UnderlineCaption, Office2007, Linked, ToolbarNoBorder, FormPageGroup, Plastic, Toolbar, Aperature }

    public enum MoveRowDirection { Up, Down }

    public enum FieldTypes { Text, Number, Bool, DateType, DateInt }

    public enum EditStates { Clear, New, Update, Delete }

    /// <summary>
    /// Panels that lay out only some of their children (StackLayoutEngine asks).
    /// </summary>
    public interface IStackedLayout
    {
        bool DoAutoLayout(Control control);
    }

    /// <summary>
    /// Controls StackLayoutEngine leaves where they are.
    /// </summary>
    public interface INoAutoLayout { }

    /// <summary>
    /// Drop-down content that is told which picker opened it.
    /// </summary>
    public interface ICustomPickerDropDown
    {
        void InitDropDown(CustomPickerBase picker);
    }

    /// <summary>
    /// The owner of a colour palette, told of its previews and choices.
    /// </summary>
    public interface IColorPicker
    {
        void AlphaChanged();
        void ColorChanged();
        void ColorPreview();
        void ColorReset();
    }

    /// <summary>
    /// A control added to a FilterBuilder that contributes its own where clause.
    /// </summary>
    public interface IFilterExtender
    {
        string Where();
    }

    /// <summary>
    /// A control or component that translates its own texts.
    /// </summary>
    public interface ILocalize
    {
        void Localize(Services.sytarexLocalization localization);
    }
}

namespace SYTAREX.UI.Services
{
    /// <summary>
    /// A control whose bound value ObjectBinder reads and writes through Value.
    /// </summary>
    public interface IObjectBinderColumn
    {
        object Value { get; set; }
    }

    public interface IObjectBinderChangeNotification
    {
        event SimpleEventHandler BoundPropertyChanged;
    }
}

namespace SYTAREX.UI.Tree
{
    public interface ITreeImageNode
    {
        Image Image { get; set; }
    }
}
