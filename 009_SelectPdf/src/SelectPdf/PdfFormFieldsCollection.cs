/*
 * Exposes a document's form fields by index or by name, wrapping each raw field node in a typed
 * PdfFormField subclass. Both indexers look up the raw node and hand it to CreateFormField, which
 * picks the wrapper class from the node's runtime type. Any exception during a lookup or wrapper
 * construction turns into a null result. A new wrapper is created on every access, so two reads of
 * the same index give distinct objects over the same node.
 */
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// A helper class that represents a collection of PdfFormField objects
    /// </summary>
    public class PdfFormFieldsCollection
    {
        #region members

        /// <summary>
        /// Internal Pdf Document
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private global::PdfDocument3 internalPdfDocument;

        /// <summary>
        /// Internal form fields collection
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private global::FormFieldCollection internalFormFields;

        #endregion

        /// <summary>
        /// Default constructor
        /// </summary>
        public PdfFormFieldsCollection()
        {
            // Starts with an empty field collection and no document, so any wrapper produced from
            // it receives a null document.
            this.internalFormFields = new global::FormFieldCollection();
        }

        /// <summary>
        /// Constructor for PdfDocument implementation
        /// </summary>
        /// <param name="pdfDocument"></param>
        /// <param name="formFields"></param>
        internal PdfFormFieldsCollection(global::PdfDocument3 pdfDocument, global::FormFieldCollection formFields)
        {
            this.internalPdfDocument = pdfDocument;
            this.internalFormFields = formFields;
        }

        /// <summary>
        /// Get the PDF form fields count
        /// </summary>
        public int Count
        {
            get
            {
                // Null only arises when the internal constructor was given a null collection; the
                // public constructor always creates one.
                if (internalFormFields == null)
                    return 0;
                return internalFormFields.GetCount();
            }
        }

        /// <summary>
        /// Get an PDF form field by index
        /// </summary>
        /// <param name="index"></param>
        /// <returns></returns>
        public virtual PdfFormField this[int index]
        {
            get
            {
                // Any exception, from the index lookup or from building the wrapper, is swallowed
                // and reported as null.
                try
                {
                    var obj = internalFormFields[index] as global::DocumentNode2;
                    return CreateFormField(obj);
                }
                catch { return null; }
            }
        }

        /// <summary>
        /// Get an PDF form field by name
        /// </summary>
        /// <param name="name"></param>
        /// <returns></returns>
        public virtual PdfFormField this[string name]
        {
            get
            {
                try
                {
                    // If the name lookup gives nothing or a node that is not a DocumentNode2, obj
                    // is null and CreateFormField returns null.
                    var obj = internalFormFields.GetFieldByName(name) as global::DocumentNode2;
                    return CreateFormField(obj);
                }
                catch { return null; }
            }
        }

        private PdfFormField CreateFormField(global::DocumentNode2 obj)
        {
            PdfFormField result = null;

            if (obj == null)
                return null;

            var obj2 = obj as global::DocumentNode2;
            // Checks run in order and the first match wins, so a node matching several types gets
            // the earliest wrapper. The mapping: TextFieldWidget becomes a text box, ListBinding a
            // check box, ContainerItem a list box, ContainerElement a combo box and ChoiceField a
            // radio button list. Anything else becomes a plain PdfFormField.
            if ((object)obj is global::TextFieldWidget)
                result = new PdfFormFieldTextBox(this.internalPdfDocument, obj2);
            else if ((object)obj is global::ListBinding)
                result = new PdfFormFieldCheckBox(this.internalPdfDocument, obj2);
            else if ((object)obj is global::ContainerItem)
                result = new PdfFormFieldListBox(this.internalPdfDocument, obj2);
            else if ((object)obj is global::ContainerElement)
                result = new PdfFormFieldComboBox(this.internalPdfDocument, obj2);
            else if ((object)obj is global::ChoiceField)
                result = new PdfFormFieldRadioButtonList(this.internalPdfDocument, obj2);
            else
                result = new PdfFormField(this.internalPdfDocument, obj2);

            return result;
        }
    }
}
