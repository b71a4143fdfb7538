/*
 * Shows a filter text box above a tree list and lists only the stored strings that contain the
 * typed text. LoadData takes the owning FilterComboBox's items and text, clears the filter and
 * rebuilds the list. Each text change rebuilds it again. Clicking a node writes its text back to
 * the combo box and hides the drop-down.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using SYTAREX.Extensions;
using SYTAREX.UI.Buttons;
using SYTAREX.UI.Properties;

namespace SYTAREX.UI.Lists
{
    public class FilteredList : UserControl
    {
        private FilterComboBox _parent;
        private ToolButton btnFilterRows;
        private IContainer components;
        private Panel filterPanel;
        private TextBox txtFilterRows;
        internal Tree.GraphiteTree list;
        private string _selectedItem = string.Empty;
        internal List<string> _items = new List<string>();

        public FilteredList()
        {
            InitializeComponent();
        }

        public FilteredList(FilterComboBox filterComboBox)
        {
            _parent = filterComboBox;
            InitializeComponent();
        }

        private void btnFilterRows_Click(object sender, EventArgs e)
        {
            // Emptying the text raises TextChanged, which rebuilds the list with every item.
            txtFilterRows.Text = string.Empty;
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FilteredList));
            this.filterPanel = new System.Windows.Forms.Panel();
            this.btnFilterRows = new SYTAREX.UI.Buttons.ToolButton();
            this.txtFilterRows = new System.Windows.Forms.TextBox();
            this.list = new SYTAREX.UI.Tree.GraphiteTree();
            this.filterPanel.SuspendLayout();
            this.SuspendLayout();
            this.filterPanel.Controls.Add(this.btnFilterRows);
            this.filterPanel.Controls.Add(this.txtFilterRows);
            this.filterPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.filterPanel.Location = new System.Drawing.Point(0, 0);
            this.filterPanel.Name = "filterPanel";
            this.filterPanel.Size = new System.Drawing.Size(346, 24);
            this.filterPanel.TabIndex = 6;
            this.btnFilterRows.BackgroundStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonBackground.Normal;
            this.btnFilterRows.ButtonStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonStyle.RowFull;
            this.btnFilterRows.ButtonType = SYTAREX.UI.Buttons.ToolButton.ToolButtonType.Normal;
            this.btnFilterRows.Checked = false;
            this.btnFilterRows.CustomDraw = null;
            this.btnFilterRows.DialogResult = System.Windows.Forms.DialogResult.None;
            this.btnFilterRows.Dock = System.Windows.Forms.DockStyle.Right;
            this.btnFilterRows.DropArrowBehaviour = SYTAREX.UI.Buttons.ToolButton.ToolButtonDropStyle.Always;
            this.btnFilterRows.DropDownControl = null;
            this.btnFilterRows.DropDownMenu = null;
            this.btnFilterRows.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.btnFilterRows.Image = SYTAREX.UI.Properties.Resources.FilterClear;
            this.btnFilterRows.Location = new System.Drawing.Point(322, 0);
            this.btnFilterRows.Margin = new System.Windows.Forms.Padding(2);
            this.btnFilterRows.MaximumSize = new System.Drawing.Size(200, 22);
            this.btnFilterRows.MinimumSize = new System.Drawing.Size(24, 22);
            this.btnFilterRows.Name = "btnFilterRows";
            this.btnFilterRows.ShowArrow = false;
            this.btnFilterRows.ShowDisabledBackground = true;
            this.btnFilterRows.Size = new System.Drawing.Size(24, 22);
            this.btnFilterRows.TabIndex = 1;
            this.btnFilterRows.TextAlignment = SYTAREX.UI.Buttons.ToolButton.TextAlignments.Left;
            this.btnFilterRows.Click += new System.EventHandler(this.btnFilterRows_Click);
            this.txtFilterRows.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtFilterRows.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtFilterRows.Location = new System.Drawing.Point(0, 0);
            this.txtFilterRows.Margin = new System.Windows.Forms.Padding(0);
            this.txtFilterRows.Name = "txtFilterRows";
            this.txtFilterRows.Size = new System.Drawing.Size(346, 29);
            this.txtFilterRows.TabIndex = 0;
            this.txtFilterRows.TextChanged += new System.EventHandler(this.txtFilterRows_TextChanged);
            this.list.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.list.Dock = System.Windows.Forms.DockStyle.Fill;
            this.list.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll;
            this.list.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.list.FullRowSelect = true;
            this.list.GlyphChecked = ((System.Drawing.Bitmap)(resources.GetObject("list.GlyphChecked")));
            this.list.GlyphUnChecked = ((System.Drawing.Bitmap)(resources.GetObject("list.GlyphUnChecked")));
            this.list.HideSelection = false;
            this.list.HilightBackground = System.Drawing.Color.RoyalBlue;
            this.list.HilightText = System.Drawing.Color.White;
            this.list.ImageIndex = 0;
            this.list.Location = new System.Drawing.Point(0, 24);
            this.list.Name = "list";
            this.list.SelectedImageIndex = 0;
            this.list.Selecting = false;
            this.list.ShowLines = false;
            this.list.ShowPlusMinus = false;
            this.list.ShowRootLines = false;
            this.list.Size = new System.Drawing.Size(346, 495);
            this.list.TabIndex = 8;
            this.list.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.list_NodeMouseClick);
            this.Controls.Add(this.list);
            this.Controls.Add(this.filterPanel);
            this.Name = "FilteredList";
            this.Size = new System.Drawing.Size(346, 519);
            this.filterPanel.ResumeLayout(false);
            this.filterPanel.PerformLayout();
            this.ResumeLayout(false);
        }

        private void list_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            // The parameterless constructor leaves no owner, so clicks then do nothing.
            if (_parent == null)
            {
                return;
            }

            _parent.Text = e.Node.Text;
            _parent.HideDropDown();
        }

        private void RefreshList()
        {
            list.ImageList = null;
            list.Clear();
            list.SelectedNode = null;

            foreach (string item in _items)
            {
                // An empty filter lets every item through.
                if (string.IsNullOrEmpty(txtFilterRows.Text) || item.Contains(txtFilterRows.Text, true))
                {
                    TreeNode result = list.Nodes.Add(item);

                    // Case-insensitive match, so a node "apple" is selected when the combo text is
                    // "Apple".
                    if (string.Compare(result.Text, _selectedItem, true) == 0)
                    {
                        list.SelectedNode = result;
                    }
                }
            }
        }

        private void txtFilterRows_TextChanged(object sender, EventArgs e)
        {
            RefreshList();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        internal void LoadData()
        {
            list.Clear();
            // LoadData requires an owner. This Clear may already refresh with the old items.
            txtFilterRows.Clear();

            // The owner's list object itself is shared, not copied.
            _items = _parent.Items;
            _selectedItem = _parent.Text;

            RefreshList();
        }

        public void FocusFilter()
        {
            txtFilterRows.Focus();
        }
    }
}
