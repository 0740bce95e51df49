/*
 * A Windows form for browsing titles and their tracks in a tree, listing the lessons of the
 * focused track in a grid and editing the focused lesson in an embedded lesson control. Load
 * places the control and fills the tree from the data layer. Focusing a track node stores its row
 * ID and entity, which the new-lesson dialog and the grid reloads reuse later. Focusing a grid row
 * loads that lesson into the control. Deletes start from the Delete key or the tree's popup menu
 * and act on the stored node.
 */
using DevExpress.XtraEditors;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using bizMusicHelper;
using bizMusicHelper.TableEntities;
using DevExpress.XtraTreeList.Nodes;

namespace MusicHelper
{
    public class frmLesson : XtraForm
    {
        /// <summary>
        /// One data-layer instance serves every query and delete on this form.
        /// </summary>
        private MusicHelperDAL dal = new MusicHelperDAL();
        /// <summary>
        /// Holds the focused track node, or a title node when a right-click stores it; null means
        /// nothing to act on.
        /// </summary>
        private TreeListNode selectedTrack = null;
        /// <summary>
        /// The focused track's row ID, read as display text; the grid reloads after adding or
        /// deleting a lesson pass it back to the data layer.
        /// </summary>
        private Object traRowID;
        private TrackEntity trackEntity;
        private LessonEntity lessonEntity;
        /// <summary>
        /// Built with the form in Update mode; Load docks it into the lesson-details group.
        /// </summary>
        private MusicHelper.Controls.ctlLesson Lesson = new MusicHelper.Controls.ctlLesson(MusicHelper.Code.EnumHelper.LessonMode.Update);

        /// <summary>
        /// Designer container for non-visual components; Dispose releases it.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private DevExpress.XtraEditors.SplitContainerControl splitContainerControl1;
        private DevExpress.XtraEditors.GroupControl groupControl1;
        private DevExpress.XtraEditors.SplitContainerControl splitContainerControl2;
        private DevExpress.XtraGrid.GridControl grdLessons;
        private DevExpress.XtraGrid.Views.Grid.GridView grvLessons;
        private DevExpress.XtraEditors.SimpleButton btnNewLesson;
        private DevExpress.XtraGrid.Columns.GridColumn grcDelete;
        private DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit repositoryItemButtonEdit1;
        private DevExpress.XtraGrid.Columns.GridColumn grcDescription;
        private DevExpress.XtraGrid.Columns.GridColumn grcStartTime;
        private DevExpress.XtraGrid.Columns.GridColumn grcEndTime;
        private DevExpress.XtraGrid.Columns.GridColumn grcPauseTime;
        private DevExpress.XtraTreeList.TreeList tlTitles;
        private DevExpress.XtraTreeList.Columns.TreeListColumn tlcDescription;
        private DevExpress.XtraTreeList.Columns.TreeListColumn tlcRowID;
        private DevExpress.XtraTreeList.Columns.TreeListColumn tlcRowType;
        private DevExpress.XtraEditors.GroupControl groupControl2;
        private DevExpress.XtraEditors.LabelControl lblTrackDescription;
        private DevExpress.XtraEditors.LabelControl labelControl1;
        private DevExpress.XtraEditors.GroupControl groupControl4;
        private DevExpress.XtraGrid.Columns.GridColumn grcLessonTime;
        private DevExpress.XtraBars.PopupMenu pmeTitles;
        private DevExpress.XtraBars.BarButtonItem bbiDeleteNode;
        private DevExpress.XtraBars.BarManager barManager1;
        private DevExpress.XtraBars.BarDockControl barDockControlTop;
        private DevExpress.XtraBars.BarDockControl barDockControlBottom;
        private DevExpress.XtraBars.BarDockControl barDockControlLeft;
        private DevExpress.XtraBars.BarDockControl barDockControlRight;
        private DevExpress.Utils.ImageCollection imageCollection1;

        public frmLesson()
        {
            InitializeComponent();
        }

        private void frmLesson_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Unless the application is exiting, the close is cancelled and the form only hidden,
            // so this instance and its state can be shown again.
            if(!Code.AppObject.ExitApplication)
            {
                e.Cancel = true;
                Hide();
            }
        }

        private void frmLesson_Load(object sender, EventArgs e)
        {
            // Same rule as at the end of the focus handler: a lesson can only be added for a
            // track.
            this.btnNewLesson.Enabled = selectedTrack != null;
            this.Lesson.trackEntity = trackEntity;
            this.Lesson.Dock = DockStyle.Fill;
            groupControl4.Controls.Add(this.Lesson);
            // The tree is filled before the label is cleared; with no track focused the label
            // stays empty.
            LoadTitleTreeView();
            lblTrackDescription.Text = "";
        }
        
        /// <summary>
        /// Rebuilds the whole tree, so clearing the nodes first keeps repeated calls from
        /// duplicating titles. Each title costs one extra track query. The rowID, description and
        /// nodeType values match the tree column FieldNames, and the handlers read them back as
        /// display text, so the "Title" and "Track" strings must stay in step.
        /// </summary>
        public void LoadTitleTreeView()
        {
            DataTable tutorials = dal.GetTutorialList();
            this.tlTitles.Nodes.Clear();
            DataTable dtTracks;
            TreeListNode titleNode;
            TreeListNode trackNode;
            String titleDescription;
            String authorDescription;
            Object titleRowID;
            Int32 row;
            Int32 tracks;
            int rows = tutorials.Rows.Count;
            // With no tutorials the tree is left empty.
            if (rows > 0)
            {
                DataRow dr;
                for (row = 0; row < rows; row++)
                {
                    dr = tutorials.Rows[row];
                    titleRowID = dr["tmsRowID"];
                    // Trailing padding is trimmed from the title before it is shown.
                    titleDescription = dr["tmsTitle"].ToString().TrimEnd();
                    authorDescription = dr["tmsAuthor"].ToString().TrimEnd();
                    titleNode = this.tlTitles.AppendNode(null, null);
                    titleNode.SetValue("rowID", titleRowID);
                    titleNode.SetValue("description", titleDescription);
                    titleNode.SetValue("nodeType", "Title");
                    dtTracks = dal.GetTitleTracks(titleRowID);
                    for (tracks = 0; tracks < dtTracks.Rows.Count; tracks++)
                    {
                        // Track nodes are appended as children of their title node.
                        trackNode = this.tlTitles.AppendNode(null, titleNode);
                        trackNode.SetValue("rowID", dtTracks.Rows[tracks]["traRowID"]);
                        trackNode.SetValue("description", dtTracks.Rows[tracks]["traDescription"].ToString());
                        trackNode.SetValue("nodeType", "Track");
                    }
                }
            }
        }

        private void btnNewLesson_Click(object sender, EventArgs e)
        {
            // The dialog receives the current track entity; only an OK result reloads the grid.
            frmNewLesson newLesson = new frmNewLesson(trackEntity);
            if (newLesson.ShowDialog(this) == DialogResult.OK)
            {
                GetLessons(traRowID);
            }
            // A form shown with ShowDialog is not disposed when it closes, so it is released here.
            newLesson.Dispose();
        }

        private void tlTitles_FocusedNodeChanged(object sender, DevExpress.XtraTreeList.FocusedNodeChangedEventArgs e)
        {
            if (e.Node != null && e.Node.GetDisplayText("nodeType") == "Track")
            {
                selectedTrack = e.Node;
                // Stored as text; later reloads and deletes pass this string on.
                traRowID = e.Node.GetDisplayText("rowID");
                GetSelectedTrack(traRowID);
                GetLessons(traRowID);
                if (trackEntity != null)
                {
                    // A track dragged to the root has no title node above it; the label then
                    // names the track alone.
                    String Title = selectedTrack.ParentNode == null ? "" : selectedTrack.ParentNode.GetDisplayText("description") + " - ";
                    Title = Title + trackEntity.traDescription;
                    this.lblTrackDescription.Text = Title;
                }
                // The grid's source is the table from GetTrackLessons; with no lessons, no row is
                // focused and the detail control is disabled.
                if (((DataTable)grdLessons.DataSource).Rows.Count == 0)
                {
                    grvLessons.FocusedRowHandle = -1;
                    Lesson.SetControlState(false);
                }
            }
            else
            {
                // Any other node, or none, clears the grid, the detail control and the stored
                // track.
                grdLessons.DataSource = null;
                grvLessons.FocusedRowHandle = -1;
                Lesson.SetControlState(false);
                selectedTrack = null;
                trackEntity = null;
            }
            this.btnNewLesson.Enabled = selectedTrack != null;
        }

        /// <summary>
        /// Replaces the cached track entity with the one for this row ID.
        /// </summary>
        private void GetSelectedTrack(object traRowID)
        {
            trackEntity = dal.TrackGetOne(traRowID);
        }

        /// <summary>
        /// Replaces the grid's source with this track's lessons.
        /// </summary>
        public void GetLessons(Object traRowID)
        {
            grdLessons.DataSource = dal.GetTrackLessons(traRowID);
        }

        private void grvLessons_RowCellClick(object sender, DevExpress.XtraGrid.Views.Grid.RowCellClickEventArgs e)
        {
            // Negative handles are not data rows here and are ignored.
            if (e.RowHandle >= 0)
            {
                // Matches the column's Name as set in InitializeComponent.
                if (e.Column.Name == "grcDelete")
                {
                    DataRow row = grvLessons.GetDataRow(e.RowHandle);
                    if (XtraMessageBox.Show("Delete selected lesson, are you sure?", "Delete",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question,
                        MessageBoxDefaultButton.Button2) == DialogResult.Yes)
                    {
                        dal.DeleteLesson(row["lesRowID"]);
                        // Reloads the grid from the data layer so the deleted lesson disappears;
                        // with none left, the lesson panel is disabled as for a track without any.
                        GetLessons(traRowID);
                        if (((DataTable)grdLessons.DataSource).Rows.Count == 0)
                        {
                            grvLessons.FocusedRowHandle = -1;
                            Lesson.SetControlState(false);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Only a real row loads a lesson; handle -1, used when the grid is emptied, leaves the
        /// detail control alone.
        /// </summary>
        private void grvLessons_FocusedRowChanged(object sender, DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs e)
        {
            if (e.FocusedRowHandle >= 0)
            {
                DataRow row = grvLessons.GetDataRow(e.FocusedRowHandle);
                // The lesson is fetched by row ID and shown in Update mode with the current track
                // entity.
                lessonEntity = dal.GetLesson(row["lesRowID"].ToString());
                Lesson.LoadLesson(MusicHelper.Code.EnumHelper.LessonMode.Update, trackEntity, lessonEntity);
            }
        }

        private void tlTitles_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Delete)
            {
                DeleteTreeNode();
            }
        }

        private void DeleteTreeNode()
        {
            // With nothing stored, such as after a title was focused by keyboard, Delete does
            // nothing.
            if (selectedTrack != null)
            {
                String nodeType = selectedTrack.GetDisplayText("nodeType");
                String msg;
                if (nodeType == "Track")
                {
                    msg = "Delete Track " + selectedTrack.GetDisplayText("description") + ", and all it's lesson(s)?";
                    if (XtraMessageBox.Show(msg, "Delete",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        String RowID = selectedTrack.GetDisplayText("rowID");
                        dal.TrackDelete(RowID);
                        // Removes the node from the tree directly, without rebuilding it from the
                        // data layer.
                        tlTitles.DeleteNode(selectedTrack);
                        selectedTrack = null;
                        // Clearing focus raises the focus handler's else branch, which empties the
                        // grid and disables the lesson control.
                        tlTitles.SetFocusedNode(null);
                    }
                }
                else if (nodeType == "Title")
                {
                    msg = "Delete Title " + selectedTrack.GetDisplayText("description") + ", and all it's track(s) and lesson(s)?";
                    if (XtraMessageBox.Show(msg, "Delete",
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        String RowID = selectedTrack.GetDisplayText("rowID");
                        dal.TitleMasterDelete(RowID);
                        // Removes the focused node, which the right-click handler made the stored
                        // node.
                        tlTitles.DeleteNode(tlTitles.FocusedNode);
                        selectedTrack = null;
                        tlTitles.SetFocusedNode(null);
                    }
                }
            }
        }

        /// <summary>
        /// The popup's Delete item and the Delete key share the same path.
        /// </summary>
        private void bbiDeleteNode_ItemClick(object sender, DevExpress.XtraBars.ItemClickEventArgs e)
        {
            this.DeleteTreeNode();
        }

        private void tlTitles_MouseUp(object sender, MouseEventArgs e)
        {
            DevExpress.XtraTreeList.TreeList tree = sender as DevExpress.XtraTreeList.TreeList;
            // Only a plain right-click while the tree is in its regular state opens the menu.
            if (e.Button == MouseButtons.Right && Control.ModifierKeys == Keys.None &&
                        tree.State == DevExpress.XtraTreeList.TreeListState.Regular)
            {
                DevExpress.XtraTreeList.TreeListHitInfo info = tree.CalcHitInfo(new Point(e.X, e.Y));
                if (info.HitInfoType == DevExpress.XtraTreeList.HitInfoType.Cell)
                {
                    // Moves focus to the clicked node, then stores it. Moving focus raises
                    // FocusedNodeChanged, which forgets a title node; Delete acts on the stored node.
                    tree.FocusedNode = info.Node;
                    selectedTrack = tree.FocusedNode;
                    this.pmeTitles.ShowPopup(Control.MousePosition);
                }
                else if (info.HitInfoType == DevExpress.XtraTreeList.HitInfoType.Empty)
                {
                    this.pmeTitles.ShowPopup(Control.MousePosition);
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer layout: it creates the tree, grid, groups and popup menu and wires every event
        /// handler above. The grid column FieldNames must match the lesson table's columns, and the
        /// tree's DragNodes option allows the root-level tracks the label logic allows for.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLesson));
            this.splitContainerControl1 = new DevExpress.XtraEditors.SplitContainerControl();
            this.groupControl1 = new DevExpress.XtraEditors.GroupControl();
            this.tlTitles = new DevExpress.XtraTreeList.TreeList();
            this.tlcDescription = new DevExpress.XtraTreeList.Columns.TreeListColumn();
            this.tlcRowID = new DevExpress.XtraTreeList.Columns.TreeListColumn();
            this.tlcRowType = new DevExpress.XtraTreeList.Columns.TreeListColumn();
            this.splitContainerControl2 = new DevExpress.XtraEditors.SplitContainerControl();
            this.grdLessons = new DevExpress.XtraGrid.GridControl();
            this.grvLessons = new DevExpress.XtraGrid.Views.Grid.GridView();
            this.grcDelete = new DevExpress.XtraGrid.Columns.GridColumn();
            this.repositoryItemButtonEdit1 = new DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit();
            this.grcDescription = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcStartTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcEndTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcPauseTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.grcLessonTime = new DevExpress.XtraGrid.Columns.GridColumn();
            this.groupControl4 = new DevExpress.XtraEditors.GroupControl();
            this.groupControl2 = new DevExpress.XtraEditors.GroupControl();
            this.btnNewLesson = new DevExpress.XtraEditors.SimpleButton();
            this.imageCollection1 = new DevExpress.Utils.ImageCollection(this.components);
            this.lblTrackDescription = new DevExpress.XtraEditors.LabelControl();
            this.labelControl1 = new DevExpress.XtraEditors.LabelControl();
            this.pmeTitles = new DevExpress.XtraBars.PopupMenu(this.components);
            this.bbiDeleteNode = new DevExpress.XtraBars.BarButtonItem();
            this.barManager1 = new DevExpress.XtraBars.BarManager(this.components);
            this.barDockControlTop = new DevExpress.XtraBars.BarDockControl();
            this.barDockControlBottom = new DevExpress.XtraBars.BarDockControl();
            this.barDockControlLeft = new DevExpress.XtraBars.BarDockControl();
            this.barDockControlRight = new DevExpress.XtraBars.BarDockControl();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerControl1)).BeginInit();
            this.splitContainerControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl1)).BeginInit();
            this.groupControl1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.tlTitles)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerControl2)).BeginInit();
            this.splitContainerControl2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.grdLessons)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.grvLessons)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemButtonEdit1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl4)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl2)).BeginInit();
            this.groupControl2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.imageCollection1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pmeTitles)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.barManager1)).BeginInit();
            this.SuspendLayout();
            // 
            // splitContainerControl1
            // 
            this.splitContainerControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerControl1.Location = new System.Drawing.Point(0, 0);
            this.splitContainerControl1.Name = "splitContainerControl1";
            this.splitContainerControl1.Panel1.Controls.Add(this.groupControl1);
            this.splitContainerControl1.Panel1.Text = "Panel1";
            this.splitContainerControl1.Panel2.Controls.Add(this.splitContainerControl2);
            this.splitContainerControl1.Panel2.Controls.Add(this.groupControl2);
            this.splitContainerControl1.Panel2.Text = "Panel2";
            this.splitContainerControl1.Size = new System.Drawing.Size(1016, 609);
            this.splitContainerControl1.SplitterPosition = 255;
            this.splitContainerControl1.TabIndex = 0;
            this.splitContainerControl1.Text = "splitContainerControl1";
            // 
            // groupControl1
            // 
            this.groupControl1.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.groupControl1.AppearanceCaption.Options.UseFont = true;
            this.groupControl1.Controls.Add(this.tlTitles);
            this.groupControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupControl1.Location = new System.Drawing.Point(0, 0);
            this.groupControl1.Name = "groupControl1";
            this.groupControl1.Size = new System.Drawing.Size(255, 609);
            this.groupControl1.TabIndex = 1;
            this.groupControl1.Text = "1. Titles && Tracks";
            // 
            // tlTitles
            // 
            this.tlTitles.Columns.AddRange(new DevExpress.XtraTreeList.Columns.TreeListColumn[] {
            this.tlcDescription,
            this.tlcRowID,
            this.tlcRowType});
            this.tlTitles.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tlTitles.Location = new System.Drawing.Point(2, 22);
            this.tlTitles.Name = "tlTitles";
            this.tlTitles.OptionsBehavior.DragNodes = true;
            this.tlTitles.OptionsBehavior.Editable = false;
            this.tlTitles.OptionsSelection.InvertSelection = true;
            this.tlTitles.OptionsSelection.UseIndicatorForSelection = true;
            this.tlTitles.OptionsView.ShowColumns = false;
            this.tlTitles.OptionsView.ShowHorzLines = false;
            this.tlTitles.OptionsView.ShowIndicator = false;
            this.tlTitles.OptionsView.ShowVertLines = false;
            this.tlTitles.Size = new System.Drawing.Size(251, 585);
            this.tlTitles.TabIndex = 0;
            this.tlTitles.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tlTitles_MouseUp);
            this.tlTitles.KeyDown += new System.Windows.Forms.KeyEventHandler(this.tlTitles_KeyDown);
            this.tlTitles.FocusedNodeChanged += new DevExpress.XtraTreeList.FocusedNodeChangedEventHandler(this.tlTitles_FocusedNodeChanged);
            // 
            // tlcDescription
            // 
            this.tlcDescription.Caption = "Description";
            this.tlcDescription.FieldName = "description";
            this.tlcDescription.Name = "tlcDescription";
            this.tlcDescription.Visible = true;
            this.tlcDescription.VisibleIndex = 0;
            // 
            // tlcRowID
            // 
            this.tlcRowID.Caption = "rowID";
            this.tlcRowID.FieldName = "rowID";
            this.tlcRowID.Name = "tlcRowID";
            // 
            // tlcRowType
            // 
            this.tlcRowType.Caption = "nodeType";
            this.tlcRowType.FieldName = "nodeType";
            this.tlcRowType.Name = "tlcRowType";
            // 
            // splitContainerControl2
            // 
            this.splitContainerControl2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerControl2.FixedPanel = DevExpress.XtraEditors.SplitFixedPanel.Panel2;
            this.splitContainerControl2.Location = new System.Drawing.Point(0, 59);
            this.splitContainerControl2.Name = "splitContainerControl2";
            this.splitContainerControl2.Panel1.Controls.Add(this.grdLessons);
            this.splitContainerControl2.Panel1.Text = "Panel1";
            this.splitContainerControl2.Panel2.Controls.Add(this.groupControl4);
            this.splitContainerControl2.Panel2.Text = "Panel2";
            this.splitContainerControl2.Size = new System.Drawing.Size(755, 550);
            this.splitContainerControl2.SplitterPosition = 344;
            this.splitContainerControl2.TabIndex = 0;
            this.splitContainerControl2.Text = "splitContainerControl2";
            // 
            // grdLessons
            // 
            this.grdLessons.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grdLessons.Location = new System.Drawing.Point(0, 0);
            this.grdLessons.MainView = this.grvLessons;
            this.grdLessons.Name = "grdLessons";
            this.grdLessons.RepositoryItems.AddRange(new DevExpress.XtraEditors.Repository.RepositoryItem[] {
            this.repositoryItemButtonEdit1});
            this.grdLessons.Size = new System.Drawing.Size(405, 550);
            this.grdLessons.TabIndex = 1;
            this.grdLessons.ViewCollection.AddRange(new DevExpress.XtraGrid.Views.Base.BaseView[] {
            this.grvLessons});
            // 
            // grvLessons
            // 
            this.grvLessons.Columns.AddRange(new DevExpress.XtraGrid.Columns.GridColumn[] {
            this.grcDelete,
            this.grcDescription,
            this.grcStartTime,
            this.grcEndTime,
            this.grcPauseTime,
            this.grcLessonTime});
            this.grvLessons.GridControl = this.grdLessons;
            this.grvLessons.Name = "grvLessons";
            this.grvLessons.OptionsFilter.AllowColumnMRUFilterList = false;
            this.grvLessons.OptionsFilter.AllowFilterEditor = false;
            this.grvLessons.OptionsFilter.AllowMRUFilterList = false;
            this.grvLessons.OptionsView.ShowGroupPanel = false;
            this.grvLessons.OptionsView.ShowIndicator = false;
            this.grvLessons.FocusedRowChanged += new DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventHandler(this.grvLessons_FocusedRowChanged);
            this.grvLessons.RowCellClick += new DevExpress.XtraGrid.Views.Grid.RowCellClickEventHandler(this.grvLessons_RowCellClick);
            // 
            // grcDelete
            // 
            this.grcDelete.Caption = "gridColumn1";
            this.grcDelete.ColumnEdit = this.repositoryItemButtonEdit1;
            this.grcDelete.Name = "grcDelete";
            this.grcDelete.OptionsColumn.AllowEdit = false;
            this.grcDelete.OptionsColumn.AllowFocus = false;
            this.grcDelete.OptionsColumn.AllowGroup = DevExpress.Utils.DefaultBoolean.False;
            this.grcDelete.OptionsColumn.AllowSize = false;
            this.grcDelete.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcDelete.OptionsColumn.FixedWidth = true;
            this.grcDelete.OptionsColumn.ReadOnly = true;
            this.grcDelete.OptionsColumn.ShowCaption = false;
            this.grcDelete.ShowButtonMode = DevExpress.XtraGrid.Views.Base.ShowButtonModeEnum.ShowAlways;
            this.grcDelete.Visible = true;
            this.grcDelete.VisibleIndex = 0;
            this.grcDelete.Width = 22;
            // 
            // repositoryItemButtonEdit1
            // 
            this.repositoryItemButtonEdit1.AutoHeight = false;
            this.repositoryItemButtonEdit1.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Right)});
            this.repositoryItemButtonEdit1.Name = "repositoryItemButtonEdit1";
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
            this.grcDescription.Visible = true;
            this.grcDescription.VisibleIndex = 1;
            this.grcDescription.Width = 80;
            // 
            // grcStartTime
            // 
            this.grcStartTime.Caption = "Start Time";
            this.grcStartTime.FieldName = "lesStartTime";
            this.grcStartTime.Name = "grcStartTime";
            this.grcStartTime.OptionsColumn.AllowEdit = false;
            this.grcStartTime.OptionsColumn.AllowFocus = false;
            this.grcStartTime.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcStartTime.OptionsColumn.FixedWidth = true;
            this.grcStartTime.OptionsColumn.ReadOnly = true;
            this.grcStartTime.OptionsFilter.AllowFilter = false;
            this.grcStartTime.ToolTip = "The track position the lesson will begin playing at";
            this.grcStartTime.Visible = true;
            this.grcStartTime.VisibleIndex = 2;
            // 
            // grcEndTime
            // 
            this.grcEndTime.Caption = "End Time";
            this.grcEndTime.FieldName = "lesEndTime";
            this.grcEndTime.Name = "grcEndTime";
            this.grcEndTime.OptionsColumn.AllowEdit = false;
            this.grcEndTime.OptionsColumn.AllowFocus = false;
            this.grcEndTime.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcEndTime.OptionsColumn.FixedWidth = true;
            this.grcEndTime.OptionsColumn.ReadOnly = true;
            this.grcEndTime.OptionsFilter.AllowFilter = false;
            this.grcEndTime.ToolTip = "The track position the lesson will end playing at";
            this.grcEndTime.Visible = true;
            this.grcEndTime.VisibleIndex = 3;
            // 
            // grcPauseTime
            // 
            this.grcPauseTime.Caption = "Pause Time";
            this.grcPauseTime.FieldName = "lesPauseTime";
            this.grcPauseTime.Name = "grcPauseTime";
            this.grcPauseTime.OptionsColumn.AllowEdit = false;
            this.grcPauseTime.OptionsColumn.AllowFocus = false;
            this.grcPauseTime.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcPauseTime.OptionsColumn.FixedWidth = true;
            this.grcPauseTime.OptionsColumn.ReadOnly = true;
            this.grcPauseTime.OptionsFilter.AllowFilter = false;
            this.grcPauseTime.ToolTip = "The number of seconds the lesson will pause in between playing";
            this.grcPauseTime.Visible = true;
            this.grcPauseTime.VisibleIndex = 4;
            this.grcPauseTime.Width = 90;
            // 
            // grcLessonTime
            // 
            this.grcLessonTime.Caption = "Lesson Time";
            this.grcLessonTime.FieldName = "lesLessonTime";
            this.grcLessonTime.Name = "grcLessonTime";
            this.grcLessonTime.OptionsColumn.AllowEdit = false;
            this.grcLessonTime.OptionsColumn.AllowFocus = false;
            this.grcLessonTime.OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False;
            this.grcLessonTime.OptionsColumn.FixedWidth = true;
            this.grcLessonTime.OptionsColumn.ReadOnly = true;
            this.grcLessonTime.OptionsFilter.AllowFilter = false;
            this.grcLessonTime.ToolTip = "The total time for the lesson";
            this.grcLessonTime.Visible = true;
            this.grcLessonTime.VisibleIndex = 5;
            this.grcLessonTime.Width = 90;
            // 
            // groupControl4
            // 
            this.groupControl4.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.groupControl4.AppearanceCaption.Options.UseFont = true;
            this.groupControl4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupControl4.Location = new System.Drawing.Point(0, 0);
            this.groupControl4.Name = "groupControl4";
            this.groupControl4.Size = new System.Drawing.Size(344, 550);
            this.groupControl4.TabIndex = 3;
            this.groupControl4.Text = "3. Lesson Details";
            // 
            // groupControl2
            // 
            this.groupControl2.AppearanceCaption.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.groupControl2.AppearanceCaption.Options.UseFont = true;
            this.groupControl2.Controls.Add(this.btnNewLesson);
            this.groupControl2.Controls.Add(this.lblTrackDescription);
            this.groupControl2.Controls.Add(this.labelControl1);
            this.groupControl2.Dock = System.Windows.Forms.DockStyle.Top;
            this.groupControl2.Location = new System.Drawing.Point(0, 0);
            this.groupControl2.Name = "groupControl2";
            this.groupControl2.Size = new System.Drawing.Size(755, 59);
            this.groupControl2.TabIndex = 2;
            this.groupControl2.Text = "2. Lessons for Selected Track";
            // 
            // btnNewLesson
            // 
            this.btnNewLesson.ImageIndex = 0;
            this.btnNewLesson.ImageList = this.imageCollection1;
            this.btnNewLesson.Location = new System.Drawing.Point(25, 27);
            this.btnNewLesson.Name = "btnNewLesson";
            this.btnNewLesson.Size = new System.Drawing.Size(99, 23);
            this.btnNewLesson.TabIndex = 1;
            this.btnNewLesson.Text = "New Lesson...";
            this.btnNewLesson.Click += new System.EventHandler(this.btnNewLesson_Click);
            // 
            // imageCollection1
            // 
            this.imageCollection1.ImageStream = ((DevExpress.Utils.ImageCollectionStreamer)(resources.GetObject("imageCollection1.ImageStream")));
            this.imageCollection1.Images.SetKeyName(0, "new16.png");
            // 
            // lblTrackDescription
            // 
            this.lblTrackDescription.Appearance.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblTrackDescription.Appearance.Options.UseFont = true;
            this.lblTrackDescription.Location = new System.Drawing.Point(197, 31);
            this.lblTrackDescription.Name = "lblTrackDescription";
            this.lblTrackDescription.Size = new System.Drawing.Size(77, 13);
            this.lblTrackDescription.TabIndex = 1;
            this.lblTrackDescription.Text = "lblDescription";
            // 
            // labelControl1
            // 
            this.labelControl1.Location = new System.Drawing.Point(133, 31);
            this.labelControl1.Name = "labelControl1";
            this.labelControl1.Size = new System.Drawing.Size(57, 13);
            this.labelControl1.TabIndex = 0;
            this.labelControl1.Text = "Description:";
            // 
            // pmeTitles
            // 
            this.pmeTitles.LinksPersistInfo.AddRange(new DevExpress.XtraBars.LinkPersistInfo[] {
            new DevExpress.XtraBars.LinkPersistInfo(this.bbiDeleteNode)});
            this.pmeTitles.Manager = this.barManager1;
            this.pmeTitles.Name = "pmeTitles";
            // 
            // bbiDeleteNode
            // 
            this.bbiDeleteNode.Caption = "Delete";
            this.bbiDeleteNode.Id = 0;
            this.bbiDeleteNode.Name = "bbiDeleteNode";
            this.bbiDeleteNode.ItemClick += new DevExpress.XtraBars.ItemClickEventHandler(this.bbiDeleteNode_ItemClick);
            // 
            // barManager1
            // 
            this.barManager1.DockControls.Add(this.barDockControlTop);
            this.barManager1.DockControls.Add(this.barDockControlBottom);
            this.barManager1.DockControls.Add(this.barDockControlLeft);
            this.barManager1.DockControls.Add(this.barDockControlRight);
            this.barManager1.Form = this;
            this.barManager1.Items.AddRange(new DevExpress.XtraBars.BarItem[] {
            this.bbiDeleteNode});
            this.barManager1.MaxItemId = 1;
            // 
            // frmLesson
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1016, 609);
            this.Controls.Add(this.splitContainerControl1);
            this.Controls.Add(this.barDockControlLeft);
            this.Controls.Add(this.barDockControlRight);
            this.Controls.Add(this.barDockControlBottom);
            this.Controls.Add(this.barDockControlTop);
            this.Name = "frmLesson";
            this.Text = "Lessons";
            this.Load += new System.EventHandler(this.frmLesson_Load);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmLesson_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerControl1)).EndInit();
            this.splitContainerControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupControl1)).EndInit();
            this.groupControl1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.tlTitles)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerControl2)).EndInit();
            this.splitContainerControl2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.grdLessons)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.grvLessons)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.repositoryItemButtonEdit1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl4)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupControl2)).EndInit();
            this.groupControl2.ResumeLayout(false);
            this.groupControl2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.imageCollection1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pmeTitles)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.barManager1)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
