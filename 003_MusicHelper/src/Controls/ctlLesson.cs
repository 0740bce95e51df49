/*
 * Edits, stores and plays one lesson, a section of a CD track given by a start and an end time.
 * LoadLesson fills the boxes and sets the mode. Play checks the times through GetTimes and starts
 * CdAudio, and tmrPlayer then polls the device every 200 ms. In a cycle begun by StartLessonCycle,
 * the end of playing hands over to tmrPause, whose tick raises LessonCycleDone; StopPlayer cancels
 * either stage. btnSave writes the boxes into a new or the loaded lesson and stores it through
 * MusicHelperDAL.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using bizMusicHelper;
using bizMusicHelper.General;
using bizMusicHelper.TableEntities;
using MusicHelper.Code;

namespace MusicHelper.Controls
{
    /// <summary>
    /// Shows a lesson of a track and plays its section on the CD. In New and Update mode the lesson
    /// is edited and stored; in Lesson mode it is read-only and StartLessonCycle plays it once,
    /// waits its pause and raises LessonCycleDone.
    /// </summary>
    public class ctlLesson : UserControl
    {
        private EnumHelper.LessonMode mode;
        /// <summary>
        /// The lesson last given to LoadLesson, which Update mode saves. It is null while the
        /// control is disabled.
        /// </summary>
        private LessonEntity lessonEntity;
        private MusicHelperDAL dal = new MusicHelperDAL();
        /// <summary>
        /// True from a successful StartLessonCycle until its pause ends or StopPlayer runs. Only
        /// then does the end of playing lead on to the pause and LessonCycleDone.
        /// </summary>
        private bool inCycle;
        private int pauseSeconds;
        /// <summary>
        /// Its traNumber is the CD track that is played, and its traRowID links a new lesson to the
        /// track.
        /// </summary>
        public TrackEntity trackEntity;
        public event EventHandler LessonCycleDone;

        private System.ComponentModel.IContainer components = null;
        private DevExpress.XtraEditors.LabelControl lblDescription;
        private DevExpress.XtraEditors.LabelControl lblStartTime;
        private DevExpress.XtraEditors.LabelControl lblEndTime;
        private DevExpress.XtraEditors.LabelControl lblPauseTime;
        private DevExpress.XtraEditors.LabelControl lblLessonTime;
        private DevExpress.XtraEditors.LabelControl lblNotes;
        private DevExpress.XtraEditors.LabelControl lblPosition;
        private System.Windows.Forms.TextBox txtDescription;
        private System.Windows.Forms.TextBox txtStartTime;
        private System.Windows.Forms.TextBox txtEndTime;
        private System.Windows.Forms.TextBox txtPauseTime;
        private System.Windows.Forms.TextBox txtLessonTime;
        private System.Windows.Forms.TextBox txtNotes;
        private DevExpress.XtraEditors.SimpleButton btnPlay;
        private DevExpress.XtraEditors.SimpleButton btnStop;
        private DevExpress.XtraEditors.SimpleButton btnSave;
        private System.Windows.Forms.Timer tmrPlayer;
        private System.Windows.Forms.Timer tmrPause;

        public ctlLesson(EnumHelper.LessonMode mode)
        {
            InitializeComponent();
            this.mode = mode;
            SetMode();
            SetControlState(false);
        }

        /// <summary>
        /// Disabled, the control shows no lesson.
        /// </summary>
        public void SetControlState(bool enabled)
        {
            // Disabling stops any playing or pause first, so no LessonCycleDone follows, and
            // forgets the lesson. Clearing the start and end boxes also blanks the lesson time
            // through txtTime_TextChanged.
            if (!enabled)
            {
                StopPlayer();
                lessonEntity = null;
                txtDescription.Text = txtStartTime.Text = txtEndTime.Text = txtPauseTime.Text = txtNotes.Text = "";
            }
            foreach (Control control in Controls)
            {
                control.Enabled = enabled;
            }
        }

        public void LoadLesson(EnumHelper.LessonMode mode, TrackEntity track, LessonEntity lesson)
        {
            // Ends whatever the previous lesson was playing before the fields change. The lesson
            // must not be null. Its lesson time is not read; the box is recomputed once the start
            // and end boxes are filled.
            StopPlayer();
            this.mode = mode;
            trackEntity = track;
            lessonEntity = lesson;
            SetMode();
            SetControlState(true);
            txtDescription.Text = lesson.lesDescription;
            txtStartTime.Text = lesson.lesStartTime;
            txtEndTime.Text = lesson.lesEndTime;
            txtPauseTime.Text = lesson.lesPauseTime;
            txtNotes.Text = lesson.lesNotes;
        }

        /// <summary>
        /// Plays the lesson's section, waits pauseSeconds, then raises LessonCycleDone.
        /// </summary>
        public void StartLessonCycle(int pauseSeconds)
        {
            // Play begins with StopPlayer, which clears inCycle, so the flag is set from Play's
            // result afterwards. When playing fails, a message is shown and the cycle ends here
            // without LessonCycleDone.
            this.pauseSeconds = pauseSeconds;
            inCycle = Play();
        }

        /// <summary>
        /// Stops the playing and the pause; no LessonCycleDone follows.
        /// </summary>
        public void StopPlayer()
        {
            inCycle = false;
            tmrPause.Stop();
            // The device is told to stop only while tmrPlayer runs, that is while this control's
            // section plays. A pause has nothing on the device to stop.
            if (tmrPlayer.Enabled)
            {
                tmrPlayer.Stop();
                CdAudio.Stop();
                lblPosition.Text = "Stopped";
            }
        }

        private void SetMode()
        {
            // Lesson mode hides Play and Save but keeps Stop, so there a section plays only
            // through StartLessonCycle.
            bool edit = mode != EnumHelper.LessonMode.Lesson;
            txtDescription.ReadOnly = txtStartTime.ReadOnly = txtEndTime.ReadOnly = txtPauseTime.ReadOnly = txtNotes.ReadOnly = !edit;
            btnSave.Visible = btnPlay.Visible = edit;
        }

        /// <summary>
        /// Start and end in seconds within the track; false, with a message, unless the end
        /// follows the start.
        /// </summary>
        private bool GetTimes(out int start, out int end)
        {
            start = TimeHelper.ToSeconds(txtStartTime.Text);
            end = TimeHelper.ToSeconds(txtEndTime.Text);
            // A bad end gives -1 and so fails end <= start as well. For example, "1:30" and "2:05"
            // give 90 and 125 and pass. "2:5" is no time, because the seconds need two digits.
            if (start < 0 || end <= start)
            {
                XtraMessageBox.Show("Enter the start and end time as mm:ss, the end after the start.", "Lesson",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            return true;
        }

        private bool Play()
        {
            int start, end;
            StopPlayer();
            if (!GetTimes(out start, out end))
            {
                return false;
            }
            // CdAudio.Play also refuses when there is no disc, when the track is missing, or when
            // the start lies past the track's end; an end past the track is cut to the track's
            // length.
            if (trackEntity == null || !CdAudio.Play(trackEntity.traNumber, start, end))
            {
                XtraMessageBox.Show("The lesson can't be played: put the title's CD in the drive.", "Play",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return false;
            }
            lblPosition.Text = "Playing";
            tmrPlayer.Start();
            return true;
        }

        private void tmrPlayer_Tick(object sender, EventArgs e)
        {
            // While the device still plays, each tick shows the position. The first tick that
            // finds the device stopped, at the section's end or otherwise, ends the polling.
            if (CdAudio.IsPlaying())
            {
                lblPosition.Text = "Playing track " + trackEntity.traNumber + " at " + TimeHelper.ToTime(CdAudio.Position());
                return;
            }
            tmrPlayer.Stop();
            lblPosition.Text = "Stopped";
            if (inCycle)
            {
                // Timer.Interval must be above zero, so a zero or negative pause skips the pause
                // timer and finishes the cycle at once. A pause of 3, for example, sets the
                // interval to 3000 ms.
                if (pauseSeconds > 0)
                {
                    lblPosition.Text = "Pause";
                    tmrPause.Interval = pauseSeconds * 1000;
                    tmrPause.Start();
                }
                else
                {
                    tmrPause_Tick(sender, e);
                }
            }
        }

        private void tmrPause_Tick(object sender, EventArgs e)
        {
            // The Forms timer repeats, so it is stopped to make it fire once. inCycle is cleared
            // before the event, so a handler that starts the next cycle keeps its own flag.
            tmrPause.Stop();
            inCycle = false;
            lblPosition.Text = "Stopped";
            if (LessonCycleDone != null)
            {
                LessonCycleDone(this, EventArgs.Empty);
            }
        }

        private void btnPlay_Click(object sender, EventArgs e)
        {
            // Plays outside a cycle: inCycle stays false, so no pause follows the end of playing.
            Play();
        }

        private void btnStop_Click(object sender, EventArgs e)
        {
            StopPlayer();
        }

        /// <summary>
        /// A new lesson is added to the track, and the dialog hosting the control closes with OK;
        /// an existing one is updated.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            int start, end;
            if (txtDescription.Text.Trim() == "")
            {
                XtraMessageBox.Show("Enter a description of the lesson.", "Lesson",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }
            if (!GetTimes(out start, out end))
            {
                return;
            }
            // Times are stored as ToTime writes them, so "1:30" is saved as "01:30". The lesson
            // time is end minus start: 125 - 90 = 35, stored as "00:35". The pause text is stored
            // as typed, only trimmed.
            LessonEntity lesson = mode == EnumHelper.LessonMode.New ? new LessonEntity() : lessonEntity;
            lesson.lesDescription = txtDescription.Text.Trim();
            lesson.lesNotes = txtNotes.Text;
            lesson.lesStartTime = TimeHelper.ToTime(start);
            lesson.lesEndTime = TimeHelper.ToTime(end);
            lesson.lesPauseTime = txtPauseTime.Text.Trim();
            lesson.lesLessonTime = TimeHelper.ToTime(end - start);
            if (mode == EnumHelper.LessonMode.New)
            {
                lesson.lestraRowID = trackEntity.traRowID;
                dal.InsertLesson(lesson);
                // Setting DialogResult on a form shown modally closes it, which ends the dialog
                // after the insert.
                FindForm().DialogResult = DialogResult.OK;
            }
            else
            {
                dal.SaveLesson(lesson);
            }
        }

        private void txtTime_TextChanged(object sender, EventArgs e)
        {
            int start = TimeHelper.ToSeconds(txtStartTime.Text);
            int end = TimeHelper.ToSeconds(txtEndTime.Text);
            // Both time boxes share this handler. The lesson time shows only while both boxes
            // parse and the end comes after the start.
            txtLessonTime.Text = start >= 0 && end > start ? TimeHelper.ToTime(end - start) : "";
        }

        protected override void Dispose(bool disposing)
        {
            // components holds the two timers, so they are disposed together with the control.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lblDescription = new DevExpress.XtraEditors.LabelControl();
            this.lblStartTime = new DevExpress.XtraEditors.LabelControl();
            this.lblEndTime = new DevExpress.XtraEditors.LabelControl();
            this.lblPauseTime = new DevExpress.XtraEditors.LabelControl();
            this.lblLessonTime = new DevExpress.XtraEditors.LabelControl();
            this.lblNotes = new DevExpress.XtraEditors.LabelControl();
            this.lblPosition = new DevExpress.XtraEditors.LabelControl();
            this.txtDescription = new System.Windows.Forms.TextBox();
            this.txtStartTime = new System.Windows.Forms.TextBox();
            this.txtEndTime = new System.Windows.Forms.TextBox();
            this.txtPauseTime = new System.Windows.Forms.TextBox();
            this.txtLessonTime = new System.Windows.Forms.TextBox();
            this.txtNotes = new System.Windows.Forms.TextBox();
            this.btnPlay = new DevExpress.XtraEditors.SimpleButton();
            this.btnStop = new DevExpress.XtraEditors.SimpleButton();
            this.btnSave = new DevExpress.XtraEditors.SimpleButton();
            this.tmrPlayer = new System.Windows.Forms.Timer(this.components);
            this.tmrPause = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();
            // 
            // labels
            // 
            this.lblDescription.Location = new System.Drawing.Point(10, 13);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Text = "Description:";
            this.lblStartTime.Location = new System.Drawing.Point(10, 41);
            this.lblStartTime.Name = "lblStartTime";
            this.lblStartTime.Text = "Start Time:";
            this.lblEndTime.Location = new System.Drawing.Point(10, 69);
            this.lblEndTime.Name = "lblEndTime";
            this.lblEndTime.Text = "End Time:";
            this.lblPauseTime.Location = new System.Drawing.Point(10, 97);
            this.lblPauseTime.Name = "lblPauseTime";
            this.lblPauseTime.Text = "Pause (sec.):";
            this.lblLessonTime.Location = new System.Drawing.Point(10, 125);
            this.lblLessonTime.Name = "lblLessonTime";
            this.lblLessonTime.Text = "Lesson Time:";
            this.lblNotes.Location = new System.Drawing.Point(10, 153);
            this.lblNotes.Name = "lblNotes";
            this.lblNotes.Text = "Notes:";
            this.lblPosition.Location = new System.Drawing.Point(10, 300);
            this.lblPosition.Name = "lblPosition";
            this.lblPosition.Size = new System.Drawing.Size(300, 20);
            this.lblPosition.Text = "";
            // 
            // text boxes
            // 
            this.txtDescription.Location = new System.Drawing.Point(90, 10);
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.Size = new System.Drawing.Size(230, 20);
            this.txtStartTime.Location = new System.Drawing.Point(90, 38);
            this.txtStartTime.Name = "txtStartTime";
            this.txtStartTime.Size = new System.Drawing.Size(60, 20);
            this.txtStartTime.TextChanged += new System.EventHandler(this.txtTime_TextChanged);
            this.txtEndTime.Location = new System.Drawing.Point(90, 66);
            this.txtEndTime.Name = "txtEndTime";
            this.txtEndTime.Size = new System.Drawing.Size(60, 20);
            this.txtEndTime.TextChanged += new System.EventHandler(this.txtTime_TextChanged);
            this.txtPauseTime.Location = new System.Drawing.Point(90, 94);
            this.txtPauseTime.Name = "txtPauseTime";
            this.txtPauseTime.Size = new System.Drawing.Size(60, 20);
            this.txtLessonTime.Location = new System.Drawing.Point(90, 122);
            this.txtLessonTime.Name = "txtLessonTime";
            this.txtLessonTime.ReadOnly = true;
            this.txtLessonTime.Size = new System.Drawing.Size(60, 20);
            this.txtNotes.Location = new System.Drawing.Point(90, 150);
            this.txtNotes.Multiline = true;
            this.txtNotes.Name = "txtNotes";
            this.txtNotes.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtNotes.Size = new System.Drawing.Size(230, 100);
            // 
            // buttons
            // 
            this.btnPlay.Location = new System.Drawing.Point(90, 265);
            this.btnPlay.Name = "btnPlay";
            this.btnPlay.Size = new System.Drawing.Size(70, 23);
            this.btnPlay.Text = "Play";
            this.btnPlay.Click += new System.EventHandler(this.btnPlay_Click);
            this.btnStop.Location = new System.Drawing.Point(170, 265);
            this.btnStop.Name = "btnStop";
            this.btnStop.Size = new System.Drawing.Size(70, 23);
            this.btnStop.Text = "Stop";
            this.btnStop.Click += new System.EventHandler(this.btnStop_Click);
            this.btnSave.Location = new System.Drawing.Point(250, 265);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(70, 23);
            this.btnSave.Text = "Save";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // timers: the player polls the device while a section plays, then times the pause
            // 
            this.tmrPlayer.Interval = 200;
            this.tmrPlayer.Tick += new System.EventHandler(this.tmrPlayer_Tick);
            this.tmrPause.Tick += new System.EventHandler(this.tmrPause_Tick);
            // 
            // ctlLesson
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.lblDescription, this.txtDescription, this.lblStartTime, this.txtStartTime,
            this.lblEndTime, this.txtEndTime, this.lblPauseTime, this.txtPauseTime,
            this.lblLessonTime, this.txtLessonTime, this.lblNotes, this.txtNotes,
            this.btnPlay, this.btnStop, this.btnSave, this.lblPosition});
            this.Name = "ctlLesson";
            this.Size = new System.Drawing.Size(335, 330);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
