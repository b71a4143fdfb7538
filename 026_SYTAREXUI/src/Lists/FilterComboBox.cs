/*
 * Keeps a plain string list and shows it through a FilteredList drop-down. The drop-down is
 * created on the first opening, sized to the combo's width and 400 px high, and reloaded with
 * LoadData every time it opens.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using System.Drawing.Drawing2D;
using SYTAREX.UI.Extensions;

namespace SYTAREX.UI.Lists
{ 
    internal class ComboBoxItem
    {
    }

    public class FilterComboBox : CustomComboBox
    {
        private FilteredList _dropDown;
        private bool _dropDownInitialized = false;
        private List<string> _items = new List<string>();

        #region Properties

        public List<string> Items
        {
            get { return _items; }
            set { _items = value; }
        }

        #endregion
        
        #region Constructors
        public FilterComboBox()
        {

        }         

        #endregion

        #region Overrides

        /// <summary>
        /// DropDownControl is assigned only on the first opening; later openings reuse the same
        /// FilteredList.
        /// </summary>
        protected override void OnBeforeShowDropDown()
        {
            base.OnBeforeShowDropDown();
        
            if (!_dropDownInitialized)
            {
                _dropDown = new FilteredList(this);
                _dropDown.list.Font = this.Font;
                
                _dropDown.Size = new Size(this.Width, 400);
                DropDownControl = _dropDown;

                _dropDownInitialized = true;
            }

            _dropDown.LoadData();
        }

        public void AddItem(string Text)
        {
            this.Items.Add(Text);
        }

        /// <summary>
        /// Empties the items and the text; an existing drop-down keeps its last loaded data until
        /// the next opening calls LoadData.
        /// </summary>
        public void Clear()
        {
            _items.Clear();
            this.Text = string.Empty;
        }
        #endregion
    }
}
