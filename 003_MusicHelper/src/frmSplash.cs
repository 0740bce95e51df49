/*
 * Shows a borderless splash form held in a static field. ShowSplash blocks its caller for about
 * 1.5 seconds while pumping messages so the splash can paint, then returns with the splash still
 * open. CloseSplash, called from the main window's Shown handler, closes it and clears the field.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using DevExpress.XtraEditors;

namespace MusicHelper
{
    /// <summary>
    /// The splash screen: it stands on its own for a moment while the program starts, and closes
    /// once the main window is shown.
    /// </summary>
    public class frmSplash : XtraForm
    {
        private const int ShownMilliseconds = 1500;
        private static frmSplash splash;
        private System.Windows.Forms.Label lblTitle;
        private DevExpress.XtraEditors.LabelControl lblLoading;

        public frmSplash()
        {
            InitializeComponent();
        }

        public static void ShowSplash()
        {
            splash = new frmSplash();
            splash.Show();
            DateTime shownAt = DateTime.Now;
            // DoEvents keeps the splash drawn during the wait, and Sleep(20) keeps the loop from
            // spinning the CPU.
            while ((DateTime.Now - shownAt).TotalMilliseconds < ShownMilliseconds)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }

        public static void CloseSplash()
        {
            if (splash != null)
            {
                splash.Close();
                // Cleared so that a later call finds nothing and does nothing.
                splash = null;
            }
        }

        private void InitializeComponent()
        {
            this.lblTitle = new System.Windows.Forms.Label();
            this.lblLoading = new DevExpress.XtraEditors.LabelControl();
            this.SuspendLayout();
            // 
            // lblTitle
            // 
            this.lblTitle.Font = new System.Drawing.Font("Tahoma", 24F, System.Drawing.FontStyle.Bold);
            this.lblTitle.Location = new System.Drawing.Point(30, 50);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(340, 45);
            this.lblTitle.Text = "MusicHelper";
            // 
            // lblLoading
            // 
            this.lblLoading.Location = new System.Drawing.Point(32, 120);
            this.lblLoading.Name = "lblLoading";
            this.lblLoading.Size = new System.Drawing.Size(200, 20);
            this.lblLoading.Text = "Loading...";
            // 
            // frmSplash
            // 
            this.ClientSize = new System.Drawing.Size(400, 200);
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.lblLoading);
            this.FormBorderStyle = FormBorderStyle.None;
            this.Name = "frmSplash";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "MusicHelper";
            this.ResumeLayout(false);
        }
    }
}
