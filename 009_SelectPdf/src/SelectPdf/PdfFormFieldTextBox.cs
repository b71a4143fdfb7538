/*
 * Wraps a text box form field: each property first checks whether the wrapped internalField is a
 * TextFieldWidget and then reads or writes that widget. For any other widget type the getters fall
 * back to an empty string, zero or false, and the setters do nothing. DivideText maps to the
 * widget's comb display, and switching it on also clears multiline and password masking on the
 * same widget.
 */
namespace SelectPdf
{
    /// <summary>
    /// Class used for text box form fields.
    /// </summary>
	public class PdfFormFieldTextBox : PdfFormField	
	{
        /// <summary>
        /// Get and set the text for this Form Field (usually, a text box form field)
        /// </summary>
        public string Text
        {
            get
            {
                // A field of another widget type yields an empty string, never null, so callers
                // can use the result without a null check.
                if (internalField is global::TextFieldWidget)
                    return (internalField as global::TextFieldWidget).Text;
                else return string.Empty;
            }
            set
            {
                if (internalField is global::TextFieldWidget)
                    (internalField as global::TextFieldWidget).Text = value;
            }
        }

        /// <summary>
        /// Get and set the max length for this Form Field (usually, a text box form field)
        /// </summary>
        public int MaxLength
        {
            get
            {
                if (internalField is global::TextFieldWidget)
                    return (internalField as global::TextFieldWidget).MaxLength;
                else return 0;
            }
            set
            {
                if (internalField is global::TextFieldWidget)
                {
                    // Negative lengths are clamped, so setting -5 stores 0; zero is also what the
                    // getter reports for a field that is not a TextFieldWidget.
                    if (value < 0)
                        value = 0;
                    (internalField as global::TextFieldWidget).MaxLength = value;
                }
            }
        }

        /// <summary>
        /// Get and set if the text for this Form Field should be divided (usually, a text box form field)
        /// </summary>
        public bool DivideText
        {
            get
            {
                if (internalField is global::TextFieldWidget)
                    return (internalField as global::TextFieldWidget).CombDisplay;
                else return false;
            }
            set
            {
                global::TextFieldWidget field = internalField as global::TextFieldWidget;

                if (field == null)
                    return;

                (field).CombDisplay = value;

                // Comb display is only ever left on by itself: enabling it clears MultilineEnabled
                // and PasswordMasked, while setting false leaves both flags as they were.
                if (value == true)
                {
                    if (field.MultilineEnabled == true)
                        field.MultilineEnabled = false;

                    if (field.PasswordMasked == true)
                        field.PasswordMasked = false;
                }
            }
        }
	}
}
