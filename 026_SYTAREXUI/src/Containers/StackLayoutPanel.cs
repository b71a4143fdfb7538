using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.Collections;
using System.Drawing.Design;

using SYTAREX.UI.Extensions;

using TypeConverter = System.ComponentModel.TypeConverter;

namespace SYTAREX.UI.Containers
{
    /// <summary>
    /// Provides a container layout control that uses a custom Layout Manager to handle laying out a form.
    /// </summary>
    [ProvideProperty("AutoLayout", typeof(Component))]
    [Designer(typeof(StackLayoutPanelDesigner))]
    public class StackLayoutPanel : FlowLayoutPanel, IExtenderProvider, IStackedLayout
    {
        #region Fields

        private StackLayoutEngine _layoutEngine;
        /// <summary>
        /// Maps each component to its AutoLayout flag. A component with no entry counts as laid
        /// out.
        /// </summary>
        private Hashtable _components = new Hashtable();

        #endregion

        #region Constructors

        public StackLayoutPanel()
        {
            this.SetStyle(ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);

            InitializeComponent();
            // Fixed to TopDown and hidden from the property grid, because the stack engine does
            // the positioning.
            FlowDirection = FlowDirection.TopDown;
        }

        #region Methods - Component Designer generated code

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Adjusts the height of the panel to be the same distance between the lowest control Y and
        /// the bottom of the panel.
        /// </summary>
        public void AutoSizeHeightToFitContents(bool doLayout = false)
        {
            // Perform a layout first in case some controls haven't been laid out yet
            if(doLayout)
                this.PerformLayout();

            // Find the lowest control on the panel.
            int lowestControl = 0;

            // On an empty panel, or one with only hidden controls, this stays 0. The panel then
            // shrinks to its border plus Padding.Bottom.
            foreach (Control c in Controls)
            {
                if (c.Visible && c.Dock != DockStyle.Bottom && c.Bottom > lowestControl)
                    lowestControl = c.Bottom;
            }

            // Factor in bottom-docked controls at the bottom of the form as well, this stops things
            // jumping about on form activate if the form has a bottom aligned toolbar
            foreach (Control c in Controls)
            {
                if (c.Dock == DockStyle.Bottom && c.Visible)
                {
                    // Each visible bottom-docked control adds its height, its own vertical padding
                    // and the panel's bottom padding.
                    lowestControl += c.Height + c.Padding.Top + c.Padding.Bottom + Padding.Bottom;
                }
            }

            // Resize the form so that its height is exactly the same as all the positioned controls
            Height = Height - ClientSize.Height + lowestControl + Padding.Bottom;
        }

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }

        #endregion

        #endregion    

        #region Properties


        /// <summary>
        /// Retrieves the layout engine of this control
        /// </summary>
        public override LayoutEngine LayoutEngine
        {
            get
            {
                // Created once on first access and reused for every layout pass.
                if (_layoutEngine == null)
                {
                    _layoutEngine = new StackLayoutEngine();
                }
                return _layoutEngine;
            }
        }


        [
        Browsable(false)
        ]
        public new FlowDirection FlowDirection
        {
            get { return base.FlowDirection; }
            set { base.FlowDirection = value; }
        }

        #endregion

        #region Methods

        #region Methods - ExtenderProvider implementation
        /// <summary>
        /// Gets whether or not the control is laid out.
        /// </summary>

        [
        DefaultValue(true),
        Editor("System.ComponentModel.Design.BinaryEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", "System.Drawing.Design.UITypeEditor, System.Drawing, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a"),
        ]
        public virtual bool GetAutoLayout(Component control)
        {
            // Unregistered components report true, which matches DefaultValue(true).
            return !_components.Contains(control) || (bool)_components[control];
        }

        /// <summary>
        /// Sets whether or not the control is laid out.
        /// </summary>
        [
        Editor("System.ComponentModel.Design.BinaryEditor, System.Design, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", "System.Drawing.Design.UITypeEditor, System.Drawing, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")
        ]
        public virtual void SetAutoLayout(Component control, bool value)
        {
            if (control == null)
            {
                throw new ArgumentNullException("control");
            }
            // Entries are only added or overwritten, never removed, so setting true leaves an
            // entry in place.
            if (!_components.ContainsKey(control))
            {
                _components.Add(control, value);
            }
            else
            {
                _components[control] = value;
            }
        }
        #endregion
    
        #endregion

        #region IStackedLayout Members

        /// <summary>
        /// The engine asks this for every control. False excludes the control from all layout
        /// passes, including the top-docked pass.
        /// </summary>
        public bool DoAutoLayout(Control c)
        {
            return GetAutoLayout(c);
        }

        #endregion
    }
}
