/*
 * Loads one lesson plan's description and its lesson rows into a grid, then writes the edits back
 * only when OK is pressed. The user ticks rows to remove, edits play times in place and ticks
 * further lessons in the picker. On OK, each grid row is deleted if ticked or otherwise updated,
 * and then each picked lesson is inserted as a new detail of the same plan. The details table is
 * shared: the grid edits it directly and btnOK_Click reads it back.
 */
using System;
using System.Data;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using bizMusicHelper;
using bizMusicHelper.TableEntities;

namespace MusicHelper
{
    /// <summary>
    /// Edits a lesson plan's lessons: their play times, ticked ones removed, lessons of a track
    /// added. OK stores the changes and returns OK; Cancel stores nothing.
    /// </summary>
    public class frmLessonPlanEdit : XtraForm
    {
        private LessonPlanDAL lessonPlanDAL = new LessonPlanDAL();
        /// <summary>
        /// Key of the plan being edited, kept as given; it is set as the plan key of every detail
        /// that is updated or inserted.
        /// </summary>
        private object lplRowID;
        /// <summary>
        /// Bound to grdDetails, so ticks and play-time edits land in these rows without any copying
        /// step.
        /// </summary>
        private DataTable details;

        private DevExpress.XtraEditors.LabelControl lblPlan;
        private DevExpress.XtraEditors.GroupControl grpDetails;
        private DevExpress.XtraGrid.GridControl grdDetails;
        private DevExpress.XtraGrid.Views.Grid.GridView grvDetails;
        private DevExpress.XtraGrid.Columns.GridColumn grcRemove;
        private DevExpress.XtraGrid.Columns.GridColumn grcDescription;
        private DevExpress.XtraGrid.Columns.GridColumn grcPlayTimes;
        private DevExpress.XtraGrid.Columns.GridColumn grcStartTime;
        private DevExpress.XtraGrid.Columns.GridColumn grcEndTime;
        private DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit repositoryItemCheckEdit1;
        private DevExpress.XtraEditors.GroupControl grpAdd;
        private MusicHelper.Controls.ctlLessonPicker ctlLessons;
        private DevExpress.XtraEditors.SimpleButton btnOK;
        private DevExpress.XtraEditors.SimpleButton btnCancel;

        public frmLessonPlanEdit(object lplRowID)
        {
            InitializeComponent();
            this.lplRowID = lplRowID;
            DataTable plan = lessonPlanDAL.LessonPlanGetOne(lplRowID);
            // An unknown key leaves the label empty instead of failing on Rows[0].
            lblPlan.Text = plan.Rows.Count > 0 ? plan.Rows[0]["lplDescription"].ToString() : "";
            // Nothing is ticked at first: a tick marks a lesson to remove.
            details = lessonPlanDAL.LessonPlanDetailGetList(lplRowID, "0");
            grdDetails.DataSource = details;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            foreach (DataRow row in details.Rows)
            {
                // Filled before the tick test because the update branch needs all four fields; the
                // delete branch uses only the row key.
                LessonPlanDetailEntity detail = new LessonPlanDetailEntity();
                detail.lpdRowID = row["lpdRowID"];
                detail.lpdlplRowID = lplRowID;
                detail.lpdlesRowID = row["lesRowID"];
                detail.lpdPlayTimes = (int)row["lpdPlayTimes"];
                // The check cell is compared as text, so only a boolean true ("True") deletes the
                // row; false or DBNull (which gives "") falls through to the update.
                if (row["selected"].ToString() == "True")
                {
                    lessonPlanDAL.LessonPlanDetailDelete(detail.lpdRowID);
                }
                else
                {
                    lessonPlanDAL.LessonPlanDetailUpdate(detail);
                }
            }
            // Runs after the grid loop, so lessons added here are not touched by the deletes and
            // updates above.
            foreach (DataRow row in ctlLessons.SelectedLessons())
            {
                LessonPlanDetailEntity detail = new LessonPlanDetailEntity();
                detail.lpdlplRowID = lplRowID;
                detail.lpdlesRowID = row["lesRowID"];
                detail.lpdPlayTimes = (int)row["playTimes"];
                lessonPlanDAL.LessonPlanDetailInsertOne(detail);
            }
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// Binds Remove to the table's selected field and makes description, start and end
        /// read-only, leaving Remove and Play Times editable; Cancel carries DialogResult.Cancel
        /// and is the CancelButton, so Esc cancels too.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblPlan = new DevExpress.XtraEditors.LabelControl();
            this.grpDetails = new DevExpress.XtraEditors.GroupControl();
            this.grdDetails = new DevExpress.XtraGrid.GridControl();
            this.grvDetails = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.grcRemove = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcDescription = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcPlayTimes = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcStartTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcEndTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemCheckEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.grpAdd = new DevExpress.XtraEditors.GroupControl();
            this.ctlLessons = new MusicHelper.Controls.ctlLessonPicker();
            this.btnOK = new DevExpress.XtraEditors.SimpleButton();
            this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
            this.grpDetails.SuspendLayout();
            this.grpAdd.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblPlan
            // 
            this.lblPlan.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblPlan.Appearance.Options.UseFont = true;
            this.lblPlan.Location = new System.Drawing.Point(12, 12);
            this.lblPlan.Name = "lblPlan";
            this.lblPlan.Size = new System.Drawing.Size(500, 20);
            // 
            // grpDetails
            // 
            this.grpDetails.Controls.Add(this.grdDetails);
            this.grpDetails.Location = new System.Drawing.Point(12, 35);
            this.grpDetails.Name = "grpDetails";
            this.grpDetails.Size = new System.Drawing.Size(510, 200);
            this.grpDetails.Text = "Lessons of the plan (tick to remove)";
            this.grdDetails.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdDetails.MainView = this.grvDetails;
            this.grdDetails.Name = "grdDetails";
            this.grdDetails.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.repositoryItemCheckEdit1});
            this.grdDetails.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.grvDetails});
            // 
            // grvDetails: remove tick, description, play times (editable), start and end
            // 
            this.grvDetails.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.grcRemove,
            this.grcDescription,
            this.grcPlayTimes,
            this.grcStartTime,
            this.grcEndTime});
            this.grvDetails.GridControl = this.grdDetails;
            this.grvDetails.Name = "grvDetails";
            this.grcRemove.Caption = "Remove";
            this.grcRemove.ColumnEdit = this.repositoryItemCheckEdit1;
            this.grcRemove.FieldName = "selected";
            this.grcRemove.Name = "grcRemove";
            this.grcRemove.Visible = true;
            this.grcRemove.VisibleIndex = 0;
            this.grcRemove.Width = 50;
            this.grcDescription.Caption = "Description";
            this.grcDescription.FieldName = "lesDescription";
            this.grcDescription.Name = "grcDescription";
            this.grcDescription.OptionsColumn.AllowEdit = false;
            this.grcDescription.Visible = true;
            this.grcDescription.VisibleIndex = 1;
            this.grcDescription.Width = 160;
            this.grcPlayTimes.Caption = "Play Times";
            this.grcPlayTimes.FieldName = "lpdPlayTimes";
            this.grcPlayTimes.Name = "grcPlayTimes";
            this.grcPlayTimes.Visible = true;
            this.grcPlayTimes.VisibleIndex = 2;
            this.grcStartTime.Caption = "Start Time";
            this.grcStartTime.FieldName = "lesStartTime";
            this.grcStartTime.Name = "grcStartTime";
            this.grcStartTime.OptionsColumn.AllowEdit = false;
            this.grcStartTime.Visible = true;
            this.grcStartTime.VisibleIndex = 3;
            this.grcEndTime.Caption = "End Time";
            this.grcEndTime.FieldName = "lesEndTime";
            this.grcEndTime.Name = "grcEndTime";
            this.grcEndTime.OptionsColumn.AllowEdit = false;
            this.grcEndTime.Visible = true;
            this.grcEndTime.VisibleIndex = 4;
            this.repositoryItemCheckEdit1.Name = "repositoryItemCheckEdit1";
            // 
            // grpAdd
            // 
            this.grpAdd.Controls.Add(this.ctlLessons);
            this.grpAdd.Location = new System.Drawing.Point(12, 245);
            this.grpAdd.Name = "grpAdd";
            this.grpAdd.Size = new System.Drawing.Size(510, 280);
            this.grpAdd.Text = "Add lessons (tick them)";
            this.ctlLessons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ctlLessons.Name = "ctlLessons";
            // 
            // btnOK, btnCancel
            // 
            this.btnOK.Location = new System.Drawing.Point(366, 535);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(447, 535);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.Text = "Cancel";
            // 
            // frmLessonPlanEdit
            // 
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(534, 570);
            this.Controls.Add(this.lblPlan);
            this.Controls.Add(this.grpDetails);
            this.Controls.Add(this.grpAdd);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmLessonPlanEdit";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Edit Lesson Plan";
            this.grpDetails.ResumeLayout(false);
            this.grpAdd.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
