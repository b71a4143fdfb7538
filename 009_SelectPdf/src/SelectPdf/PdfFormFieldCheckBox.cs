/*
 * Adds checked-state access to a form field whose node is a ListBinding, both for the whole field
 * and for a single child widget chosen by index. The per-widget methods move the node's position
 * to the requested child, read or write the state there, and then set the position back to 0. This
 * leaves the node at position 0 after the call.
 */
namespace SelectPdf
{
    /// <summary>
    /// PdfFormFieldCheckBox class. Represents a CheckBox PdfFormField.
    /// </summary>
    public class PdfFormFieldCheckBox : PdfFormField
    {
        #region Constructors
        internal PdfFormFieldCheckBox(PdfDocument3 doc, DocumentNode2 field)
            : base(doc, field)
        {
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets a value indicating whether the form field checkbox has a checked or unchecked value.
        /// </summary>
        public bool Checked
        {
            get
            {
                // A node that is not a ListBinding reads as unchecked, and writes to it are
                // ignored.
                if (internalField is ListBinding)
                {
                    return (internalField as ListBinding).IsChecked();
                }

                return false;
            }
            set
            {
                if (internalField is ListBinding)
                {
                    (internalField as ListBinding).SetChecked2(value);
                }
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Sets the checkbox widget value at the specific index.
        /// </summary>
        /// <param name="checkValue">The check value (true - checked value, false - unchecked value).</param>
        /// <param name="widgetIndex">The widget index for which the property will be set.</param>
        public void SetWidgetCheckedValue(bool checkValue, int widgetIndex)
        {
            if (internalField.CountChildren() > 0)
            {
                // Indexes outside 0 to CountChildren() - 1 are ignored. With 3 widgets, for
                // example, an index of 3 or -1 changes nothing, and a field with no children
                // ignores every index.
                if (widgetIndex >= 0 && widgetIndex < internalField.CountChildren())
                {
                    // SetPosition chooses which child the following ListBinding call acts on.
                    // Resetting it to 0 afterwards matters because the Checked property never sets
                    // a position itself.
                    internalField.SetPosition(widgetIndex);

                    (internalField as ListBinding).SetChecked2(checkValue);
                    internalField.SetPosition(0);
                }
            }
        }

        /// <summary>
        /// Gets the checkbox widget value at the specific index.
        /// </summary>
        /// <param name="widgetIndex">The widget index for which the property will be get.</param>
        /// <returns>True if the checkbox is checked, false otherwise.</returns>
        public bool GetWidgetCheckedValue(int widgetIndex)
        {
            bool result = false;

            if (internalField.CountChildren() > 0)
            {
                if (widgetIndex >= 0 && widgetIndex < internalField.CountChildren())
                {
                    internalField.SetPosition(widgetIndex);
                    // An index out of range, or a field with no children, returns false, the same
                    // result as an unchecked widget.
                    result = (internalField as ListBinding).IsChecked();
                    internalField.SetPosition(0);
                }
            }

            return result;
        }
        #endregion
    }
}
