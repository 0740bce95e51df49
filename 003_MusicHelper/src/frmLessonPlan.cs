/*
 * Lets the user pick a lesson plan from a lookup, lists its lessons in a grid, and plays the
 * ticked lessons one after another in a docked lesson control. Buttons also create, edit and
 * delete plans. Playing runs as an event-driven loop: Play resets the timesPlayed counters and
 * starts a cycle. Each cycle picks the first ticked row whose counter is still below its
 * lpdPlayTimes, and the control's LessonCycleDone event raises that counter and starts the next
 * cycle. The lessons table and currentLessonRowID carry the loop's state from one cycle to the
 * next.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using DevExpress.XtraEditors;
using System.Windows.Forms;
using MusicHelper.Code;
using bizMusicHelper;
using bizMusicHelper.TableEntities;
using bizMusicHelper.General;
using System.Data;

namespace MusicHelper
{
    public class frmLessonPlan : DevExpress.XtraEditors.XtraForm
    {
        #region Member variables
        private IContainer components = null; 
        #endregion

        #region Controls
        private DevExpress.XtraEditors.GroupControl groupControl1;
        private DevExpress.XtraEditors.LookUpEdit cboLessonPlans;
        private DevExpress.XtraEditors.LabelControl labelControl1;
        private DevExpress.XtraEditors.PanelControl panelControl1;
        private DevExpress.XtraGrid.GridControl grdLessons;
        private DevExpress.XtraGrid.Views.Grid.GridView grvLessons;
        private DevExpress.XtraGrid.Columns.GridColumn grcSelect;
        private DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit repositoryItemButtonEdit1;
        private DevExpress.XtraGrid.Columns.GridColumn grcDescription;
        private DevExpress.XtraGrid.Columns.GridColumn grcStartTime;
        private DevExpress.XtraGrid.Columns.GridColumn grcEndTime;
        private DevExpress.XtraGrid.Columns.GridColumn grcPauseTime;
        private DevExpress.XtraGrid.Columns.GridColumn grcLessonTime;
        private DevExpress.XtraEditors.SimpleButton btnPlayPlan;
        private DevExpress.XtraEditors.SimpleButton btnDeletePlan;
        private DevExpress.XtraEditors.SimpleButton btnEditPlan;
        private DevExpress.XtraEditors.SimpleButton btnPlanWizard;
        private DevExpress.XtraEditors.SplitContainerControl splitContainerControl1;
        private DevExpress.XtraEditors.GroupControl groupControl2;
        private DevExpress.XtraEditors.GroupControl groupControl3;
        private DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit repositoryItemCheckEdit1;
        private DevExpress.XtraGrid.Columns.GridColumn grcPlayTimes;
        private DevExpress.XtraGrid.Columns.GridColumn grcPlayCounter;
        private DevExpress.Utils.ImageCollection imageCollection1;
        #endregion

        #region Variables
        /// <summary>
        /// Created in Update mode, but every cycle reloads it in Lesson mode through LoadLesson; it
        /// is docked into the right-hand group on load and kept for the life of the form.
        /// </summary>
        private Controls.ctlLesson Lesson = new MusicHelper.Controls.ctlLesson(EnumHelper.LessonMode.Update);
        /// <summary>
        /// Play list for the chosen plan and also the grid's data source, so counter changes made
        /// here show in the grid; replaced whenever the plan changes.
        /// </summary>
        private DataTable lessons;
        private LessonPlanDAL lessonPlanDAL = new LessonPlanDAL();
        private MusicHelperDAL dal = new MusicHelperDAL();
        private TrackEntity trackEntity;
        private LessonEntity lessonEntity;
        /// <summary>
        /// lesRowID of the lesson now playing; set back to null once no ticked row has plays left,
        /// which ends the loop.
        /// </summary>
        private string currentLessonRowID;
        #endregion

        public frmLessonPlan()
        {
            InitializeComponent();
          
        }
        #region form functions
        /// <summary>
        /// SetControls runs before any plan is chosen, so Play, Delete and Edit start out disabled.
        /// </summary>
        private void frmLessonPlan_Load(object sender, EventArgs e)
        {
            // set screen controls
            SetControls();

            // setup lesson control
            Lesson.Dock = DockStyle.Fill;

            this.groupControl3.Controls.Add(Lesson);

            this.LoadLessonPlanList();
        }
        #endregion

        #region Control functions
        /// <summary>
        /// All three plan buttons need a chosen plan, and EditValue stays null until one is picked.
        /// </summary>
        private void SetControls()
        {
            // lesson plans
            btnPlayPlan.Enabled = cboLessonPlans.EditValue != null;
            btnDeletePlan.Enabled = cboLessonPlans.EditValue != null;
            btnEditPlan.Enabled = cboLessonPlans.EditValue != null;
        }
        #endregion

        #region Lesson plans
        /// <summary>
        /// The lookup shows lplDescription and returns lplRowID as its EditValue, which the play
        /// list, delete and edit calls all take as the plan key.
        /// </summary>
        private void LoadLessonPlanList()
        {
            this.cboLessonPlans.Properties.DisplayMember = "lplDescription";
            this.cboLessonPlans.Properties.ValueMember = "lplRowID";
            this.cboLessonPlans.Properties.DataSource = lessonPlanDAL.LessonPlanGetList();
        }
        private void btnPlanWizard_Click(object sender, EventArgs e)
        {
            // plan wizard
            frmLessonPlanWizard objForm = new frmLessonPlanWizard();
            
            // open wizard as modal, refresh if ok
            if (objForm.ShowDialog(this) == DialogResult.OK) this.LoadLessonPlanList();
        }
        /// <summary>
        /// Lessons are reloaded before SetControls so the grid and the button states both follow
        /// the new choice.
        /// </summary>
        private void cboLessonPlans_EditValueChanged(object sender, EventArgs e)
        {
            this.LoadLessonList();
            this.SetControls();
        } 
        #endregion

        #region LessonList
        private void LoadLessonList()
        {
            // The returned table must hold the selected, lpdPlayTimes, timesPlayed and lesRowID
            // columns that the play loop reads.
            lessons = lessonPlanDAL.LessonPlanDetailGetPlayList(this.cboLessonPlans.EditValue);
            this.grdLessons.DataSource = lessons;
        }
        /// <summary>
        /// Counters go back to 0 on every press, so a replay starts the plan fresh. StartCycle
        /// loads each lesson with its own track, as a plan's lessons may lie on different tracks.
        /// </summary>
        private void btnPlayPlan_Click(object sender, EventArgs e)
        {
            // reset times played
            for (int i = 0; i < lessons.Rows.Count; i++)
            {
                // Stored as a boxed int to match the (int) casts in PlayLesson and UpdateLesson.
                lessons.Rows[i]["timesPlayed"] = 0;
            }

            // get # of selected lessons
            int selectedLessonCount = 0;
            string lesRowId = null;
            for (int i = 0; i < lessons.Rows.Count; i++)
            {
                // A ticked check box stores true, whose string is "True"; a null or unticked cell
                // fails the test, matching the check editor that shows null as unchecked.
                if (lessons.Rows[i]["selected"].ToString() == "True")
                {
                    selectedLessonCount++;
                    lesRowId = lessons.Rows[i]["lesRowID"].ToString();
                }
            }

            // With nothing ticked the loop never starts, so no handler is left attached.
            if (selectedLessonCount > 0)
            {
                // load a selected 'lesson'
                this.lessonEntity = dal.GetLesson(lesRowId);

                // load the track of the 'lesson' to play
                this.trackEntity = dal.TrackGetOne(this.lessonEntity.lestraRowID);

                // lesson cycle done handler, subscribed once however often Play is pressed
                this.Lesson.LessonCycleDone -= new System.EventHandler(this.Lesson_LessonCycleDone);
                this.Lesson.LessonCycleDone += new System.EventHandler(this.Lesson_LessonCycleDone);

                // start the loop
                StartCycle();
            }
            else
            {
                XtraMessageBox.Show("Select lesson(s) to play");
            }
        }
        /// <summary>
        /// Lesson.LessonCycleDone gets raised when pause is reached for lesson
        /// the event is handled here to start the next cycle
        /// </summary>
        private void Lesson_LessonCycleDone(object sender, EventArgs e)
        {
            // The counter must rise before StartCycle scans again, or the same row would keep
            // being picked.
            UpdateLesson();

            // start the loop
            StartCycle();
        }
        /// <summary>
        /// Every row whose lesRowID matches is raised, so a lesson listed twice in one plan counts
        /// on each of its rows.
        /// </summary>
        private void UpdateLesson()
        {
            for (int i = 0; i < lessons.Rows.Count; i++)
            {
                // find the lesson that just played by lesRowId
                if (lessons.Rows[i]["lesRowID"].ToString() == this.currentLessonRowID)
                {
                    // up the play counter
                    int counter = (int)lessons.Rows[i]["timesPlayed"];
                    counter++;

                    // update the grid
                    lessons.Rows[i]["timesPlayed"] = counter;
                }
            }
        }
        /// <summary>
        /// Example: ticked rows A with lpdPlayTimes 2 and B with 1 play A, A, then B; after B's
        /// cycle no row is below its count, currentLessonRowID is null, and nothing more loads.
        /// </summary>
        private void StartCycle()
        {
            GetCurrentLesson();

            if (!string.IsNullOrEmpty(this.currentLessonRowID))
            {
                // load the current 'lesson' and its track
                this.lessonEntity = dal.GetLesson(this.currentLessonRowID);
                this.trackEntity = dal.TrackGetOne(this.lessonEntity.lestraRowID);

                // load the lesson
                Lesson.LoadLesson(EnumHelper.LessonMode.Lesson, trackEntity, lessonEntity);

                // get the number of seconds to pause, start the lesson
                int pauseTime = 0;
                // An empty or non-numeric lesPauseTime leaves pauseTime at 0; for example "5"
                // gives 5 and "" gives 0.
                int.TryParse(lessonEntity.lesPauseTime, out pauseTime);
                Lesson.StartLessonCycle(pauseTime);
            }
        }
        /// <summary>
        /// Rows are scanned in table order, so earlier rows finish all their plays before later
        /// ones start, and a row with lpdPlayTimes 0 is never chosen.
        /// </summary>
        private void GetCurrentLesson()
        {
            bool foundNextLesson = false;

            for (int i = 0; i < lessons.Rows.Count; i++)
            {
                if (this.PlayLesson(lessons.Rows[i]))
                {
                    foundNextLesson = true;

                    // set focus on current row
                    grvLessons.FocusedRowHandle = i;

                    // break out of loop
                    break;
                }
            }
            // reaching here means no more lessons to process, dispose
            if (!foundNextLesson)
            {
                // Clearing the ID makes StartCycle skip loading; stopping the player and removing
                // the handler end the loop until Play is pressed again.
                this.currentLessonRowID = null;
                this.Lesson.StopPlayer();
                this.Lesson.LessonCycleDone -= Lesson_LessonCycleDone;
            }
        }
        private bool PlayLesson(DataRow dataRow)
        {
            bool found = false;

            // get the play times the user wants to play the lesson
            int userPlayTimes = (int)dataRow["lpdPlayTimes"];

            // get number of time lesson actually played
            int userTimesPlayed = (int)dataRow["timesPlayed"];

            // if play times selected
            if (dataRow["selected"].ToString() == "True" && userTimesPlayed < userPlayTimes)
            {
                this.currentLessonRowID = dataRow["lesRowID"].ToString(); 
                found = true;
            }

            return found;
        }
        #endregion

        private void btnDeletePlan_Click(object sender, EventArgs e)
        {
            // Button2 makes No the default choice, so pressing Enter does not delete the plan.
            if (XtraMessageBox.Show("Delete \"" + this.cboLessonPlans.Text + "\" and all it's lesson(s)?", "Delete",
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) == DialogResult.Yes)
            {
                this.lessonPlanDAL.LessonPlanDelete(this.cboLessonPlans.EditValue);

                this.LoadLessonPlanList();

                // After the reload, EditValue shows whether a plan is still chosen; if none is,
                // the grid is emptied rather than loaded for no plan.
                if (this.cboLessonPlans.EditValue != null)
                {
                    this.LoadLessonList();
                    this.SetControls();
                }
                else
                {
                    this.grdLessons.DataSource = null;
                }
            }
        }

        private void btnEditPlan_Click(object sender, EventArgs e)
        {
            if (this.cboLessonPlans.EditValue != null)
            {
                // The edit dialog gets the plan's lplRowID; on OK the plan list and lessons reload
                // the same way as after a delete.
                frmLessonPlanEdit objForm = new frmLessonPlanEdit(this.cboLessonPlans.EditValue);

                if (objForm.ShowDialog(this) == DialogResult.OK)
                {
                    this.LoadLessonPlanList();

                    if (this.cboLessonPlans.EditValue != null)
                    {
                        this.LoadLessonList();
                        this.SetControls();
                    }
                    else
                    {
                        this.grdLessons.DataSource = null;
                    }
                }
            }
            else
            {
                XtraMessageBox.Show("Select Lesson Plan to Edit.");
            }
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// The designer container owns imageCollection1, so disposing it frees the button images
        /// too.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The grid columns bind to the play list by FieldName, and only the tick box and Play
        /// Times columns stay editable, so ticks and play counts changed in the grid are what the
        /// next Play reads. The buttons' ImageIndex values 0 to 3 pick images from
        /// imageCollection1.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLessonPlan));
            this.groupControl1 = new DevExpress.XtraEditors.GroupControl();
            this.splitContainerControl1 = new DevExpress.XtraEditors.SplitContainerControl();
            this.groupControl2 = new DevExpress.XtraEditors.GroupControl();
            this.grdLessons = new DevExpress.XtraGrid.GridControl();
            this.grvLessons = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.grcSelect = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemCheckEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit();
            this.grcDescription = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcPlayTimes = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcPlayCounter = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcStartTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcEndTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcLessonTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcPauseTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemButtonEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            this.groupControl3 = new DevExpress.XtraEditors.GroupControl();
            this.panelControl1 = new DevExpress.XtraEditors.PanelControl();
            this.btnPlayPlan = new DevExpress.XtraEditors.SimpleButton();
            this.imageCollection1 = new DevExpress.Utils.ImageCollection(this.components);
            this.btnDeletePlan = new DevExpress.XtraEditors.SimpleButton();
            this.btnEditPlan = new DevExpress.XtraEditors.SimpleButton();
            this.btnPlanWizard = new DevExpress.XtraEditors.SimpleButton();
            this.cboLessonPlans = new DevExpress.XtraEditors.LookUpEdit();
            this.labelControl1 = new DevExpress.XtraEditors.LabelControl();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl1)).BeginInit();
            this.groupControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerControl1)).BeginInit();
            this.splitContainerControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl2)).BeginInit();
            this.groupControl2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdLessons)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grvLessons)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemCheckEdit1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemButtonEdit1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl1)).BeginInit();
            this.panelControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.imageCollection1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboLessonPlans.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // groupControl1
            // 
            this.groupControl1.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.groupControl1.AppearanceCaption.Options.UseFont = true;
            this.groupControl1.Controls.Add(this.splitContainerControl1);
            this.groupControl1.Controls.Add(this.panelControl1);
            this.groupControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupControl1.Location = new System.Drawing.Point(0, 0);
            this.groupControl1.Name = "groupControl1";
            this.groupControl1.Size = new System.Drawing.Size(952, 564);
            this.groupControl1.TabIndex = 1;
            this.groupControl1.Text = "Lesson Plans";
            // 
            // splitContainerControl1
            // 
            this.splitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerControl1.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel2;
            this.splitContainerControl1.Location = new System.Drawing.Point(2, 54);
            this.splitContainerControl1.Name = "splitContainerControl1";
            this.splitContainerControl1.Panel1.Controls.Add(this.groupControl2);
            this.splitContainerControl1.Panel1.Text = "Panel1";
            this.splitContainerControl1.Panel2.Controls.Add(this.groupControl3);
            this.splitContainerControl1.Panel2.Text = "Panel2";
            this.splitContainerControl1.Size = new System.Drawing.Size(948, 508);
            this.splitContainerControl1.SplitterPosition = 339;
            this.splitContainerControl1.TabIndex = 5;
            this.splitContainerControl1.Text = "splitContainerControl1";
            // 
            // groupControl2
            // 
            this.groupControl2.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.groupControl2.AppearanceCaption.Options.UseFont = true;
            this.groupControl2.Controls.Add(this.grdLessons);
            this.groupControl2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupControl2.Location = new System.Drawing.Point(0, 0);
            this.groupControl2.Name = "groupControl2";
            this.groupControl2.Size = new System.Drawing.Size(603, 508);
            this.groupControl2.TabIndex = 4;
            this.groupControl2.Text = "Lessons for Selected Plan";
            // 
            // grdLessons
            // 
            this.grdLessons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdLessons.Location = new System.Drawing.Point(2, 22);
            this.grdLessons.MainView = this.grvLessons;
            this.grdLessons.Name = "grdLessons";
            this.grdLessons.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.repositoryItemButtonEdit1,
            this.repositoryItemCheckEdit1});
            this.grdLessons.Size = new System.Drawing.Size(599, 484);
            this.grdLessons.TabIndex = 3;
            this.grdLessons.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.grvLessons});
            // 
            // grvLessons
            // 
            this.grvLessons.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.grcSelect,
            this.grcDescription,
            this.grcPlayTimes,
            this.grcPlayCounter,
            this.grcStartTime,
            this.grcEndTime,
            this.grcLessonTime,
            this.grcPauseTime});
            this.grvLessons.GridControl = this.grdLessons;
            this.grvLessons.Name = "grvLessons";
            this.grvLessons.OptionsView.ShowGroupPanel = false;
            this.grvLessons.OptionsView.ShowIndicator = false;
            // 
            // grcSelect
            // 
            this.grcSelect.Caption = "gridColumn1";
            this.grcSelect.ColumnEdit = this.repositoryItemCheckEdit1;
            this.grcSelect.FieldName = "selected";
            this.grcSelect.Name = "grcSelect";
            this.grcSelect.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False;
            this.grcSelect.OptionsColumn.AllowSize = false;
            this.grcSelect.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcSelect.OptionsColumn.FixedWidth = true;
            this.grcSelect.OptionsColumn.ShowCaption = false;
            this.grcSelect.OptionsFilter.AllowFilter = false;
            this.grcSelect.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways;
            this.grcSelect.Visible = true;
            this.grcSelect.VisibleIndex = 0;
            this.grcSelect.Width = 22;
            // 
            // repositoryItemCheckEdit1
            // 
            this.repositoryItemCheckEdit1.AutoHeight = false;
            this.repositoryItemCheckEdit1.Name = "repositoryItemCheckEdit1";
            this.repositoryItemCheckEdit1.NullStyle = DevExpress.XtraEditors.Controls.StyleIndeterminate.Unchecked;
            // 
            // grcDescription
            // 
            this.grcDescription.Caption = "Description";
            this.grcDescription.FieldName = "lesDescription";
            this.grcDescription.Name = "grcDescription";
            this.grcDescription.OptionsColumn.AllowEdit = false;
            this.grcDescription.OptionsColumn.AllowFocus = false;
            this.grcDescription.OptionsColumn.ReadOnly = true;
            this.grcDescription.OptionsFilter.AllowFilter = false;
            this.grcDescription.ToolTip = "Lesson description";
            this.grcDescription.Visible = true;
            this.grcDescription.VisibleIndex = 1;
            this.grcDescription.Width = 99;
            // 
            // grcPlayTimes
            // 
            this.grcPlayTimes.AppearanceCell.BackColor = System.Drawing.Color.FromArgb(255, 255, 128);
            this.grcPlayTimes.AppearanceCell.Options.UseBackColor = true;
            this.grcPlayTimes.AppearanceCell.Options.UseTextOptions = true;
            this.grcPlayTimes.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.grcPlayTimes.Caption = "Play Times";
            this.grcPlayTimes.FieldName = "lpdPlayTimes";
            this.grcPlayTimes.Name = "grcPlayTimes";
            this.grcPlayTimes.OptionsColumn.AllowSize = false;
            this.grcPlayTimes.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcPlayTimes.OptionsColumn.FixedWidth = true;
            this.grcPlayTimes.OptionsFilter.AllowFilter = false;
            this.grcPlayTimes.ToolTip = "The number of times the lesson will play";
            this.grcPlayTimes.Visible = true;
            this.grcPlayTimes.VisibleIndex = 2;
            // 
            // grcPlayCounter
            // 
            this.grcPlayCounter.AppearanceCell.BackColor = System.Drawing.Color.FromArgb(255, 255, 128);
            this.grcPlayCounter.AppearanceCell.Options.UseBackColor = true;
            this.grcPlayCounter.AppearanceCell.Options.UseTextOptions = true;
            this.grcPlayCounter.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.grcPlayCounter.Caption = "Play Counter";
            this.grcPlayCounter.FieldName = "timesPlayed";
            this.grcPlayCounter.Name = "grcPlayCounter";
            this.grcPlayCounter.OptionsColumn.AllowEdit = false;
            this.grcPlayCounter.OptionsColumn.AllowFocus = false;
            this.grcPlayCounter.OptionsColumn.AllowMove = false;
            this.grcPlayCounter.OptionsColumn.AllowSize = false;
            this.grcPlayCounter.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcPlayCounter.OptionsColumn.FixedWidth = true;
            this.grcPlayCounter.OptionsColumn.ReadOnly = true;
            this.grcPlayCounter.OptionsFilter.AllowFilter = false;
            this.grcPlayCounter.ToolTip = "Number of times the lesson has played.";
            this.grcPlayCounter.Visible = true;
            this.grcPlayCounter.VisibleIndex = 3;
            this.grcPlayCounter.Width = 85;
            // 
            // grcStartTime
            // 
            this.grcStartTime.AppearanceCell.Options.UseTextOptions = true;
            this.grcStartTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.grcStartTime.Caption = "Start Time";
            this.grcStartTime.FieldName = "lesStartTime";
            this.grcStartTime.Name = "grcStartTime";
            this.grcStartTime.OptionsColumn.AllowEdit = false;
            this.grcStartTime.OptionsColumn.AllowFocus = false;
            this.grcStartTime.OptionsColumn.AllowSize = false;
            this.grcStartTime.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcStartTime.OptionsColumn.FixedWidth = true;
            this.grcStartTime.OptionsColumn.ReadOnly = true;
            this.grcStartTime.OptionsFilter.AllowFilter = false;
            this.grcStartTime.ToolTip = "The track position the lesson will begin playing at";
            this.grcStartTime.Visible = true;
            this.grcStartTime.VisibleIndex = 4;
            this.grcStartTime.Width = 80;
            // 
            // grcEndTime
            // 
            this.grcEndTime.AppearanceCell.Options.UseTextOptions = true;
            this.grcEndTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.grcEndTime.Caption = "End Time";
            this.grcEndTime.FieldName = "lesEndTime";
            this.grcEndTime.Name = "grcEndTime";
            this.grcEndTime.OptionsColumn.AllowEdit = false;
            this.grcEndTime.OptionsColumn.AllowFocus = false;
            this.grcEndTime.OptionsColumn.AllowSize = false;
            this.grcEndTime.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcEndTime.OptionsColumn.FixedWidth = true;
            this.grcEndTime.OptionsColumn.ReadOnly = true;
            this.grcEndTime.OptionsFilter.AllowFilter = false;
            this.grcEndTime.ToolTip = "The track position the lesson will end playing at";
            this.grcEndTime.Visible = true;
            this.grcEndTime.VisibleIndex = 5;
            // 
            // grcLessonTime
            // 
            this.grcLessonTime.AppearanceCell.Options.UseTextOptions = true;
            this.grcLessonTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.grcLessonTime.Caption = "Lesson Time";
            this.grcLessonTime.FieldName = "lesLessonTime";
            this.grcLessonTime.Name = "grcLessonTime";
            this.grcLessonTime.OptionsColumn.AllowEdit = false;
            this.grcLessonTime.OptionsColumn.AllowFocus = false;
            this.grcLessonTime.OptionsColumn.AllowSize = false;
            this.grcLessonTime.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcLessonTime.OptionsColumn.FixedWidth = true;
            this.grcLessonTime.OptionsColumn.ReadOnly = true;
            this.grcLessonTime.OptionsFilter.AllowFilter = false;
            this.grcLessonTime.ToolTip = "The total time for the lesson";
            this.grcLessonTime.Visible = true;
            this.grcLessonTime.VisibleIndex = 6;
            this.grcLessonTime.Width = 90;
            // 
            // grcPauseTime
            // 
            this.grcPauseTime.AppearanceCell.Options.UseTextOptions = true;
            this.grcPauseTime.AppearanceCell.TextOptions.HAlignment = DevExpress.Utils.HorzAlignment.Far;
            this.grcPauseTime.Caption = "Pause Time";
            this.grcPauseTime.FieldName = "lesPauseTime";
            this.grcPauseTime.Name = "grcPauseTime";
            this.grcPauseTime.OptionsColumn.AllowEdit = false;
            this.grcPauseTime.OptionsColumn.AllowFocus = false;
            this.grcPauseTime.OptionsColumn.AllowSize = false;
            this.grcPauseTime.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcPauseTime.OptionsColumn.FixedWidth = true;
            this.grcPauseTime.OptionsColumn.ReadOnly = true;
            this.grcPauseTime.OptionsFilter.AllowFilter = false;
            this.grcPauseTime.ToolTip = "The number of seconds the lesson will pause in between playing";
            this.grcPauseTime.Visible = true;
            this.grcPauseTime.VisibleIndex = 7;
            this.grcPauseTime.Width = 90;
            // 
            // repositoryItemButtonEdit1
            // 
            this.repositoryItemButtonEdit1.AutoHeight = false;
            this.repositoryItemButtonEdit1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Delete)});
            this.repositoryItemButtonEdit1.Name = "repositoryItemButtonEdit1";
            // 
            // groupControl3
            // 
            this.groupControl3.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.groupControl3.AppearanceCaption.Options.UseFont = true;
            this.groupControl3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupControl3.Location = new System.Drawing.Point(0, 0);
            this.groupControl3.Name = "groupControl3";
            this.groupControl3.Size = new System.Drawing.Size(339, 508);
            this.groupControl3.TabIndex = 0;
            this.groupControl3.Text = "Selected Lesson";
            // 
            // panelControl1
            // 
            this.panelControl1.Controls.Add(this.btnPlayPlan);
            this.panelControl1.Controls.Add(this.btnDeletePlan);
            this.panelControl1.Controls.Add(this.btnEditPlan);
            this.panelControl1.Controls.Add(this.btnPlanWizard);
            this.panelControl1.Controls.Add(this.cboLessonPlans);
            this.panelControl1.Controls.Add(this.labelControl1);
            this.panelControl1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelControl1.Location = new System.Drawing.Point(2, 22);
            this.panelControl1.Name = "panelControl1";
            this.panelControl1.Size = new System.Drawing.Size(948, 32);
            this.panelControl1.TabIndex = 2;
            // 
            // btnPlayPlan
            // 
            this.btnPlayPlan.ImageIndex = 2;
            this.btnPlayPlan.ImageList = this.imageCollection1;
            this.btnPlayPlan.Location = new System.Drawing.Point(373, 5);
            this.btnPlayPlan.Name = "btnPlayPlan";
            this.btnPlayPlan.Size = new System.Drawing.Size(81, 21);
            this.btnPlayPlan.TabIndex = 5;
            this.btnPlayPlan.Text = "Play Plan";
            this.btnPlayPlan.Click += new System.EventHandler(this.btnPlayPlan_Click);
            // 
            // imageCollection1
            // 
            this.imageCollection1.ImageStream = ((DevExpress.Utils.ImageCollectionStreamer)(resources.GetObject("imageCollection1.ImageStream")));
            this.imageCollection1.Images.SetKeyName(0, "delete16.png");
            this.imageCollection1.Images.SetKeyName(1, "pencil_edit.png");
            this.imageCollection1.Images.SetKeyName(2, "PlayerPlay16.png");
            this.imageCollection1.Images.SetKeyName(3, "wizard16.png");
            // 
            // btnDeletePlan
            // 
            this.btnDeletePlan.ImageIndex = 0;
            this.btnDeletePlan.ImageList = this.imageCollection1;
            this.btnDeletePlan.Location = new System.Drawing.Point(593, 5);
            this.btnDeletePlan.Name = "btnDeletePlan";
            this.btnDeletePlan.Size = new System.Drawing.Size(25, 21);
            this.btnDeletePlan.TabIndex = 4;
            this.btnDeletePlan.ToolTip = "Delete Selected Plan";
            this.btnDeletePlan.Click += new System.EventHandler(this.btnDeletePlan_Click);
            // 
            // btnEditPlan
            // 
            this.btnEditPlan.ImageIndex = 1;
            this.btnEditPlan.ImageList = this.imageCollection1;
            this.btnEditPlan.Location = new System.Drawing.Point(623, 5);
            this.btnEditPlan.Name = "btnEditPlan";
            this.btnEditPlan.Size = new System.Drawing.Size(25, 21);
            this.btnEditPlan.TabIndex = 3;
            this.btnEditPlan.ToolTip = "Edit selected plan";
            this.btnEditPlan.Click += new System.EventHandler(this.btnEditPlan_Click);
            // 
            // btnPlanWizard
            // 
            this.btnPlanWizard.ImageIndex = 3;
            this.btnPlanWizard.ImageList = this.imageCollection1;
            this.btnPlanWizard.Location = new System.Drawing.Point(459, 5);
            this.btnPlanWizard.Name = "btnPlanWizard";
            this.btnPlanWizard.Size = new System.Drawing.Size(128, 21);
            this.btnPlanWizard.TabIndex = 2;
            this.btnPlanWizard.Text = "New Plan Wizard";
            this.btnPlanWizard.Click += new System.EventHandler(this.btnPlanWizard_Click);
            // 
            // cboLessonPlans
            // 
            this.cboLessonPlans.Location = new System.Drawing.Point(87, 6);
            this.cboLessonPlans.Name = "cboLessonPlans";
            this.cboLessonPlans.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboLessonPlans.Properties.Columns.AddRange(new DevExpress.XtraEditors.Controls.LookUpColumnInfo[] {
            new DevExpress.XtraEditors.Controls.LookUpColumnInfo("lplDescription", "Description"),
            new DevExpress.XtraEditors.Controls.LookUpColumnInfo("lplRowID", "lplRowID", 20, DevExpress.Utils.FormatType.None, "", false, DevExpress.Utils.HorzAlignment.Default)});
            this.cboLessonPlans.Properties.DisplayMember = "lplDescription";
            this.cboLessonPlans.Properties.NullText = "";
            this.cboLessonPlans.Properties.ValueMember = "lplRowID";
            this.cboLessonPlans.Size = new System.Drawing.Size(282, 20);
            this.cboLessonPlans.TabIndex = 1;
            this.cboLessonPlans.EditValueChanged += new System.EventHandler(this.cboLessonPlans_EditValueChanged);
            // 
            // labelControl1
            // 
            this.labelControl1.Location = new System.Drawing.Point(13, 10);
            this.labelControl1.Name = "labelControl1";
            this.labelControl1.Size = new System.Drawing.Size(61, 13);
            this.labelControl1.TabIndex = 0;
            this.labelControl1.Text = "Lesson Plans";
            // 
            // frmLessonPlan
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(952, 564);
            this.Controls.Add(this.groupControl1);
            this.Name = "frmLessonPlan";
            this.Text = "Lesson Plan";
            this.Load += new System.EventHandler(this.frmLessonPlan_Load);
            ((System.ComponentModel.ISupportInitialize)(this.groupControl1)).EndInit();
            this.groupControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerControl1)).EndInit();
            this.splitContainerControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupControl2)).EndInit();
            this.groupControl2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdLessons)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grvLessons)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemCheckEdit1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemButtonEdit1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.panelControl1)).EndInit();
            this.panelControl1.ResumeLayout(false);
            this.panelControl1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.imageCollection1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboLessonPlans.Properties)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}
