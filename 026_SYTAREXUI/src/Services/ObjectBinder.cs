/*
 * Binds components on a form to named properties of one data object. As an extender provider, it
 * gives each Control or ToolStripItem a "Property" string, kept in a map from component to
 * binding. Select stores the data object and fills the bound controls from it. Update, or a change
 * notification from a component that raises one, copies control values back into the object. A
 * single name goes through typed per-control getters and setters. A comma-separated list copies
 * same-named members through Munger. Failures while filling controls are held until every control
 * has been tried.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using SYTAREX.Extensions;
using SYTAREX.UI.Extensions;
using System.Runtime.CompilerServices;
using SYTAREX.Services;

namespace SYTAREX.UI.Services
{

    /// <summary>
    /// ProvideProperty pairs with GetProperty/SetProperty below, so the designer shows a "Property"
    /// entry on each component that CanExtend accepts.
    /// </summary>
    [ToolboxBitmap(@"P:\SYTAREX\Library\UI\Services\sytarexObjectBinder.toolbox.png")]
    [ProvideProperty("Property", typeof(System.ComponentModel.Component))]
    public class ObjectBinder : System.ComponentModel.Component, System.ComponentModel.IExtenderProvider
    {
        [Flags]
        public enum DiagOption
        {
            None = 0,
            ChangedEvents = 1,
        }

        /// <summary>
        /// Holds one entry per bound component, with its binding string as the value. SetProperty
        /// removes the entry when the name is empty, so stored names are never empty.
        /// </summary>
        private readonly Dictionary<Component, ObjectFieldInfo> _controls;

        /// <summary>
        /// Only controls and tool strip items get the extra property; every other component is
        /// refused.
        /// </summary>
        public bool CanExtend(object extendee)
        {
            if (extendee is Control)
                return true;

            if (extendee is ToolStripItem)
                return true;

            return false;
        }
        /// <summary>
        /// The empty default keeps unbound components out of designer serialization. A null or
        /// unregistered component yields an empty name.
        /// </summary>
        [DefaultValue("")]
        public virtual string GetProperty(Component control)
        {
            if (control == null)
                return string.Empty;

            string PropertyName = string.Empty;

            if (_controls.ContainsKey(control)) 
                PropertyName = _controls[control].PropertyName;

            return PropertyName;
        }
        /// <summary>
        /// An empty name unbinds the component. A new component is added and subscribed. A known
        /// one is only renamed, so its change handler is attached just once.
        /// </summary>
        public virtual void SetProperty(Component c, string propertyName)
        {
            if (c == null)
                throw new ArgumentNullException("c");

            if (string.IsNullOrEmpty(propertyName))
            {
                RemoveControl(c);
                return;
            }

            if (!_controls.ContainsKey(c))
                AddControl(c, propertyName);
            else
                _controls[c].PropertyName = propertyName;
        }

        /// <summary>
        /// Dictionary.Add throws on a duplicate key, so callers must check ContainsKey first, as
        /// SetProperty does.
        /// </summary>
        private void AddControl(Component c, string propertyName)
        {

            var fieldInfo = new ObjectFieldInfo(propertyName);
            _controls.Add(c, fieldInfo);

            /// Add a changed event handler?
            if (c is IObjectBinderChangeNotification)
                ((IObjectBinderChangeNotification)c).BoundPropertyChanged += OnBoundPropertyChanged;
        }
        /// <summary>
        /// Unsubscribes only components that were registered, mirroring the subscription made in
        /// AddControl.
        /// </summary>
        private void RemoveControl(Component c)
        {
            if (_controls.ContainsKey(c))
            {
                _controls.Remove(c);

                /// Attempt to remove changed event handler
                if (c is IObjectBinderChangeNotification)
                    ((IObjectBinderChangeNotification)c).BoundPropertyChanged -= OnBoundPropertyChanged;
            }
        }
        /// <summary>
        /// Runs when a bound component reports a change. Unregistered senders, and any change made
        /// before Select has set a data object, are ignored. Otherwise the component is copied into
        /// the object, and listeners are told only after that copy.
        /// </summary>
        private void OnBoundPropertyChanged(object sender)
        {
            var c = sender as Component;
            if (c != null)
            {
                if (_controls.ContainsKey(c))
                {
                    if (_dataObject != null)  //  Auto copy?
                    {
                        CopyControlToObject(c);
                        BoundPropertyChanged?.Invoke(this, sender as Component);
                    }
                }
            }
        }


        /// <summary>
        /// Raised after the data object has already received the new value, with the component that
        /// changed.
        /// </summary>
        public event BoundPropertyChangedHandler BoundPropertyChanged;
        public delegate void BoundPropertyChangedHandler(ObjectBinder sender, Component objectChanged);

        public DiagOption DiagOptions { get; set; }

        /// <summary>
        /// The object set by Select. Copy methods fall back to it when no explicit source or
        /// destination is passed.
        /// </summary>
        private Object _dataObject;
        public ObjectBinder()
        {
            _controls = new Dictionary<Component, ObjectFieldInfo>();
            InitializeComponent();
        }

        /// <summary>
        /// Adding itself to the container ties the binder's disposal to the container that owns it.
        /// </summary>
        public ObjectBinder(IContainer container)
        {
            _controls = new Dictionary<Component, ObjectFieldInfo>();

            container.Add(this);
            InitializeComponent();
        }

        /// <summary>
        /// Stores the object first, because CopyObjectToUI reads it. A null object is stored and no
        /// control is changed.
        /// </summary>
        public void Select(Object DataObject)
        {
            _dataObject = DataObject;

            CopyObjectToUI();
        }

        /// <summary>
        /// Writes every bound control back into the selected object; does nothing when no object
        /// has been selected.
        /// </summary>
        public void Update()
        {
            CopyUIToObject();
        }


        //  Local
        public void CopyObjectToUI(Object source = null)
        {
            // With no source and no selected object, the method returns without touching any
            // control.
            if (source == null)
                source = _dataObject;

            if (source == null)
                return;

            // Only the most recent failure survives, because each later failure replaces it;
            // successes keep the earlier one.
            System.Exception failure = null;
            foreach (KeyValuePair<Component, ObjectFieldInfo> pair in _controls)
            {
                string strProperty = pair.Value.PropertyName;
                // For "Text,Enabled", source.Text is written to the control's Text, then
                // source.Enabled to Enabled. This path bypasses ControlSetValue and its null
                // check.
                if (strProperty.Contains(","))
                {
                    string[] strProperties = strProperty.Split(",", StringSplitOptions.RemoveEmptyEntries);
                    foreach (string str in strProperties)
                    {
                        Munger.SetValue(pair.Key, str, Munger.GetValue(source, str));
                    }

                }
                else
                {
                    Object theValue = Munger.GetValue(source, pair.Value.PropertyName);
                    // A null value is skipped, so the control keeps whatever it showed before.
                    if (theValue != null)
                        failure = ControlSetValue(pair.Key, theValue) ?? failure;
                }

            }
            // Thrown only after every bound control has been tried.
            if (failure != null)
                throw failure;
        }
        public void CopyUIToObject(Object dest = null)
        {
            // Falls back to the selected object; with neither, nothing is copied.
            if (dest == null)
                dest = _dataObject;

            if (dest == null)
                return;

            foreach (KeyValuePair<Component, ObjectFieldInfo> pair in _controls)
            {
                // Each control is copied as on its own change: comma lists per property, single
                // names through SetPropertySafe.
                CopyControlToObject(pair.Key, dest);
            }
        }

        /// <summary>
        /// Unlike the Component overload, this one does nothing when dest is null instead of using
        /// the selected object. The other callers here pass a Component, so they resolve to the
        /// overload below.
        /// </summary>
        public void CopyControlToObject(object control, object dest = null)
        {
            var component = control as System.ComponentModel.Component;
            if (component != null && dest != null)
                CopyControlToObject(component, dest);
        }
        /// <summary>
        /// An explicit propertyName overrides the stored binding. Without one the stored binding is
        /// used, and an unbound control is skipped.
        /// </summary>
        public void CopyControlToObject(System.ComponentModel.Component control, object dest = null, string propertyName = "")
        {
            if (dest == null)
                dest = _dataObject;

            if (control == null || dest == null)
                return;

            if (String.IsNullOrEmpty(propertyName))
                propertyName = GetProperty(control);

            if (String.IsNullOrEmpty(propertyName))
                return;
            
            if (propertyName.Contains(","))
            {
                // Each listed name is read from the control and written to the same name on dest,
                // the reverse of CopyObjectToUI's list handling.
                string[] strProperties = propertyName.Split(",", StringSplitOptions.RemoveEmptyEntries);
                foreach (string str in strProperties)
                {
                    Munger.SetValue(dest, str,Munger.GetValue(control, str));
                }

            }
            else { 
                // Uses the typed value from ControlGetValue, in which empty text has become
                // DBNull.Value.
                Munger.SetPropertySafe(dest, propertyName, this.ControlGetValue(control));
            }
        }

        /// <summary>
        /// Fills only the given controls. The binding string is passed to Munger.GetValue whole,
        /// without the comma splitting used by CopyObjectToUI.
        /// </summary>
        public void CopyObjectToControl(Object source, params System.Windows.Forms.Control[] controls)
        {
            if (source == null)
                source = _dataObject;

            if (source == null)
                return;

            System.Exception failure = null;
            foreach (Component theControl in controls)
            {
                string strProperty = GetProperty(theControl);
                // Controls without a binding are skipped.
                if (string.IsNullOrEmpty(strProperty))
                    continue;

                Object theValue = Munger.GetValue(source, strProperty);
                if (theValue != null)
                    failure = ControlSetValue(theControl, theValue) ?? failure;
            }

            if (failure != null)
                throw failure;
        }

        /// <summary>
        /// The checks run from specific to general: a custom IObjectBinderColumn wins first, and
        /// plain Control.Text comes last. A DateTimePicker therefore yields its DateTime, not its
        /// displayed text.
        /// </summary>
        private Object ControlGetValue(Component theControl)
        {
            Object returnValue = null;

            if (theControl is IObjectBinderColumn)
            {
                returnValue = ((IObjectBinderColumn)theControl).Value;
            }
            else if (theControl is System.Windows.Forms.DateTimePicker)
            {
                returnValue = ((System.Windows.Forms.DateTimePicker)theControl).Value;
            }
            else if (theControl is System.Windows.Forms.MonthCalendar)
            {
                returnValue = ((System.Windows.Forms.MonthCalendar)theControl).SelectionStart;
            }
            else if (theControl is System.Windows.Forms.CheckBox)
            {
                returnValue = ((System.Windows.Forms.CheckBox)theControl).Checked;
            }
            else if (theControl is SYTAREX.UI.Graphite.SpinSlider)
            {
                returnValue = ((SYTAREX.UI.Graphite.SpinSlider)theControl).Value;
            }
            else if (theControl is SYTAREX.UI.Graphite.SpinTextbox)
            {
                returnValue = ((SYTAREX.UI.Graphite.SpinTextbox)theControl).Value;
            }
            else if (theControl is SYTAREX.UI.Graphite.SpinCombo)
            {
                returnValue = ((SYTAREX.UI.Graphite.SpinCombo)theControl).Value;
            }
            else if (theControl is SYTAREX.UI.Graphite.SpinCheckbox)
            {
                returnValue = ((SYTAREX.UI.Graphite.SpinCheckbox)theControl).Checked;
            }
            else if (theControl is RadioButton)
            {
                returnValue = ((RadioButton)theControl).Checked;
            }
            else if (theControl is ToolStripButton)
            {
                returnValue = ((ToolStripButton)theControl).Checked;
            }
            else if (theControl is Control)
            {
                returnValue = ((Control)theControl).Text;
            }

            // A value whose string form is empty, such as a TextBox holding "", becomes
            // DBNull.Value for the destination property.
            if (returnValue.ToString(String.Empty).Length == 0) return DBNull.Value;

            return returnValue;
        }

        /// <summary>
        /// A failure is returned, so that the caller fills the other controls before passing it on.
        /// </summary>
        private System.Exception ControlSetValue(Component theControl, Object Value)
        {
            // Any failure is caught here and returned rather than thrown.
            try
            {
                if (theControl is IObjectBinderColumn)
                {
                    ((IObjectBinderColumn)theControl).Value = Value;
                }
                else if (theControl is System.Windows.Forms.DateTimePicker)
                {
                    var control = (System.Windows.Forms.DateTimePicker)theControl;
                    try
                    {
                        // A DateTime value is assigned directly; other values go through the
                        // conversion described below.
                        if (Value is System.DateTime)
                        {
                            control.Value = (System.DateTime)Value;
                        }
                        else
                        {
                            // Non-date values are converted to int and then to a date; anything else,
                            // or an out-of-range date, falls back to the current time.
                            control.Value = SafeDataCaster.DateFromValue(Convert.ToInt32(Value));
                        }
                    }
                    catch { control.Value = System.DateTime.Now; }
                }
                else if (theControl is System.Windows.Forms.MonthCalendar)
                {
                    var control = (System.Windows.Forms.MonthCalendar)theControl;
                    try
                    {
                        if (Value is System.DateTime)
                        {
                            control.SelectionStart = (System.DateTime)Value;
                        }
                        else
                        {
                            // Uses the same int-to-date conversion and current-time fallback as
                            // the DateTimePicker branch.
                            control.SelectionStart = SafeDataCaster.DateFromValue(Convert.ToInt32(Value));
                        }
                    }
                    catch { control.SelectionStart = System.DateTime.Now; }
                }
                else if (theControl is System.Windows.Forms.CheckBox)
                {
                    ((System.Windows.Forms.CheckBox)theControl).Checked = Value.ToBool();
                }
                else if (theControl is SYTAREX.UI.Graphite.SpinSlider)
                {
                    ((SYTAREX.UI.Graphite.SpinSlider)theControl).Value = Value.ToFloat();
                }
                else if (theControl is SYTAREX.UI.Graphite.SpinTextbox)
                {
                    ((SYTAREX.UI.Graphite.SpinTextbox)theControl).Value = Value.ToString(String.Empty);
                }
                else if (theControl is SYTAREX.UI.Graphite.SpinCombo)
                {
                    ((SYTAREX.UI.Graphite.SpinCombo)theControl).Value = Value.ToString(String.Empty);
                }
                else if (theControl is SYTAREX.UI.Graphite.SpinCheckbox)
                {
                    ((SYTAREX.UI.Graphite.SpinCheckbox)theControl).Checked = Value.ToBool();
                }
                else if (theControl is RadioButton)
                {
                    ((RadioButton)theControl).Checked = Value.ToBool();
                }
                else if (theControl is ToolStripButton)
                {
                    ((ToolStripButton)theControl).Checked = Value.ToBool();
                }
                else if (theControl is Control)
                {
                    ((Control)theControl).Text = Value.ToString();
                }
            }
            catch (System.Exception ex)
            {
                // The exception is returned to the caller, which keeps filling the remaining
                // controls.
                return ex;
            }
            return null;
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only a disposing call releases the designer container; a finalizer call skips it.
            if (disposing)
            {
                if (components != null) components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
        }





        #endregion
    }






    /// <summary>
    /// A reference type, so renaming through SetProperty changes the stored entry in place without
    /// replacing it.
    /// </summary>
    internal class ObjectFieldInfo
    {
        public string PropertyName = string.Empty;


        public ObjectFieldInfo(string PropertyName)
        {
            this.PropertyName = PropertyName;
        }

    }

}
