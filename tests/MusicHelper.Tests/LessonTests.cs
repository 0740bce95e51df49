/*
 * Tests the lesson window and its title tree, the new-lesson dialog, the lesson control that edits
 * and plays a section of a track, and the minutes:seconds helpers. The constructor loads a disc of
 * two 3-second silent tracks with a matching title. It keeps the second track's entity, which the
 * dialog and control take as input. Playback tests run real audio and measure it with Stopwatch
 * and Ui.PumpUntil, so their time bounds leave slack around the expected seconds.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.Reflection;
using System.Windows.Forms;
using bizMusicHelper.General;
using bizMusicHelper.TableEntities;
using DevExpress.XtraBars;
using DevExpress.XtraGrid;
using DevExpress.XtraTreeList;
using DevExpress.XtraTreeList.Nodes;
using MusicHelper.Code;
using MusicHelper.Controls;
using Xunit;

namespace MusicHelper.Tests
{
    public class LessonTests : FormTest
    {
        private string title;
        private TrackEntity track;

        public LessonTests()
        {
            Ui.Disc(3, 3);
            title = AddTitle("The Band", "Blues Licks", "00:03", "00:03");
            track = dal.TrackGetOne(TrackID(title, 1));
        }

        /// <summary>
        /// Pause is always "1" second and notes always "slowly".
        /// </summary>
        private static void Fill(Control lesson, string description, string start, string end)
        {
            Ui.Type(lesson, "txtDescription", description);
            Ui.Type(lesson, "txtStartTime", start);
            Ui.Type(lesson, "txtEndTime", end);
            Ui.Type(lesson, "txtPauseTime", "1");
            Ui.Type(lesson, "txtNotes", "slowly");
        }

        [Fact]
        public void BrowsingTheTreeAndDeletingATrackThenItsTitleFromTheMenu()
        {
            AddLesson(track.traRowID.ToString(), "Riff", "00:01", "00:02");
            AddLesson(track.traRowID.ToString(), "Bridge", "00:02", "00:03");
            frmLesson form = new frmLesson();
            form.Show();
            TreeList tree = Ui.Find<TreeList>(form, "tlTitles");
            // The tree is read as a TreeView. Titles are root nodes and tracks their children, so
            // Nodes[1] is the second track, which holds both lessons.
            TreeNode titleNode = ((TreeView)tree).Nodes[0];
            tree.FocusedNode = (TreeListNode)titleNode.Nodes[1];
            // Focusing a track loads its two lessons, shows Bridge in the lesson control and
            // enables New Lesson. Focusing a title clears the grid and disables the button.
            Assert.Equal(2, ((DataTable)Ui.Find<GridControl>(form, "grdLessons").DataSource).Rows.Count);
            Assert.Equal("Bridge", Ui.Find<TextBox>(Ui.Field<Control>(form, "Lesson"), "txtDescription").Text);
            Assert.True(Ui.Find<Button>(form, "btnNewLesson").Enabled);
            tree.FocusedNode = (TreeListNode)titleNode;
            Assert.Null(Ui.Find<GridControl>(form, "grdLessons").DataSource);
            Assert.False(Ui.Find<Button>(form, "btnNewLesson").Enabled);

            foreach (TreeNode node in new[] { titleNode.Nodes[1], titleNode })
            {
                // OnMouseUp is protected, so a right mouse-up inside the node's bounds is sent to
                // the tree by reflection. The delete menu item is then clicked and its
                // confirmation answered Yes: first for the track, then for the title.
                MouseEventArgs rightClick = new MouseEventArgs(MouseButtons.Right, 1, node.Bounds.X + 5, node.Bounds.Y + 5, 0);
                typeof(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(tree, new object[] { rightClick });
                Ui.Answer(() => Ui.Field<BarButtonItem>(form, "bbiDeleteNode").PerformClick(), DialogResult.Yes);
                if (node != titleNode)
                {
                    // After the track is deleted, one track remains and its lessons are gone.
                    Assert.Equal(1, dal.GetTitleTracks(title).Rows.Count);
                    Assert.Equal(0, dal.GetLessons(track.traRowID.ToString()).Rows.Count);
                }
            }
            Assert.Equal(0, dal.GetTutorialList().Rows.Count);
            Assert.Empty(((TreeView)tree).Nodes);
        }

        [Fact]
        public void ANewLessonIsStoredOnItsTrackAndTheDialogReturnsOK()
        {
            frmNewLesson form = new frmNewLesson(track);
            form.Show();
            Fill(form, "Riff", "00:01", "01:10");
            Assert.Empty(Ui.Click(form, "btnSave"));

            Assert.Equal(DialogResult.OK, form.DialogResult);
            LessonEntity lesson = dal.GetLesson(dal.GetLessons(track.traRowID.ToString()).Rows[0]["lesRowID"].ToString());
            // Lesson time is end minus start: 01:10 is 70 s and 00:01 is 1 s, so 69 s is stored as
            // "01:09".
            Assert.Equal(new[] { "Riff", "00:01", "01:10", "1", "01:09", "slowly" },
                new[] { lesson.lesDescription, lesson.lesStartTime, lesson.lesEndTime, lesson.lesPauseTime, lesson.lesLessonTime, lesson.lesNotes });
        }

        [Fact]
        public void AnEmptyDescriptionOrAnEndNotAfterTheStartIsRefused()
        {
            frmNewLesson form = new frmNewLesson(track);
            form.Show();
            // A blank description and an end equal to the start each give one message. The dialog
            // stays open with DialogResult.None, and nothing is stored.
            Fill(form, " ", "00:01", "00:02");
            Assert.Single(Ui.Click(form, "btnSave"));
            Fill(form, "Riff", "00:02", "00:02");
            Assert.Single(Ui.Click(form, "btnSave"));
            Assert.Equal(DialogResult.None, form.DialogResult);
            Assert.Equal(0, dal.GetLessons(track.traRowID.ToString()).Rows.Count);
        }

        [Fact]
        public void AnEditedLessonIsSavedWithItsNewLessonTime()
        {
            string lesRowID = AddLesson(track.traRowID.ToString(), "Riff", "00:10", "00:20");
            ctlLesson lesson = new ctlLesson(EnumHelper.LessonMode.Update);
            Form host = new Form();
            host.Controls.Add(lesson);
            host.Show();
            lesson.LoadLesson(EnumHelper.LessonMode.Update, track, dal.GetLesson(lesRowID));
            Ui.Type(lesson, "txtEndTime", "00:45");
            Ui.Type(lesson, "txtNotes", "with the metronome");
            // Lesson time is recomputed as soon as the end changes: 45 s − 10 s = 35 s, shown as
            // "00:35" before the save.
            Assert.Equal("00:35", Ui.Find<TextBox>(lesson, "txtLessonTime").Text);
            Ui.Click(lesson, "btnSave");

            LessonEntity saved = dal.GetLesson(lesRowID);
            Assert.Equal(new[] { "Riff", "00:45", "00:35", "with the metronome" },
                new[] { saved.lesDescription, saved.lesEndTime, saved.lesLessonTime, saved.lesNotes });
        }

        [Fact]
        public void ALessonCycleEndsAfterTheSectionAndThePause()
        {
            ctlLesson lesson = new ctlLesson(EnumHelper.LessonMode.Update);
            int cycles = 0;
            lesson.LessonCycleDone += delegate { cycles++; };
            // Lesson mode makes the description read-only. The control is not hosted in a form
            // here.
            lesson.LoadLesson(EnumHelper.LessonMode.Lesson, track, new LessonEntity { lesStartTime = "00:01", lesEndTime = "00:02" });
            Assert.True(Ui.Find<TextBox>(lesson, "txtDescription").ReadOnly);

            Stopwatch clock = Stopwatch.StartNew();
            // The section from 00:01 to 00:02 lasts one second, yet LessonCycleDone is expected no
            // sooner than 1.8 s. The cycle therefore also waits out a pause.
            Assert.Empty(Ui.Answer(() => lesson.StartLessonCycle(1)));
            Assert.True(CdAudio.IsPlaying());
            Assert.True(Ui.PumpUntil(() => cycles == 1, 6));
            Assert.InRange(clock.Elapsed.TotalSeconds, 1.8, 5);

            lesson.StartLessonCycle(1);
            Ui.PumpUntil(() => false, 0.3);
            // Stopping 0.3 s into a second cycle ends playback. No second LessonCycleDone event
            // may follow.
            lesson.StopPlayer();
            Assert.False(CdAudio.IsPlaying());
            Assert.False(Ui.PumpUntil(() => cycles == 2, 2.5));
        }

        [Fact]
        public void WithoutADiscPlayingGivesAMessageAndNoCycle()
        {
            // With no lengths the disc has no tracks. The Play button and a started cycle each
            // give exactly one message, and no cycle ends.
            Ui.Disc();
            ctlLesson lesson = new ctlLesson(EnumHelper.LessonMode.Update);
            Form host = new Form();
            host.Controls.Add(lesson);
            host.Show();
            int cycles = 0;
            lesson.LessonCycleDone += delegate { cycles++; };
            lesson.LoadLesson(EnumHelper.LessonMode.Update, track, new LessonEntity { lesStartTime = "00:01", lesEndTime = "00:02" });
            Assert.Single(Ui.Click(lesson, "btnPlay"));
            Assert.Single(Ui.Answer(() => lesson.StartLessonCycle(0)));
            Assert.False(Ui.PumpUntil(() => cycles > 0, 1.5));
        }

        [Fact]
        public void TimesAreMinutesAndSeconds()
        {
            // ToSeconds trims spaces and reads mm:ss: " 125:00 " is 125 × 60 = 7500, so minutes
            // may exceed 99. A one-digit form, seconds of 60 or more, a sign, three parts,
            // letters, empty or null all give -1 instead of throwing.
            Assert.Equal(65, TimeHelper.ToSeconds("01:05"));
            Assert.Equal(7500, TimeHelper.ToSeconds(" 125:00 "));
            foreach (string time in new[] { "1:5", "00:60", "-1:00", "1:05:00", "ab:cd", "", null })
            {
                Assert.Equal(-1, TimeHelper.ToSeconds(time));
            }
            Assert.Equal("00:00", TimeHelper.ToTime(0));
            // 7509 s is 125 × 60 + 9, so minutes are not capped and seconds are zero-padded.
            Assert.Equal("125:09", TimeHelper.ToTime(7509));
        }
    }
}
