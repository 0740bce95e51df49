/*
 * A dialog that shows an error message in a label and its details in a read-only, scrollable box
 * below. The details box grows with the form, and the Close button only closes the form.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;

namespace MusicHelper
{
    /// <summary>
    /// Shows an error that nothing else caught: its message, and the details below it.
    /// </summary>
    public class frmErrorHandler : XtraForm
    {
        private DevExpress.XtraEditors.LabelControl lblMessage;
        private System.Windows.Forms.TextBox txtDetails;
        private DevExpress.XtraEditors.SimpleButton btnClose;

        public frmErrorHandler(string message, string details)
        {
            InitializeComponent();
            lblMessage.Text = message;
            txtDetails.Text = details;
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void InitializeComponent()
        {
            this.lblMessage = new DevExpress.XtraEditors.LabelControl();
            this.txtDetails = new System.Windows.Forms.TextBox();
            this.btnClose = new DevExpress.XtraEditors.SimpleButton();
            this.SuspendLayout();
            // 
            // lblMessage
            // 
            this.lblMessage.Location = new System.Drawing.Point(12, 12);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(560, 36);
            // 
            // txtDetails
            // 
            this.txtDetails.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.txtDetails.Location = new System.Drawing.Point(12, 54);
            this.txtDetails.Multiline = true;
            this.txtDetails.Name = "txtDetails";
            this.txtDetails.ReadOnly = true;
            this.txtDetails.ScrollBars = ScrollBars.Both;
            this.txtDetails.Size = new System.Drawing.Size(560, 260);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnClose.Location = new System.Drawing.Point(497, 324);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.Text = "Close";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // frmErrorHandler
            // 
            this.ClientSize = new System.Drawing.Size(584, 359);
            this.Controls.Add(this.lblMessage);
            this.Controls.Add(this.txtDetails);
            this.Controls.Add(this.btnClose);
            this.Name = "frmErrorHandler";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Error";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
