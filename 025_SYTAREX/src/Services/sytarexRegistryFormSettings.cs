using System;
using System.Linq;
using System.Windows.Forms;

namespace SYTAREX.Services
{
    /// <summary>
    /// Saves and retrieves the siz, state, and position of Windows forms in the Windows Registry so that the forms
    /// open the next time in the same position, state, and size.
    /// </summary>
    /// <remarks>
    /// Add the following code at appropriate place in your form logic, where formSettings is an sytarexRegistryFormSettings.
    /// Form_Load: formSettings.Load(this);
    /// Form_Resize		
    /// if(this.WindowState != System.Windows.Forms.FormWindowState.Minimized ) formSettings.Save(this);
    /// Form_Move	
    /// if(this.WindowState != System.Windows.Forms.FormWindowState.Minimized ) formSettings.Save(this);
    /// Form_QueryUnload or Form_Unload	
    /// formSettings.Save(this);
    /// </remarks>

    public class sytarexRegistryFormSettings
    {

        #region sytarexRegistry Form Methods
        /// <summary>
        /// The product name becomes the title, with " - " and the version appended when Version is
        /// true: name "X" and version "2.1" give "X - 2.1".
        /// </summary>
        public void InitMainForm(Form theForm, bool Version)
        {
            string tempTitle = sytarexRegistry.ProductName;
            if (Version)
            {
                tempTitle = tempTitle + " - " + sytarexRegistry.ProductVersion;
            }

            theForm.Text = tempTitle;
        }

        /// <summary>
        /// Values go under "FormSettings\&lt;form Name&gt;", so two forms with the same Name share
        /// one record.
        /// </summary>
        public void Save(Form theForm)
        {

            string tempSubKey = "FormSettings" + @"\" + (theForm.Name);
            // Position and size are written only in Normal state. When the form is maximized or
            // minimized, its bounds describe that state, and saving them would replace the size it
            // returns to.
            if (theForm.WindowState == FormWindowState.Normal)
            {
                sytarexRegistry.SaveSetting("Left", theForm.Left.ToString(), tempSubKey);
                sytarexRegistry.SaveSetting("Top", theForm.Top.ToString(), tempSubKey);
                this.SaveSize(theForm);
            }
            // Always written, as the enum's integer: Normal 0, Minimized 1, Maximized 2.
            sytarexRegistry.SaveSetting("WindowState", ((int)theForm.WindowState).ToString(), tempSubKey);
        }

        /// <summary>
        /// Saves the size of the specified form to persistent storage, allowing the form's dimensions to be restored
        /// later.
        /// </summary>
        /// <param name="theForm">The form whose size will be saved.</param>
        /// <param name="FormName">An optional name to identify the form's size setting. If not specified, the form's internal name is used.</param>
        public void SaveSize(Form theForm, string FormName = "")
        {
            // FormName must not be null. An empty value falls back to theForm.Name, the key that
            // Save and Load use.
            if (FormName.Length == 0) FormName = theForm.Name;
            string tempSubKey = "FormSettings" + @"\" + (FormName);
            sytarexRegistry.SaveSetting("Width", theForm.Width.ToString(), tempSubKey);
            sytarexRegistry.SaveSetting("Height", theForm.Height.ToString(), tempSubKey);
        }

        /// <summary>
        /// Loads the saved settings for the specified form, including its position, size, and window state, from the
        /// registry.
        /// </summary>
        /// <param name="theForm">The form whose settings will be loaded from the registry.</param>
        /// <param name="loadState">A value indicating whether the form's window state (such as maximized or minimized) should also be restored
        /// from saved settings. Specify <see langword="true"/> to restore the window state; otherwise, <see
        /// langword="false"/>.</param>
        public void Load(Form theForm, bool loadState = false)
        {
            string tempSubKey = "FormSettings" + @"\" + (theForm.Name);

            // The current position is the default, so with nothing saved the form stays where it
            // is. A stored value that will not parse gives 0.
            theForm.Left = SafeDataCaster.ToInt(sytarexRegistry.LoadSetting("Left", theForm.Left.ToString(), tempSubKey),
                0);
            theForm.Top = SafeDataCaster.ToInt(sytarexRegistry.LoadSetting("Top", theForm.Top.ToString(), tempSubKey), 0);
            // Size is restored only for resizable forms and MDI containers, so fixed-border
            // dialogs keep their designed size.
            if (theForm.IsMdiContainer || theForm.FormBorderStyle == FormBorderStyle.Sizable ||
                theForm.FormBorderStyle == FormBorderStyle.SizableToolWindow)
            {
                this.LoadSize(theForm);
            }

            if (loadState == true)
            {
                // A missing value defaults to Normal. One that will not parse gives 0, which is
                // also Normal.
                FormWindowState state =
                    (FormWindowState)
                        SafeDataCaster.ToInt(sytarexRegistry.LoadSetting("WindowState", ((int)FormWindowState.Normal).ToString(), tempSubKey));
                // A saved Minimized state opens as Normal, so the form never starts minimized.
                if (state == FormWindowState.Minimized) state = FormWindowState.Normal;
                if (state != FormWindowState.Minimized) { theForm.WindowState = state; }
            }

            // Runs last so the check sees the final restored position and size.
            MakeFormVisible(theForm);
        }

        /// <summary>
        /// Load width and height
        /// </summary>
        /// <param name="theForm"></param>
        /// <param name="FormName"></param>
        public void LoadSize(Form theForm, string FormName = "")
        {
            if (FormName.Length == 0) FormName = theForm.Name;
            string tempSubKey = "FormSettings" + @"\" + (FormName);

            theForm.Width = SafeDataCaster.ToInt(sytarexRegistry.LoadSetting("Width",
                theForm.Width.ToString(), tempSubKey), 0);
            theForm.Height = SafeDataCaster.ToInt(sytarexRegistry.LoadSetting("Height",
                theForm.Height.ToString(), tempSubKey), 0);
            theForm.Opacity = 1;
        }

        /// <summary>
        /// Any overlap with any screen, even one pixel, counts as visible. Only a form lying wholly
        /// off every screen is moved, to the primary screen's top-left corner, and its size is
        /// kept.
        /// </summary>
        private void MakeFormVisible(Form theForm)
        {
            var insideAnyScreen = false;
            foreach (Screen theScreen in Screen.AllScreens)
            {
                if (theScreen.Bounds.IntersectsWith(theForm.Bounds))
                {
                    insideAnyScreen = true;
                }
            }

            if (insideAnyScreen == false)
            {
                theForm.SetDesktopLocation(Screen.PrimaryScreen.Bounds.Left, Screen.PrimaryScreen.Bounds.Top);
            }
            theForm.Opacity = 1;
        }

        /// <summary>
        /// Returns the first screen in AllScreens order that the form overlaps, not the one holding
        /// most of it. Returns null when it overlaps none.
        /// </summary>
        public static Screen GetFormScreen(Form theForm)
        {
            foreach (Screen theScreen in Screen.AllScreens)
            {
                if (theScreen.Bounds.IntersectsWith(theForm.Bounds))
                {
                    return theScreen;
                }
            }
            return null;
        }
        #endregion sytarexRegistry Form Methods

        #region Constituent Value Persistance

        /// <summary>
        /// Save a None Database bound user interface field
        /// </summary>
        /// <param name="theForm"></param>
        public void SaveConstituentValues(Form theForm)
        {
            SaveControlsConstituentValues(theForm, @"FormSettings");
        }

        /// <summary>
        /// Enumerate over the controls that are directly on the form
        /// under different scenarios (i.e. controls inside Group boxes, 
        /// tab controls)
        /// </summary>
        /// <param name="theControl"></param>
        /// <param name="SubKey"></param>
        private void SaveControlsConstituentValues(Control theControl, string SubKey)
        {
            // Each container adds its Name to the key path, and a child's value is stored under
            // its parent's key as "<Name>.Text" or "<Name>.Checked". Example: TextBox txtUser in
            // GroupBox grpOpts on form MainForm is saved as "txtUser.Text" under
            // "FormSettings\MainForm\grpOpts". Renaming or moving a control orphans its value.
            string tempSubKey = SubKey + @"\" + (theControl.Name);
            foreach (Control theChild in theControl.Controls)
            {
                try
                {
                    // Every child is recursed into, leaves included. An exception in one subtree
                    // is swallowed, so its siblings are still handled.
                    this.SaveControlsConstituentValues(theChild, tempSubKey);
                }
                catch { }

                //textbox?
                if (theChild is TextBox)
                {
                    sytarexRegistry.SaveSetting((theChild.Name + ".Text"), theChild.Text, tempSubKey);
                }

                //check box?
                if (theChild is CheckBox)
                {
                    sytarexRegistry.SaveSettingBool((theChild.Name + ".Checked"), ((CheckBox)theChild).Checked,
                        tempSubKey);
                }

                //radio button?
                if (theChild is RadioButton)
                {
                    sytarexRegistry.SaveSettingBool((theChild.Name + ".Checked"), ((RadioButton)theChild).Checked,
                        tempSubKey);
                }
            }
        }

        public void LoadConstituentValues(Form theForm)
        {
            LoadControlsConstituentValues(theForm, @"FormSettings");
        }

        private void LoadControlsConstituentValues(Control theControl, string SubKey)
        {
            string tempSubKey = SubKey + @"\" + (theControl.Name);
            // With AutoCheck on, setting a RadioButton checked clears its siblings, so the last
            // one loaded as checked wins.
            foreach (Control theChild in theControl.Controls)
            {
                try
                {
                    this.LoadControlsConstituentValues(theChild, tempSubKey);
                }
                catch { }

                //textbox?
                if (theChild is TextBox)
                {
                    // The current value is the default, so a control with nothing saved keeps its
                    // designer value.
                    theChild.Text = sytarexRegistry.LoadSetting((theChild.Name + ".Text"), theChild.Text, tempSubKey);
                }

                //check box?
                if (theChild is CheckBox)
                {
                    ((CheckBox)theChild).Checked = sytarexRegistry.LoadSettingBool((theChild.Name + ".Checked"),
                        ((CheckBox)theChild).Checked, tempSubKey);
                }

                //radio button?
                if (theChild is RadioButton)
                {
                    ((RadioButton)theChild).Checked = sytarexRegistry.LoadSettingBool((theChild.Name + ".Checked"),
                        ((RadioButton)theChild).Checked, tempSubKey);
                }
            }
        }

        #endregion Constituent Value Persistance
    }
}
