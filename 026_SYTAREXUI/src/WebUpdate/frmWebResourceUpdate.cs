using System.Threading;

namespace SYTAREX.UI.WebUpdate
{
    /// <summary>
    /// The web update dialog for a resource: after the download completes, PerformUpdate installs
    /// it; ResetEvent is set when the dialog is done, for the thread that checked for the update.
    /// </summary>
    public class frmWebResourceUpdate : frmWebUpdate
    {
        public Action PerformUpdate;

        public readonly ManualResetEvent ResetEvent = new ManualResetEvent(false);

        /// <summary>
        /// Starts the download without waiting for the user.
        /// </summary>
        public void AutoDownload() => DoUpdate();

        protected override void OnFormClosed(FormClosedEventArgs e)
        {
            try
            {
                if (DialogResult == DialogResult.OK && PerformUpdate != null && File.Exists(DownloadFileName))
                    PerformUpdate();
            }
            finally
            {
                ResetEvent.Set();
                base.OnFormClosed(e);
            }
        }
    }
}
