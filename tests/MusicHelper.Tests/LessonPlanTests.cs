/*
 * Drives the three lesson plan windows through their controls: the wizard that creates a plan, the
 * editor that changes one, and the window that lists and plays plans. The constructor loads a disc
 * of two 3-second silent tracks and a matching title. It adds Riff on the first track and Solo and
 * Outro on the second, one second each. Tick fills a lesson picker as a user would. AddPlan writes
 * a plan straight through the DAL. PlayTimes reads a stored plan back as description to play
 * times, so assertions check what was saved rather than what a grid shows.
 */
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using bizMusicHelper.TableEntities;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid;
using MusicHelper.Code;
using Xunit;

namespace MusicHelper.Tests
{
    public class LessonPlanTests : FormTest
    {
        /// <summary>
        /// title is a TitleMaster row ID; the other three are lesRowIDs.
        /// </summary>
        private string title, riff, solo, outro;

        public LessonPlanTests()
        {
            Ui.Disc(3, 3);
            title = AddTitle("The Band", "Blues Licks", "00:03", "00:03");
            riff = AddLesson(TrackID(title, 0), "Riff", "00:00", "00:01");
            solo = AddLesson(TrackID(title, 1), "Solo", "00:01", "00:02");
            outro = AddLesson(TrackID(title, 1), "Outro", "00:02", "00:03");
        }

        /// <summary>Ticks lessons of a track in a lesson picker, as the user does, with their play times.</summary>
        private void Tick(Control form, int track, params object[] lessonsAndPlayTimes)
        {
            // The title is chosen before the track, and the grid is read only after both. The grid
            // read next is the one holding the chosen track's lessons.
            Ui.Find<LookUpEdit>(form, "cboTitles").EditValue = title;
            Ui.Find<LookUpEdit>(form, "cboTracks").EditValue = TrackID(title, track);
            DataTable lessons = (DataTable)Ui.Find<GridControl>(form, "grdLessons").DataSource;
            // Arguments alternate lesson ID and play times: (riff, 2) ticks Riff and sets its
            // playTimes to 2. An odd count throws at i + 1, and an unknown ID throws at [0].
            for (int i = 0; i < lessonsAndPlayTimes.Length; i += 2)
            {
                DataRow row = lessons.Select("lesRowID = '" + lessonsAndPlayTimes[i] + "'")[0];
                row["selected"] = true;
                row["playTimes"] = lessonsAndPlayTimes[i + 1];
            }
        }

        private object AddPlan(string description, params object[] lessonsAndPlayTimes)
        {
            object plan = planDal.LessonPlanInsert(description);
            for (int i = 0; i < lessonsAndPlayTimes.Length; i += 2)
            {
                // The cast needs the play times passed as boxed ints.
                planDal.LessonPlanDetailInsertOne(new LessonPlanDetailEntity { lpdlplRowID = plan, lpdlesRowID = lessonsAndPlayTimes[i], lpdPlayTimes = (int)lessonsAndPlayTimes[i + 1] });
            }
            return plan;
        }

        private static Dictionary<string, int> PlayTimes(object plan)
        {
            Dictionary<string, int> playTimes = new Dictionary<string, int>();
            foreach (DataRow row in new bizMusicHelper.LessonPlanDAL().LessonPlanDetailGetPlayList(plan).Rows)
            {
                // Add throws if two lessons in the plan share a description.
                playTimes.Add(row["lesDescription"].ToString(), (int)row["lpdPlayTimes"]);
            }
            return playTimes;
        }

        [Fact]
        public void TheWizardStoresAPlanOfLessonsOfTwoTracks()
        {
            // The description plus lessons ticked on two different tracks must finish with no
            // message, close with OK and store both lessons with their play times.
            frmLessonPlanWizard wizard = new frmLessonPlanWizard();
            wizard.Show();
            Ui.Type(wizard, "txtDescription", "Warm up");
            Tick(wizard, 0, riff, 2);
            Tick(wizard, 1, solo, 1);
            Assert.Empty(Ui.Click(wizard, "btnFinish"));

            Assert.Equal(DialogResult.OK, wizard.DialogResult);
            object plan = planDal.LessonPlanGetList().Rows[0]["lplRowID"];
            Assert.Equal(new Dictionary<string, int> { { "Riff", 2 }, { "Solo", 1 } }, PlayTimes(plan));
        }

        [Fact]
        public void TheWizardRefusesAnEmptyOrExistingDescriptionAndAPlanWithoutLessons()
        {
            AddPlan("Warm up");
            frmLessonPlanWizard wizard = new frmLessonPlanWizard();
            wizard.Show();
            Tick(wizard, 0, riff, 1);
            // " " is refused like an empty description, and "WARM UP" clashes with the existing
            // "Warm up" regardless of case. Each click shows exactly one message. A fresh wizard
            // with nothing ticked is refused too, so only the first plan is stored.
            foreach (string description in new[] { " ", "WARM UP" })
            {
                Ui.Type(wizard, "txtDescription", description);
                Assert.Single(Ui.Click(wizard, "btnFinish"));
            }
            wizard = new frmLessonPlanWizard();
            wizard.Show();
            Ui.Type(wizard, "txtDescription", "Evening");
            Assert.Single(Ui.Click(wizard, "btnFinish"));
            Assert.Equal(1, planDal.LessonPlanGetList().Rows.Count);
        }

        [Fact]
        public void TheEditorChangesPlayTimesRemovesAndAddsLessonsOnOK()
        {
            object plan = AddPlan("Warm up", riff, 2, solo, 1);
            frmLessonPlanEdit editor = new frmLessonPlanEdit(plan);
            editor.Show();
            DataTable details = (DataTable)Ui.Find<GridControl>(editor, "grdDetails").DataSource;
            // In this grid, ticking a detail row marks it for removal: Solo disappears on OK while
            // Riff's count changes to 4. Outro is added through the picker with 3 plays.
            details.Select("lesDescription = 'Riff'")[0]["lpdPlayTimes"] = 4;
            details.Select("lesDescription = 'Solo'")[0]["selected"] = true;
            Tick(editor, 1, outro, 3);
            Ui.Click(editor, "btnOK");

            Assert.Equal(DialogResult.OK, editor.DialogResult);
            Assert.Equal(new Dictionary<string, int> { { "Riff", 4 }, { "Outro", 3 } }, PlayTimes(plan));
        }

        [Fact]
        public void PlayingAPlanPlaysEachTickedLessonItsPlayTimesOnItsOwnTrack()
        {
            object plan = AddPlan("Warm up", riff, 2, solo, 1, outro, 1);
            frmLessonPlan form = new frmLessonPlan();
            form.Show();
            Ui.Find<LookUpEdit>(form, "cboLessonPlans").EditValue = plan;
            DataTable lessons = (DataTable)Ui.Find<GridControl>(form, "grdLessons").DataSource;
            // Every detail starts ticked and unplayed. Outro is then unticked, so it must not
            // play.
            Assert.Equal(3, lessons.Select("selected = true AND timesPlayed = 0").Length);
            lessons.Select("lesDescription = 'Outro'")[0]["selected"] = false;

            Control lesson = Ui.Field<Control>(form, "Lesson");
            // The clock starts between the clicks, so it times the run started by the second
            // click.
            Ui.Click(form, "btnPlayPlan");
            System.Diagnostics.Stopwatch clock = System.Diagnostics.Stopwatch.StartNew();
            Ui.Click(form, "btnPlayPlan");
            List<string> played = new List<string>();
            Assert.True(Ui.PumpUntil(delegate
            {
                string position = Ui.Find<Control>(lesson, "lblPosition").Text;
                // Word 2 of the position text is the track number, as in "Playing track 1" giving
                // "1". The modulo keeps the index in range for shorter texts. An entry is added
                // only when it differs from the last one, so Riff shows once even though it plays
                // twice.
                string now = Ui.Find<TextBox>(lesson, "txtDescription").Text + " on " + position.Split(' ')[2 % position.Split(' ').Length];
                if (position.StartsWith("Playing track") && (played.Count == 0 || played[played.Count - 1] != now))
                {
                    played.Add(now);
                }
                // The loop ends when Solo has played once and the audio has stopped, or after 12
                // seconds.
                return TimesPlayed(lessons, "Solo") == 1 && !CdAudio.IsPlaying();
            }, 12));
            // Riff plays twice and Solo once, a second each: pressing Play again restarts the plan.
            Assert.InRange(clock.Elapsed.TotalSeconds, 2.8, 7);
            Assert.Equal(new[] { "Riff on 1", "Solo on 2" }, played);
            // Outro stays at 0 because it was unticked.
            Assert.Equal(new[] { 2, 1, 0 }, new[] { TimesPlayed(lessons, "Riff"), TimesPlayed(lessons, "Solo"), TimesPlayed(lessons, "Outro") });
        }

        private static int TimesPlayed(DataTable lessons, string description)
        {
            // The cast needs timesPlayed to be an int column; an unknown description throws at
            // [0].
            return (int)lessons.Select("lesDescription = '" + description + "'")[0]["timesPlayed"];
        }

        [Fact]
        public void PlayingAPlanWithNothingTickedAsksForLessons()
        {
            object plan = AddPlan("Warm up", riff, 2);
            frmLessonPlan form = new frmLessonPlan();
            form.Show();
            Ui.Find<LookUpEdit>(form, "cboLessonPlans").EditValue = plan;
            ((DataTable)Ui.Find<GridControl>(form, "grdLessons").DataSource).Rows[0]["selected"] = false;
            // Unticking the only lesson makes Play show exactly this one message.
            Assert.Equal(new[] { "Select lesson(s) to play" }, Ui.Click(form, "btnPlayPlan"));
        }

        [Fact]
        public void DeletingAPlanTakesItsLessonsOnlyWhenTheUserSaysYes()
        {
            object plan = AddPlan("Warm up", riff, 2);
            frmLessonPlan form = new frmLessonPlan();
            form.Show();
            LookUpEdit plans = Ui.Find<LookUpEdit>(form, "cboLessonPlans");
            plans.EditValue = plan;
            // Answering No to the confirmation keeps the plan. Yes deletes it with its details and
            // clears the lookup's value.
            Ui.Click(form, "btnDeletePlan", DialogResult.No);
            Assert.Equal(1, planDal.LessonPlanGetList().Rows.Count);
            Ui.Click(form, "btnDeletePlan", DialogResult.Yes);
            Assert.Equal(0, planDal.LessonPlanGetList().Rows.Count);
            Assert.Equal(0, planDal.LessonPlanDetailGetPlayList(plan).Rows.Count);
            Assert.Null(plans.EditValue);
        }
    }
}
