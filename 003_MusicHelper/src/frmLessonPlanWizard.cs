/*
 * Collects a description and ticked lessons, checks them, then stores a new plan and its details.
 * btnFinish_Click checks in a fixed order (empty description, a description already in use, no
 * ticked lesson) and shows only the first failure, storing nothing. Once the checks pass, it
 * inserts the plan, puts the returned key on every detail and inserts all details in one call.
 * Cancel or Esc returns Cancel through the button's DialogResult.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using bizMusicHelper;
using bizMusicHelper.TableEntities;

namespace MusicHelper
{
    /// <summary>
    /// Makes a new lesson plan: its description and the lessons, from any titles' tracks, each
    /// with its play times. Finish stores it and returns OK.
    /// </summary>
    public class frmLessonPlanWizard : XtraForm
    {
        private LessonPlanDAL lessonPlanDAL = new LessonPlanDAL();

        private DevExpress.XtraEditors.LabelControl lblDescription;
        private System.Windows.Forms.TextBox txtDescription;
        private DevExpress.XtraEditors.GroupControl grpLessons;
        private MusicHelper.Controls.ctlLessonPicker ctlLessons;
        private DevExpress.XtraEditors.SimpleButton btnFinish;
        private DevExpress.XtraEditors.SimpleButton btnCancel;

        public frmLessonPlanWizard()
        {
            InitializeComponent();
        }

        /// <summary>
        /// A plan needs a description no other plan has, and at least one ticked lesson.
        /// </summary>
        private void btnFinish_Click(object sender, EventArgs e)
        {
            // Trimmed, so a description of only spaces counts as empty, and surrounding spaces are
            // neither compared nor stored.
            string description = txtDescription.Text.Trim();
            List<DataRow> lessons = ctlLessons.SelectedLessons();
            // Stays null while every check passes; because the checks are else-if, the first
            // failure sets it and the later checks are skipped.
            string message = null;
            if (description == "")
            {
                message = "Enter a description of the lesson plan.";
            }
            else if (lessonPlanDAL.LessonPlanExist(description))
            {
                message = "There is a lesson plan \"" + description + "\" already.";
            }
            else if (lessons.Count == 0)
            {
                message = "Tick the lesson(s) of the plan.";
            }
            if (message != null)
            {
                XtraMessageBox.Show(message, "New Lesson Plan", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            // The plan row must exist first, because its returned key goes on every detail below.
            object lplRowID = lessonPlanDAL.LessonPlanInsert(description);
            LessonPlanDetailEntity[] details = new LessonPlanDetailEntity[lessons.Count];
            for (int i = 0; i < lessons.Count; i++)
            {
                details[i] = new LessonPlanDetailEntity();
                details[i].lpdlplRowID = lplRowID;
                details[i].lpdlesRowID = lessons[i]["lesRowID"];
                details[i].lpdPlayTimes = (int)lessons[i]["playTimes"];
            }
            lessonPlanDAL.LessonPlanDetailInsert(details);
            // Reached only after both inserts return; on a dialog this closes it with OK.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Finish is the AcceptButton, so Enter runs the same checks as clicking it.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblDescription = new DevExpress.XtraEditors.LabelControl();
            this.txtDescription = new System.Windows.Forms.TextBox();
            this.grpLessons = new DevExpress.XtraEditors.GroupControl();
            this.ctlLessons = new MusicHelper.Controls.ctlLessonPicker();
            this.btnFinish = new DevExpress.XtraEditors.SimpleButton();
            this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
            this.grpLessons.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblDescription, txtDescription
            // 
            this.lblDescription.Location = new System.Drawing.Point(12, 15);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Text = "1. Plan description:";
            this.txtDescription.Location = new System.Drawing.Point(125, 12);
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.Size = new System.Drawing.Size(300, 20);
            this.txtDescription.TabIndex = 0;
            // 
            // grpLessons
            // 
            this.grpLessons.Controls.Add(this.ctlLessons);
            this.grpLessons.Location = new System.Drawing.Point(12, 45);
            this.grpLessons.Name = "grpLessons";
            this.grpLessons.Size = new System.Drawing.Size(510, 280);
            this.grpLessons.Text = "2. Tick the lessons and set their play times";
            this.ctlLessons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ctlLessons.Name = "ctlLessons";
            // 
            // btnFinish, btnCancel
            // 
            this.btnFinish.Location = new System.Drawing.Point(366, 335);
            this.btnFinish.Name = "btnFinish";
            this.btnFinish.Size = new System.Drawing.Size(75, 23);
            this.btnFinish.Text = "Finish";
            this.btnFinish.Click += new System.EventHandler(this.btnFinish_Click);
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(447, 335);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.Text = "Cancel";
            // 
            // frmLessonPlanWizard
            // 
            this.AcceptButton = this.btnFinish;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(534, 370);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.txtDescription);
            this.Controls.Add(this.grpLessons);
            this.Controls.Add(this.btnFinish);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmLessonPlanWizard";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "New Lesson Plan Wizard";
            this.grpLessons.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
