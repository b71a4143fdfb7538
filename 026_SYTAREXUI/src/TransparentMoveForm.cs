/*
 * A form that turns partly transparent while it is moved in the normal window state and returns to
 * full opacity afterwards. Each move sets opacity to 0.75 and starts a one-second timer, whose
 * tick restores full opacity and stops the timer. Activation and the end of a resize also restore
 * full opacity. OnLoad creates the timer and enables the move handling, so moves before load leave
 * opacity untouched.
 */
using System;
using System.Windows.Forms;

namespace SYTAREX.UI
{
    public class TransparentMoveForm : Form
    {
        private bool canMove;
        private Timer timerOpacity;

        private void timerOpacity_Tick(object sender, EventArgs e)
        {
            this.Opacity = 1;
            timerOpacity.Stop();
        }

        protected override void OnActivated(EventArgs e)
        {
            base.OnActivated(e);
            this.Opacity = 1;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            timerOpacity = new Timer();
            timerOpacity.Interval = 1000;
            timerOpacity.Tick += new System.EventHandler(this.timerOpacity_Tick);

            this.Opacity = 1.0;
            this.canMove = true;
        }

        protected override void OnMove(EventArgs e)
        {
            base.OnMove(e);

            if (canMove)
            {
                if (this.WindowState == FormWindowState.Normal) 
                {
                    this.Opacity = 0.75;
                    timerOpacity.Start();
                }
                else  
                    this.Opacity = 1;
            }
        }

        protected override void OnResizeEnd(EventArgs e)
        {
            base.OnResizeEnd(e);
            this.Opacity = 1;
        }

        /// <summary>
        /// A value of -1 leaves that edge or size unchanged, so MoveForm(Left: 100) changes only
        /// the horizontal position.
        /// </summary>
        public void MoveForm(int Top = -1, int Left = -1, int Width = -1, int Height = -1)
        {
            if (Top != -1)
                this.Top = Top;
            if (Left != -1)
                this.Left = Left;
            if (Width != -1)
                this.Width = Width;
            if (Height != -1)
                this.Height = Height;
        }
    }
}
