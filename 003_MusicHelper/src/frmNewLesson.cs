/*
 * Shows a lesson control in New mode for one track, titled with the track's title description and
 * the track description, and stops the control's player however the form is closed.
 */
using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using bizMusicHelper;
using bizMusicHelper.TableEntities;
using MusicHelper.Code;

namespace MusicHelper
{
    /// <summary>
    /// A new lesson on a track: OK once the lesson control has stored it, Cancel otherwise.
    /// </summary>
    public class frmNewLesson : XtraForm
    {
        private MusicHelper.Controls.ctlLesson Lesson = new MusicHelper.Controls.ctlLesson(EnumHelper.LessonMode.New);
        private DevExpress.XtraEditors.SimpleButton btnCancel;

        public frmNewLesson(TrackEntity trackEntity)
        {
            InitializeComponent();
            this.Lesson.Dock = DockStyle.Fill;
            this.Controls.Add(this.Lesson);
            // The control starts from a blank LessonEntity; the mode is given both to its
            // constructor and to LoadLesson.
            this.Lesson.LoadLesson(EnumHelper.LessonMode.New, trackEntity, new LessonEntity());
            this.Text = "New Lesson - " + new MusicHelperDAL().TitleMasterGetTitleDescription(trackEntity.traRowID)
                + " - " + trackEntity.traDescription;
        }

        private void frmNewLesson_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Runs for Cancel, Esc and the close box alike, so playback does not continue after
            // the form is gone.
            this.Lesson.StopPlayer();
        }

        private void InitializeComponent()
        {
            this.btnCancel = new DevExpress.XtraEditors.SimpleButton();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(335, 23);
            this.btnCancel.Text = "Cancel";
            // 
            // frmNewLesson
            // 
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(335, 353);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmNewLesson";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmNewLesson_FormClosing);
            this.ResumeLayout(false);
        }
    }
}
