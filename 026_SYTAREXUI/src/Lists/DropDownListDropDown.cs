/*
 * Popup content for a DropDownList: a filter text box above a tree listing the parent's items,
 * with buttons to clear the filter or the selection. Typing in the filter rebuilds the list
 * through RefreshList. Clicking a node or the clear button sends the chosen text (empty for clear)
 * to the parent's SelectItem and closes the popup.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using SYTAREX.Extensions;
using SYTAREX.UI.Popups;
using SYTAREX.UI.Buttons;
using SYTAREX.UI.Tree;

namespace SYTAREX.UI.Lists {
    internal class DropDownListDropDown : PopupContentUserControl {
        private ToolButton btnFilterRows;
        private ToolButton cmdClear;
        private IContainer components;
        private GraphiteTree list;
        private DropDownList _parent;
        private Panel panel1;
        private TextBox txtFilterRows;

        internal DropDownListDropDown(DropDownList parent) {
            _parent = parent;
            this.InitializeComponent();
            // Runs after InitializeComponent so it overrides the designer setup and nodes get no
            // image list.
            this.list.ImageList = null;
        }

        private void btnFilterRows_Click(object sender, EventArgs e) {
            // Clearing the text raises TextChanged, which calls RefreshList, so every item shows
            // again.
            txtFilterRows.Text = string.Empty;
        }

        private void cmdClear_Click(object sender, EventArgs e) {
            _parent.SelectItem(string.Empty);
            this.ClosePopup();
        }

        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DropDownListDropDown));
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnFilterRows = new SYTAREX.UI.Buttons.ToolButton();
            this.txtFilterRows = new System.Windows.Forms.TextBox();
            this.list = new SYTAREX.UI.Tree.GraphiteTree();
            this.cmdClear = new SYTAREX.UI.Buttons.ToolButton();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnFilterRows);
            this.panel1.Controls.Add(this.txtFilterRows);
            this.panel1.Controls.Add(this.cmdClear);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(3, 3);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(283, 24);
            this.panel1.TabIndex = 6;
            // 
            // btnFilterRows
            // 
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
            this.btnFilterRows.Image = global::SYTAREX.UI.Properties.Resources.FilterClear;
            this.btnFilterRows.Location = new System.Drawing.Point(235, 0);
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
            // 
            // txtFilterRows
            // 
            this.txtFilterRows.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtFilterRows.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtFilterRows.Location = new System.Drawing.Point(0, 0);
            this.txtFilterRows.Margin = new System.Windows.Forms.Padding(0);
            this.txtFilterRows.Name = "txtFilterRows";
            this.txtFilterRows.Size = new System.Drawing.Size(259, 22);
            this.txtFilterRows.TabIndex = 0;
            this.txtFilterRows.TextChanged += new System.EventHandler(this.txtFilterRows_TextChanged);
            // 
            // list
            // 
            this.list.AutoDragDrop = false;
            this.list.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.list.Dock = System.Windows.Forms.DockStyle.Fill;
            this.list.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawAll;
            this.list.Font = new System.Drawing.Font("Tahoma", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.list.FullRowSelect = true;
            this.list.GlyphChecked = ((System.Drawing.Bitmap)(resources.GetObject("list.GlyphChecked")));
            this.list.GlyphUnChecked = ((System.Drawing.Bitmap)(resources.GetObject("list.GlyphUnChecked")));
            this.list.HilightBackground = System.Drawing.Color.RoyalBlue;
            this.list.HilightText = System.Drawing.Color.White;
            this.list.HotTracking = true;
            this.list.ImageIndex = 0;
            this.list.Location = new System.Drawing.Point(3, 27);
            this.list.Name = "list";
            this.list.SelectedImageIndex = 0;
            this.list.Selecting = false;
            this.list.ShowLines = false;
            this.list.ShowPlusMinus = false;
            this.list.ShowRootLines = false;
            this.list.Size = new System.Drawing.Size(283, 449);
            this.list.TabIndex = 7;
            this.list.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.lstViews_NodeMouseClick);
            // 
            // cmdClear
            // 
            this.cmdClear.BackgroundStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonBackground.Normal;
            this.cmdClear.ButtonStyle = SYTAREX.UI.Buttons.ToolButton.ToolButtonStyle.RowFull;
            this.cmdClear.ButtonType = SYTAREX.UI.Buttons.ToolButton.ToolButtonType.Normal;
            this.cmdClear.Checked = false;
            this.cmdClear.CustomDraw = null;
            this.cmdClear.DialogResult = System.Windows.Forms.DialogResult.None;
            this.cmdClear.Dock = System.Windows.Forms.DockStyle.Right;
            this.cmdClear.DropArrowBehaviour = SYTAREX.UI.Buttons.ToolButton.ToolButtonDropStyle.Always;
            this.cmdClear.DropDownControl = null;
            this.cmdClear.DropDownMenu = null;
            this.cmdClear.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.cmdClear.Image = global::SYTAREX.UI.Properties.Resources.EditDelete;
            this.cmdClear.Location = new System.Drawing.Point(259, 0);
            this.cmdClear.Margin = new System.Windows.Forms.Padding(2);
            this.cmdClear.MaximumSize = new System.Drawing.Size(200, 22);
            this.cmdClear.MinimumSize = new System.Drawing.Size(24, 22);
            this.cmdClear.Name = "cmdClear";
            this.cmdClear.ShowArrow = false;
            this.cmdClear.ShowDisabledBackground = true;
            this.cmdClear.Size = new System.Drawing.Size(24, 22);
            this.cmdClear.TabIndex = 2;
            this.cmdClear.TextAlignment = SYTAREX.UI.Buttons.ToolButton.TextAlignments.Left;
            this.cmdClear.Click += new System.EventHandler(this.cmdClear_Click);
            // 
            // DropDownListDropDown
            // 
            this.BackColor = System.Drawing.Color.White;
            this.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.Controls.Add(this.list);
            this.Controls.Add(this.panel1);
            this.Name = "DropDownListDropDown";
            this.Padding = new System.Windows.Forms.Padding(3);
            this.Size = new System.Drawing.Size(289, 479);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);

        }

        private void lstViews_NodeMouseClick(object sender, TreeNodeMouseClickEventArgs e) {
            _parent.SelectItem(e.Node.Text);
            this.ClosePopup();
        }

        private void txtFilterRows_TextChanged(object sender, EventArgs e) {
            RefreshList();
        }

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        internal void RefreshList() {
            list.SuspendLayout();
            list.Clear();
            // Cleared so no stale selection survives the rebuild; SelectItem can mark the current
            // item afterwards.
            list.SelectedNode = null;
            foreach (string item in _parent.Items) {
                // An empty filter keeps every item.
                if (string.IsNullOrEmpty(txtFilterRows.Text) || StringExtensions.Contains(item, txtFilterRows.Text, true)) {
                    list.Nodes.Add(item).ImageKey = string.Empty;
                }
            }
            list.ResumeLayout();
        }

        public void FocusFilter() {
            txtFilterRows.Focus();
        }

        public void SelectItem(string item) {
            foreach (TreeNode node in list.Nodes) {
                // The text match ignores case and the first match wins; with no match the
                // selection stays null.
                if (string.Compare(node.Text, item, true) == 0) {
                    list.SelectedNode = node;
                    return;
                }
            }
        }
    }
}
