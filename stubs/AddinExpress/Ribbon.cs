// Stand-in for Add-in Express's ribbon controls (AddinExpress.MSO.ADXRibbon*): the tabs, groups,
// menus, buttons and drop-downs that an add-in module lays out in its designer. The host lists them
// and raises a button's OnClick or a drop-down's OnAction as the user's click would.
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace AddinExpress.MSO
{
    /// <summary>Which windows show a control; the explorer's ribbon is the one flag named here,
    /// every other value stands for the item windows (inspectors).</summary>
    [System.Flags]
    public enum ADXRibbons { msrOutlookExplorer = 16777216 }

    public enum ADXRibbonXControlSize { adxRibbonXControlSizeRegular = 0, adxRibbonXControlSizeLarge = 1 }
    public enum ADXRibbonXItemSize { adxRibbonXItemSizeNormal = 0, adxRibbonXItemSizeLarge = 1 }

    /// <summary>What a callback is told of the control the user acted on.</summary>
    public interface IRibbonControl
    {
        /// <summary>The window (explorer or inspector) or, in a folder's context menu, the folder.</summary>
        object Context { get; }
        string Id { get; }
    }

    public delegate void ADXRibbonOnAction_EventHandler(object sender, IRibbonControl control, bool pressed);
    public delegate void ADXRibbonDropDownOnAction_EventHandler(object sender, IRibbonControl control, string selectedId, int selectedIndex);

    public class ADXRibbonControls : Collection<ADXRibbonControl>
    {
        private readonly ADXRibbonControl owner;
        internal ADXRibbonControls(ADXRibbonControl owner) { this.owner = owner; }

        protected override void InsertItem(int index, ADXRibbonControl item)
        {
            item.Parent = owner;
            base.InsertItem(index, item);
        }
    }

    public class ADXRibbonControl : Component
    {
        protected ADXRibbonControl(IContainer container)
        {
            container?.Add(this);
            Controls = new ADXRibbonControls(this);
        }

        internal ADXRibbonControl Parent;

        public string Caption { get; set; }
        public string Id { get; set; }
        public string IdMso { get; set; }
        public string InsertBeforeIdMso { get; set; }
        public int Image { get; set; } = -1;
        public ImageList ImageList { get; set; }
        public string ImageMso { get; set; }
        public Color ImageTransparentColor { get; set; }
        public string ScreenTip { get; set; }
        public string SuperTip { get; set; }
        public ADXRibbonXControlSize Size { get; set; }
        public ADXRibbonXItemSize ItemSize { get; set; }
        public bool Visible { get; set; } = true;
        public ADXRibbons Ribbons { get; set; }
        public ADXRibbonControls Controls { get; }

        /// <summary>Office asks the control's state again; this host reads it at each use.</summary>
        public void Invalidate() { }
    }

    public class ADXRibbonTab : ADXRibbonControl
    {
        public ADXRibbonTab(IContainer container) : base(container) { }

        /// <summary>The contextual tab set that shows the tab, "" for the main ribbon.</summary>
        public string Context { get; set; }
    }

    public class ADXRibbonGroup : ADXRibbonControl
    {
        public ADXRibbonGroup(IContainer container) : base(container) { }
    }

    public class ADXRibbonContextMenu : ADXRibbonControl
    {
        public ADXRibbonContextMenu(IContainer container) : base(container) { }

        /// <summary>The Outlook context menus the controls are added to.</summary>
        public List<string> ContextMenuNames { get; } = new List<string>();
    }

    public class ADXRibbonMenu : ADXRibbonControl
    {
        public ADXRibbonMenu(IContainer container) : base(container) { }
    }

    public class ADXRibbonMenuSeparator : ADXRibbonControl
    {
        public ADXRibbonMenuSeparator(IContainer container) : base(container) { }
    }

    public class ADXRibbonSeparator : ADXRibbonControl
    {
        public ADXRibbonSeparator(IContainer container) : base(container) { }
    }

    public class ADXRibbonButton : ADXRibbonControl
    {
        public ADXRibbonButton(IContainer container) : base(container) { }

        public event ADXRibbonOnAction_EventHandler OnClick;

        internal bool HasClickHandler => OnClick != null;
        internal void RaiseClick(IRibbonControl control) => OnClick?.Invoke(this, control, false);
    }

    /// <summary>A button with a menu of more buttons beside it.</summary>
    public class ADXRibbonSplitButton : ADXRibbonButton
    {
        public ADXRibbonSplitButton(IContainer container) : base(container) { }
    }

    public class ADXRibbonDropDown : ADXRibbonControl
    {
        public ADXRibbonDropDown(IContainer container) : base(container) { }

        public List<ADXRibbonItem> Items { get; } = new List<ADXRibbonItem>();
        public int SelectedItemIndex { get; set; }
        public string SizeString { get; set; }

        public event ADXRibbonDropDownOnAction_EventHandler OnAction;

        internal void RaiseAction(IRibbonControl control, int index)
        {
            SelectedItemIndex = index;
            OnAction?.Invoke(this, control, Items[index].Id, index);
        }
    }

    /// <summary>An entry of a drop-down.</summary>
    public class ADXRibbonItem : Component
    {
        public ADXRibbonItem(IContainer container) { container?.Add(this); }

        public string Caption { get; set; }
        public string Id { get; set; }
    }
}
