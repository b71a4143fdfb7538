/*
 * Supplies design-time behaviour for two panel types. Each designer builds a one-item verb list in
 * its constructor and returns it from Verbs, so the designer shows an "Auto Size Height To Fit"
 * command that resizes the selected panel and repaints it. The column designer also forwards its
 * adornment painting to ColumnLayoutPanel, so column guides are drawn over the panel after it
 * paints.
 */
using System;
using System.Windows.Forms;
using SYTAREX.UI.Extensions;
namespace SYTAREX.UI.Containers
{
    public class ParameterPanelDesigner : System.Windows.Forms.Design.ParentControlDesigner
    {
        public ParameterPanelDesigner()
        {
            this._designerVerbs.Add(new System.ComponentModel.Design.DesignerVerb("Auto Size Height To Fit", new EventHandler(AutoSizeHeight)));
        }

        private void AutoSizeHeight(object sender, EventArgs e)
        {
            // The type check makes the verb do nothing when this designer is attached to any other
            // control type.
            if (this.Control is ParameterPanel)
            {
                ParameterPanel panel = this.Control as ParameterPanel;
                panel.AutoSizeHeightToFitContents();
                panel.Refresh();
            }
        }

        protected override void OnDragDrop(DragEventArgs de)
        {
            base.OnDragDrop(de);
        }

        /// <summary>
        /// The empty override means the base designer's hover handling never runs for this panel.
        /// </summary>
        protected override void OnMouseHover()
        {

        }

        private System.ComponentModel.Design.DesignerVerbCollection _designerVerbs = new System.ComponentModel.Design.DesignerVerbCollection();
        public override System.ComponentModel.Design.DesignerVerbCollection Verbs
        {
            get
            {
                return this._designerVerbs;
            }
        }
    }

    public class ColumnLayoutPanelDesigner : System.Windows.Forms.Design.ParentControlDesigner
    {
        public ColumnLayoutPanelDesigner()
        {
            this._designerVerbs.Add(new System.ComponentModel.Design.DesignerVerb("Auto Size Height To Fit", new EventHandler(AutoSizeHeight)));
        }

        void AutoSizeHeight(object sender, EventArgs e)
        {
            if (this.Control is ColumnLayoutPanel)
            {
                ColumnLayoutPanel panel = this.Control as ColumnLayoutPanel;
                // Called without arguments, so doLayout is false: the height is measured from the
                // children's current positions without running layout first.
                panel.AutoSizeHeightToFitContents();
                panel.Refresh();
            }
        }

        protected override void OnPaintAdornments(PaintEventArgs e)
        {
            // This event occurs after the control is painted.
            base.OnPaintAdornments(e);
            // Forwards to the panel's internal OnPaintAdornments, which draws dashed guides at
            // each gap between columns.
            if (this.Control is ColumnLayoutPanel)
            {
                (this.Control as ColumnLayoutPanel).OnPaintAdornments(e);
            }
        }

        private System.ComponentModel.Design.DesignerVerbCollection _designerVerbs = new System.ComponentModel.Design.DesignerVerbCollection();
        public override System.ComponentModel.Design.DesignerVerbCollection Verbs
        {
            get
            {
                return this._designerVerbs;
            }
        }
    }
}
