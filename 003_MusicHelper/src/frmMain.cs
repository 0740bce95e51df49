/*
 * Main window that adds a title from the CD in the drive and opens the Lessons and Lesson Plans
 * forms. Adding a title looks up the artist key, then the title key, then inserts one track row
 * per CD track. Each of the two forms is created on first use, kept in a field and shown again on
 * later clicks. Closing this window sets AppObject.ExitApplication. lessonPlans_FormClosing reads
 * that flag to tell a real exit from the user closing Lesson Plans, and hides the form in the
 * second case. The Shown handler closes the splash screen.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using bizMusicHelper;
using bizMusicHelper.General;
using MusicHelper.Code;

namespace MusicHelper
{
    /// <summary>
    /// The main window: adds a title from the CD in the drive, and opens the Lessons and Lesson
    /// Plans screens, one of each, which hide rather than close until the program exits.
    /// </summary>
    public class frmMain : XtraForm
    {
        private MusicHelperDAL dal = new MusicHelperDAL();
        /// <summary>
        /// Created on first use and reused; if it exists, its title tree is reloaded after a title
        /// is added.
        /// </summary>
        private frmLesson lessons;
        /// <summary>
        /// Created on first use; until exit, lessonPlans_FormClosing turns its close into a hide.
        /// </summary>
        private frmLessonPlan lessonPlans;

        private DevExpress.XtraEditors.GroupControl grpAddTitle;
        private DevExpress.XtraEditors.LabelControl lblArtist;
        private DevExpress.XtraEditors.LabelControl lblTitle;
        private DevExpress.XtraEditors.LabelControl lblAuthor;
        private System.Windows.Forms.TextBox txtArtist;
        private System.Windows.Forms.TextBox txtTitle;
        private System.Windows.Forms.TextBox txtAuthor;
        private DevExpress.XtraEditors.SimpleButton btnAddTitle;
        private DevExpress.XtraEditors.SimpleButton btnLessons;
        private DevExpress.XtraEditors.SimpleButton btnLessonPlans;
        private DevExpress.XtraEditors.SimpleButton btnExit;

        public frmMain()
        {
            InitializeComponent();
        }

        private void frmMain_Shown(object sender, EventArgs e)
        {
            // Shown fires only on the first display, so the splash stays up until this window is
            // visible.
            frmSplash.CloseSplash();
        }

        private void frmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Once set, lessonPlans_FormClosing lets that form close instead of hiding it.
            AppObject.ExitApplication = true;
        }

        /// <summary>
        /// Stores the title with one track per track of the CD ("Track 01" ...), each with its
        /// length; a track the title already has is not added again.
        /// </summary>
        private void btnAddTitle_Click(object sender, EventArgs e)
        {
            // Only the title is required; artist and author may be blank.
            if (txtTitle.Text.Trim() == "")
            {
                XtraMessageBox.Show("Enter the title of the CD.");
                return;
            }
            // A count of zero is taken to mean no disc is in the drive.
            int tracks = CdAudio.TrackCount();
            if (tracks == 0)
            {
                XtraMessageBox.Show("There is no CD in the drive.");
                return;
            }
            // The artist key is fetched first because the title lookup takes it; the resulting
            // tmsRowID keys every track inserted below.
            string tmsRowID = dal.GetTitleRowID(txtTitle.Text.Trim(), txtAuthor.Text.Trim(), dal.ArtistGetRowID(txtArtist.Text.Trim()));
            for (int track = 1; track <= tracks; track++)
            {
                // Tracks count from 1; for example, track 3 becomes "Track 03", with its length
                // converted to a time and "3" as the last argument.
                dal.TrackInsert(tmsRowID, "Track " + track.ToString("00"), TimeHelper.ToTime(CdAudio.TrackLength(track)), track.ToString());
            }
            if (lessons != null)
            {
                lessons.LoadTitleTreeView();
            }
            XtraMessageBox.Show("\"" + txtTitle.Text.Trim() + "\" with " + tracks + " track(s) added.");
        }

        private void btnLessons_Click(object sender, EventArgs e)
        {
            if (lessons == null)
            {
                lessons = new frmLesson();
            }
            lessons.Show();
            // Show alone does not bring an already visible form to the front; Activate does.
            lessons.Activate();
        }

        private void btnLessonPlans_Click(object sender, EventArgs e)
        {
            if (lessonPlans == null)
            {
                lessonPlans = new frmLessonPlan();
                // Attached only when the form is created, so repeated clicks never add the handler
                // twice.
                lessonPlans.FormClosing += new FormClosingEventHandler(this.lessonPlans_FormClosing);
            }
            lessonPlans.Show();
            lessonPlans.Activate();
        }

        private void lessonPlans_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Until the main window starts closing, the close is cancelled and the form hidden, so
            // the same instance and its state return on the next click.
            if (!AppObject.ExitApplication)
            {
                e.Cancel = true;
                lessonPlans.Hide();
            }
        }

        private void btnExit_Click(object sender, EventArgs e)
        {
            // Goes through frmMain_FormClosing, which sets the exit flag.
            Close();
        }

        private void InitializeComponent()
        {
            this.grpAddTitle = new DevExpress.XtraEditors.GroupControl();
            this.lblArtist = new DevExpress.XtraEditors.LabelControl();
            this.lblTitle = new DevExpress.XtraEditors.LabelControl();
            this.lblAuthor = new DevExpress.XtraEditors.LabelControl();
            this.txtArtist = new System.Windows.Forms.TextBox();
            this.txtTitle = new System.Windows.Forms.TextBox();
            this.txtAuthor = new System.Windows.Forms.TextBox();
            this.btnAddTitle = new DevExpress.XtraEditors.SimpleButton();
            this.btnLessons = new DevExpress.XtraEditors.SimpleButton();
            this.btnLessonPlans = new DevExpress.XtraEditors.SimpleButton();
            this.btnExit = new DevExpress.XtraEditors.SimpleButton();
            this.grpAddTitle.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpAddTitle
            // 
            this.grpAddTitle.Controls.Add(this.lblArtist);
            this.grpAddTitle.Controls.Add(this.txtArtist);
            this.grpAddTitle.Controls.Add(this.lblTitle);
            this.grpAddTitle.Controls.Add(this.txtTitle);
            this.grpAddTitle.Controls.Add(this.lblAuthor);
            this.grpAddTitle.Controls.Add(this.txtAuthor);
            this.grpAddTitle.Controls.Add(this.btnAddTitle);
            this.grpAddTitle.Location = new System.Drawing.Point(12, 12);
            this.grpAddTitle.Name = "grpAddTitle";
            this.grpAddTitle.Size = new System.Drawing.Size(360, 150);
            this.grpAddTitle.Text = "Add Title from CD";
            // 
            // lblArtist, txtArtist, lblTitle, txtTitle, lblAuthor, txtAuthor
            // 
            this.lblArtist.Location = new System.Drawing.Point(12, 32);
            this.lblArtist.Name = "lblArtist";
            this.lblArtist.Text = "Artist:";
            this.txtArtist.Location = new System.Drawing.Point(80, 29);
            this.txtArtist.Name = "txtArtist";
            this.txtArtist.Size = new System.Drawing.Size(265, 20);
            this.txtArtist.TabIndex = 0;
            this.lblTitle.Location = new System.Drawing.Point(12, 60);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Text = "Title:";
            this.txtTitle.Location = new System.Drawing.Point(80, 57);
            this.txtTitle.Name = "txtTitle";
            this.txtTitle.Size = new System.Drawing.Size(265, 20);
            this.txtTitle.TabIndex = 1;
            this.lblAuthor.Location = new System.Drawing.Point(12, 88);
            this.lblAuthor.Name = "lblAuthor";
            this.lblAuthor.Text = "Author:";
            this.txtAuthor.Location = new System.Drawing.Point(80, 85);
            this.txtAuthor.Name = "txtAuthor";
            this.txtAuthor.Size = new System.Drawing.Size(265, 20);
            this.txtAuthor.TabIndex = 2;
            // 
            // btnAddTitle
            // 
            this.btnAddTitle.Location = new System.Drawing.Point(200, 115);
            this.btnAddTitle.Name = "btnAddTitle";
            this.btnAddTitle.Size = new System.Drawing.Size(145, 23);
            this.btnAddTitle.TabIndex = 3;
            this.btnAddTitle.Text = "Add Title from CD";
            this.btnAddTitle.Click += new System.EventHandler(this.btnAddTitle_Click);
            // 
            // btnLessons, btnLessonPlans, btnExit
            // 
            this.btnLessons.Location = new System.Drawing.Point(12, 175);
            this.btnLessons.Name = "btnLessons";
            this.btnLessons.Size = new System.Drawing.Size(110, 30);
            this.btnLessons.TabIndex = 4;
            this.btnLessons.Text = "Lessons...";
            this.btnLessons.Click += new System.EventHandler(this.btnLessons_Click);
            this.btnLessonPlans.Location = new System.Drawing.Point(137, 175);
            this.btnLessonPlans.Name = "btnLessonPlans";
            this.btnLessonPlans.Size = new System.Drawing.Size(110, 30);
            this.btnLessonPlans.TabIndex = 5;
            this.btnLessonPlans.Text = "Lesson Plans...";
            this.btnLessonPlans.Click += new System.EventHandler(this.btnLessonPlans_Click);
            this.btnExit.Location = new System.Drawing.Point(262, 175);
            this.btnExit.Name = "btnExit";
            this.btnExit.Size = new System.Drawing.Size(110, 30);
            this.btnExit.TabIndex = 6;
            this.btnExit.Text = "Exit";
            this.btnExit.Click += new System.EventHandler(this.btnExit_Click);
            // 
            // frmMain
            // 
            this.ClientSize = new System.Drawing.Size(384, 217);
            this.Controls.Add(this.grpAddTitle);
            this.Controls.Add(this.btnLessons);
            this.Controls.Add(this.btnLessonPlans);
            this.Controls.Add(this.btnExit);
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.Name = "frmMain";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "MusicHelper";
            this.Shown += new System.EventHandler(this.frmMain_Shown);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmMain_FormClosing);
            this.grpAddTitle.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
