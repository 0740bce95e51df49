/*
 * Lets the user tick lessons of any track of any title and set how often each is played. Choosing
 * a title loads its tracks. Choosing a track loads that track's lessons once into trackLessons and
 * binds them to the grid, where the tick and play times columns are edited. SelectedLessons then
 * gathers the ticked rows from all the cached tables.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using bizMusicHelper;

namespace MusicHelper.Controls
{
    /// <summary>
    /// Picks lessons for a lesson plan: a title, one of its tracks, and the track's lessons, each
    /// ticked or not and with its play times. Ticks stay when another track is shown.
    /// </summary>
    public class ctlLessonPicker : UserControl
    {
        private MusicHelperDAL dal = new MusicHelperDAL();
        /// <summary>
        /// Lesson tables keyed by the track row ID as text. The grid edits these cached tables, so
        /// ticks and play times survive a change of track or title, and ticked rows under an
        /// earlier title still count.
        /// </summary>
        private Dictionary<string, DataTable> trackLessons = new Dictionary<string, DataTable>();

        private DevExpress.XtraEditors.LabelControl lblTitle;
        private DevExpress.XtraEditors.LabelControl lblTrack;
        private DevExpress.XtraEditors.LookUpEdit cboTitles;
        private DevExpress.XtraEditors.LookUpEdit cboTracks;
        private DevExpress.XtraGrid.GridControl grdLessons;
        private DevExpress.XtraGrid.Views.Grid.GridView grvLessons;
        private DevExpress.XtraGrid.Columns.GridColumn grcSelect;
        private DevExpress.XtraGrid.Columns.GridColumn grcDescription;
        private DevExpress.XtraGrid.Columns.GridColumn grcPlayTimes;
        private DevExpress.XtraGrid.Columns.GridColumn grcStartTime;
        private DevExpress.XtraGrid.Columns.GridColumn grcEndTime;
        private DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit repositoryItemCheckEdit1;

        public ctlLessonPicker()
        {
            InitializeComponent();
            cboTitles.Properties.DataSource = dal.GetTutorialList();
        }

        /// <summary>
        /// The ticked lessons of every track shown so far (GetTrackLessons rows).
        /// </summary>
        public List<DataRow> SelectedLessons()
        {
            List<DataRow> selected = new List<DataRow>();
            foreach (DataTable lessons in trackLessons.Values)
            {
                foreach (DataRow row in lessons.Rows)
                {
                    // The value is compared as text, so only a true value counts; false or an
                    // empty DBNull cell is skipped.
                    if (row["selected"].ToString() == "True")
                    {
                        selected.Add(row);
                    }
                }
            }
            return selected;
        }

        private void cboTitles_EditValueChanged(object sender, EventArgs e)
        {
            // Clearing the title empties the track list.
            cboTracks.Properties.DataSource = cboTitles.EditValue == null ? null : dal.GetTitleTracks(cboTitles.EditValue);
        }

        private void cboTracks_EditValueChanged(object sender, EventArgs e)
        {
            DataTable lessons = null;
            // A track seen before gets its cached table back rather than a new query that would
            // lose the edits. With no track chosen, the grid is emptied.
            if (cboTracks.EditValue != null && !trackLessons.TryGetValue(cboTracks.EditValue.ToString(), out lessons))
            {
                lessons = dal.GetTrackLessons(cboTracks.EditValue);
                trackLessons.Add(cboTracks.EditValue.ToString(), lessons);
            }
            grdLessons.DataSource = lessons;
        }

        private void InitializeComponent()
        {
            this.lblTitle = new DevExpress.XtraEditors.LabelControl();
            this.lblTrack = new DevExpress.XtraEditors.LabelControl();
            this.cboTitles = new DevExpress.XtraEditors.LookUpEdit();
            this.cboTracks = new DevExpress.XtraEditors.LookUpEdit();
            this.grdLessons = new DevExpress.XtraGrid.GridControl();
            this.grvLessons = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.grcSelect = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcDescription = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcPlayTimes = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcStartTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcEndTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemCheckEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.SuspendLayout();
            // 
            // lblTitle, cboTitles, lblTrack, cboTracks
            // 
            this.lblTitle.Location = new System.Drawing.Point(3, 6);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Text = "Title:";
            this.cboTitles.Location = new System.Drawing.Point(50, 3);
            this.cboTitles.Name = "cboTitles";
            this.cboTitles.Properties.DisplayMember = "tmsTitle";
            this.cboTitles.Properties.ValueMember = "tmsRowID";
            this.cboTitles.Properties.NullText = "";
            this.cboTitles.Size = new System.Drawing.Size(200, 20);
            this.cboTitles.EditValueChanged += new System.EventHandler(this.cboTitles_EditValueChanged);
            this.lblTrack.Location = new System.Drawing.Point(265, 6);
            this.lblTrack.Name = "lblTrack";
            this.lblTrack.Text = "Track:";
            this.cboTracks.Location = new System.Drawing.Point(310, 3);
            this.cboTracks.Name = "cboTracks";
            this.cboTracks.Properties.DisplayMember = "traDescription";
            this.cboTracks.Properties.ValueMember = "traRowID";
            this.cboTracks.Properties.NullText = "";
            this.cboTracks.Size = new System.Drawing.Size(150, 20);
            this.cboTracks.EditValueChanged += new System.EventHandler(this.cboTracks_EditValueChanged);
            // 
            // grdLessons
            // 
            this.grdLessons.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.grdLessons.Location = new System.Drawing.Point(3, 30);
            this.grdLessons.MainView = this.grvLessons;
            this.grdLessons.Name = "grdLessons";
            this.grdLessons.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.repositoryItemCheckEdit1});
            this.grdLessons.Size = new System.Drawing.Size(494, 217);
            this.grdLessons.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.grvLessons});
            // 
            // grvLessons: tick, description, play times (editable), start and end
            // 
            this.grvLessons.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.grcSelect,
            this.grcDescription,
            this.grcPlayTimes,
            this.grcStartTime,
            this.grcEndTime});
            this.grvLessons.GridControl = this.grdLessons;
            this.grvLessons.Name = "grvLessons";
            this.grcSelect.ColumnEdit = this.repositoryItemCheckEdit1;
            this.grcSelect.FieldName = "selected";
            this.grcSelect.Name = "grcSelect";
            this.grcSelect.Visible = true;
            this.grcSelect.VisibleIndex = 0;
            this.grcSelect.Width = 22;
            this.grcDescription.Caption = "Description";
            this.grcDescription.FieldName = "lesDescription";
            this.grcDescription.Name = "grcDescription";
            this.grcDescription.OptionsColumn.AllowEdit = false;
            this.grcDescription.Visible = true;
            this.grcDescription.VisibleIndex = 1;
            this.grcDescription.Width = 160;
            this.grcPlayTimes.Caption = "Play Times";
            this.grcPlayTimes.FieldName = "playTimes";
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
            // ctlLessonPicker
            // 
            this.Controls.Add(this.lblTitle);
            this.Controls.Add(this.cboTitles);
            this.Controls.Add(this.lblTrack);
            this.Controls.Add(this.cboTracks);
            this.Controls.Add(this.grdLessons);
            this.Name = "ctlLessonPicker";
            this.Size = new System.Drawing.Size(500, 250);
            this.ResumeLayout(false);
        }
    }
}
