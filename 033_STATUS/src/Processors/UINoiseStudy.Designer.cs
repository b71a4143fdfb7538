namespace STATUS.Processors
{
    partial class UINoiseStudy
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.chkNormal = new System.Windows.Forms.CheckBox();
            this.chkLogNormal = new System.Windows.Forms.CheckBox();
            this.chkweibull = new System.Windows.Forms.CheckBox();
            this.Summary = new System.Windows.Forms.CheckBox();
            this.valNoiseThreshold = new SYTAREX.UI.Graphite.SpinSlider();
            this.valDesiredFalseCall = new SYTAREX.UI.Graphite.SpinSlider();
            this.SuspendLayout();
            // 
            // Summary
            // 
            this.Summary.AutoSize = true;
            this.Summary.Checked = true;
            this.Summary.CheckState = System.Windows.Forms.CheckState.Checked;
            this.Summary.Location = new System.Drawing.Point(9, 119);
            this.Summary.Name = "Summary";
            this.Summary.Size = new System.Drawing.Size(121, 18);
            this.Summary.TabIndex = 4;
            this.Summary.Text = "Analysis Summary";
            this.Summary.UseVisualStyleBackColor = true;
            this.Summary.CheckedChanged += new System.EventHandler(this.OptionsChanged);
            // 
            // chkNormal
            // 
            this.chkNormal.AutoSize = true;
            this.chkNormal.Checked = true;
            this.chkNormal.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkNormal.Location = new System.Drawing.Point(9, 47);
            this.chkNormal.Name = "chkNormal";
            this.chkNormal.Size = new System.Drawing.Size(128, 18);
            this.chkNormal.TabIndex = 1;
            this.chkNormal.Text = "Normal Distribution";
            this.chkNormal.UseVisualStyleBackColor = true;
            this.chkNormal.CheckedChanged += new System.EventHandler(this.OptionsChanged);
            // 
            // chkweibull
            // 
            this.chkweibull.AutoSize = true;
            this.chkweibull.Checked = true;
            this.chkweibull.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkweibull.Location = new System.Drawing.Point(9, 95);
            this.chkweibull.Name = "chkweibull";
            this.chkweibull.Size = new System.Drawing.Size(130, 18);
            this.chkweibull.TabIndex = 3;
            this.chkweibull.Text = "Weibull Distribution";
            this.chkweibull.UseVisualStyleBackColor = true;
            this.chkweibull.CheckedChanged += new System.EventHandler(this.OptionsChanged);
            // 
            // chkLogNormal
            // 
            this.chkLogNormal.AutoSize = true;
            this.chkLogNormal.Checked = true;
            this.chkLogNormal.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkLogNormal.Location = new System.Drawing.Point(9, 71);
            this.chkLogNormal.Name = "chkLogNormal";
            this.chkLogNormal.Size = new System.Drawing.Size(156, 18);
            this.chkLogNormal.TabIndex = 2;
            this.chkLogNormal.Text = "Log-Normal Distribution ";
            this.chkLogNormal.UseVisualStyleBackColor = true;
            this.chkLogNormal.CheckedChanged += new System.EventHandler(this.OptionsChanged);
            // 
            // valNoiseThreshold
            // 
            this.valNoiseThreshold.AllowMouseScrollWheel = true;
            this.valNoiseThreshold.CaptionAlignment = SYTAREX.UI.CaptionAlignments.Left;
            this.valNoiseThreshold.CaptionWidth = 100;
            this.valNoiseThreshold.DisplayMode = SYTAREX.UI.Graphite.SpinSlider.SpinSliderDisplayModes.PlusMinus;
            this.valNoiseThreshold.FillVisible = true;
            this.valNoiseThreshold.Format = "0.00";
            this.valNoiseThreshold.Image = global::STATUS.Properties.Resources.OrangeRed;
            this.valNoiseThreshold.HardMax = 1E+07F;
            this.valNoiseThreshold.HardMin = 0F;
            this.valNoiseThreshold.HideDisabledText = false;
            this.valNoiseThreshold.Increment = 1F;
            this.valNoiseThreshold.Key = null;
            this.valNoiseThreshold.Location = new System.Drawing.Point(9, 26);
            this.valNoiseThreshold.Max = 100F;
            this.valNoiseThreshold.MaximumSize = new System.Drawing.Size(99100, 15);
            this.valNoiseThreshold.Min = 0F;
            this.valNoiseThreshold.MinimumSize = new System.Drawing.Size(80, 15);
            this.valNoiseThreshold.Name = "valNoiseThreshold";
            this.valNoiseThreshold.OverrideMax = true;
            this.valNoiseThreshold.ScaleValue = 75F;
            this.valNoiseThreshold.ShowDisabledValue = true;
            this.valNoiseThreshold.Size = new System.Drawing.Size(264, 15);
            this.valNoiseThreshold.TabIndex = 6;
            this.valNoiseThreshold.Text = "Noise Value";
            this.valNoiseThreshold.TicSpace = 0F;
            this.valNoiseThreshold.UnitLabel = "";
            this.valNoiseThreshold.UnitMode = SYTAREX.UI.UnitModes.Normal;
            this.valNoiseThreshold.UnitSystem = SYTAREX.Services.UnitsSystems.SI;
            this.valNoiseThreshold.UnitWidth = 45;
            this.valNoiseThreshold.Value = 75F;
            this.valNoiseThreshold.ValueCM = 7.5F;
            this.valNoiseThreshold.ValueDM = 0.75F;
            this.valNoiseThreshold.ValueFT = 0.246063F;
            this.valNoiseThreshold.ValueIN = 2.952758F;
            this.valNoiseThreshold.ValueM = 0.075F;
            this.valNoiseThreshold.ValueMM = 75F;
            this.valNoiseThreshold.Changed += new System.EventHandler(this.OptionsChanged);
            // 
            // valDesiredFalseCall
            // 
            this.valDesiredFalseCall.AllowMouseScrollWheel = true;
            this.valDesiredFalseCall.BackColor = System.Drawing.Color.WhiteSmoke;
            this.valDesiredFalseCall.CaptionAlignment = SYTAREX.UI.CaptionAlignments.Left;
            this.valDesiredFalseCall.CaptionWidth = 100;
            this.valDesiredFalseCall.DisplayMode = SYTAREX.UI.Graphite.SpinSlider.SpinSliderDisplayModes.PlusMinus;
            this.valDesiredFalseCall.FillVisible = true;
            this.valDesiredFalseCall.ForeColor = System.Drawing.SystemColors.ControlText;
            this.valDesiredFalseCall.Format = "0.00";
            this.valDesiredFalseCall.Image = global::STATUS.Properties.Resources.SpringGreen;
            this.valDesiredFalseCall.HardMax = 100F;
            this.valDesiredFalseCall.HardMin = 0F;
            this.valDesiredFalseCall.HideDisabledText = false;
            this.valDesiredFalseCall.Increment = 1F;
            this.valDesiredFalseCall.Key = null;
            this.valDesiredFalseCall.Location = new System.Drawing.Point(9, 5);
            this.valDesiredFalseCall.Max = 100F;
            this.valDesiredFalseCall.MaximumSize = new System.Drawing.Size(99100, 15);
            this.valDesiredFalseCall.Min = 0F;
            this.valDesiredFalseCall.MinimumSize = new System.Drawing.Size(80, 15);
            this.valDesiredFalseCall.Name = "valDesiredFalseCall";
            this.valDesiredFalseCall.OverrideMax = true;
            this.valDesiredFalseCall.ScaleValue = 1F;
            this.valDesiredFalseCall.ShowDisabledValue = true;
            this.valDesiredFalseCall.Size = new System.Drawing.Size(264, 15);
            this.valDesiredFalseCall.TabIndex = 5;
            this.valDesiredFalseCall.Text = "False Call";
            this.valDesiredFalseCall.TicSpace = 0F;
            this.valDesiredFalseCall.UnitLabel = "%";
            this.valDesiredFalseCall.UnitMode = SYTAREX.UI.UnitModes.Percent;
            this.valDesiredFalseCall.UnitSystem = SYTAREX.Services.UnitsSystems.SI;
            this.valDesiredFalseCall.UnitWidth = 45;
            this.valDesiredFalseCall.Value = 1F;
            this.valDesiredFalseCall.ValueCM = 0.1F;
            this.valDesiredFalseCall.ValueDM = 0.01F;
            this.valDesiredFalseCall.ValueFT = 0.00328084F;
            this.valDesiredFalseCall.ValueIN = 0.0393701F;
            this.valDesiredFalseCall.ValueM = 0.001F;
            this.valDesiredFalseCall.ValueMM = 1F;
            this.valDesiredFalseCall.Changed += new System.EventHandler(this.OptionsChanged);
            // 
            // UINoiseStudy
            // 
            this.Controls.Add(this.valNoiseThreshold);
            this.Controls.Add(this.valDesiredFalseCall);
            this.Controls.Add(this.Summary);
            this.Controls.Add(this.chkNormal);
            this.Controls.Add(this.chkweibull);
            this.Controls.Add(this.chkLogNormal);
            this.Name = "UINoiseStudy";
            this.Size = new System.Drawing.Size(282, 538);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.CheckBox chkNormal;
        private System.Windows.Forms.CheckBox chkLogNormal;
        private System.Windows.Forms.CheckBox chkweibull;
        private System.Windows.Forms.CheckBox Summary;
        private SYTAREX.UI.Graphite.SpinSlider valDesiredFalseCall;
        private SYTAREX.UI.Graphite.SpinSlider valNoiseThreshold;
    }
}
