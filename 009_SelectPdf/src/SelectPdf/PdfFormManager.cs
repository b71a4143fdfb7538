/*
 * Gives form-level access to the document held by the PdfManager base class: a lazily built field
 * collection and two flags on the document's form object. Fields is built on its first successful
 * read and cached. If the document, its form or its field list is missing, it returns null without
 * caching, so a later read can still succeed. ReadOnly and Flatten read and write form flags
 * directly and assume a document with a form is present.
 */
using System.Diagnostics;

namespace SelectPdf
{
    /// <summary>
    /// The class that provides a feature used to manage an existing PDF document's forms
    /// </summary>
	public class PdfFormManager : PdfManager
	{
		/// <summary>
        /// Default constructor
		/// </summary>
		public PdfFormManager()
		{
            internalManagerType = 2;
        }

        #region Internal members

        /// <summary>
        /// Internal PDF form fields collection
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private PdfFormFieldsCollection internalFields;
        
        #endregion

        /// <summary>
        /// Get the PDF document's form fields collection
        /// </summary>
        public PdfFormFieldsCollection Fields
        {
            get
            {
                if (this.internalFields == null)
                {
                    // Returns without caching, so reading Fields after a document is loaded still
                    // builds the collection.
                    if (internalDoc == null || internalDoc.GetAcroForm() == null || internalDoc.GetAcroForm().GetFields() == null)
                        return null;

                    this.internalFields = new PdfFormFieldsCollection(internalDoc, internalDoc.GetAcroForm().GetFields());

                    // hasTextFields becomes true if any field is a TextFieldWidget, and
                    // onlyTextFields turns false only when a ContainerItem is found; other types
                    // change neither. For example, fields of types TextFieldWidget and ListBinding
                    // lead to Initialize(true), while any ContainerItem skips the call.
                    bool hasTextFields = false;
                    bool onlyTextFields = true;

                    for (int i = 0; i < internalDoc.GetAcroForm().GetFields().GetCount(); i++)
                    {
                        var objField = internalDoc.GetAcroForm().GetFields()[i];
                        if ((object)objField is global::TextFieldWidget)
                            hasTextFields = true;
                        else if ((object)objField is global::ContainerItem)
                            onlyTextFields = false;
                    }
                    // Runs only on the read that first builds the collection, because later reads
                    // return the cached instance.
                    if (onlyTextFields)
                        internalDoc.GetAcroForm().Initialize(hasTextFields);
                }
                return this.internalFields;
            }
        }

        /// <summary>
        /// Gets and set a bool value that indicates if the form is read only or not
        /// </summary>
        public bool ReadOnly
        {
            // Neither accessor checks internalDoc or its form for null, so both throw when no
            // document is loaded, whereas Fields returns null in that case.
            get { return this.internalDoc.GetAcroForm().IsLoaded(); }
            set { this.internalDoc.GetAcroForm().SetIsLoaded(value); }
        }

        /// <summary>
        /// Gets and set a bool value that indicates if the form should be flattened or not
        /// </summary>
        public bool Flatten
        {
            // Same direct pass-through as ReadOnly, on a different flag of the form object, and
            // with the same lack of null checks.
            get { return this.internalDoc.GetAcroForm().GetIsDirty(); }
            set { this.internalDoc.GetAcroForm().SetIsDirty(value); }
        }
	}
}
