/*
 * Declares a class whose only member is an empty constructor.
 */
using System.Windows.Forms;

namespace SYTAREX.UI.Graphite
{
    class ReportFieldList
    {
        public ReportFieldList()
        {

        }
    }
}
