/*
 * Extends TransparentMoveForm only by adding one class-style flag to the parameters the window is
 * created with; all other behaviour is inherited.
 */
using System.Windows.Forms;

namespace SYTAREX.UI.Misc
{
    public class NoCloseTransparentMoveForm : TransparentMoveForm
    {
        private const int CP_NOCLOSE_BUTTON = 0x200;

        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams myCp = base.CreateParams;
                myCp.ClassStyle = myCp.ClassStyle | CP_NOCLOSE_BUTTON;
                return myCp;
            }
        }
    }
}
