/*
 * Drives the main window: adding a title from the disc in the drive, refusing bad input, reusing
 * the lessons and plans screens, and the handlers for exceptions no code caught. TypeTitle opens a
 * fresh main window with artist, title and author filled in, ready for a button click. Results are
 * read back through the DAL rather than from the window.
 */
using System;
using System.Data;
using System.Threading;
using System.Windows.Forms;
using MusicHelper.Code;
using Xunit;

namespace MusicHelper.Tests
{
    public class MainWindowTests : FormTest
    {
        private frmMain TypeTitle(string title)
        {
            frmMain main = new frmMain();
            main.Show();
            Ui.Type(main, "txtArtist", "The Band");
            Ui.Type(main, "txtTitle", title);
            Ui.Type(main, "txtAuthor", "J. Doe");
            return main;
        }

        [Fact]
        public void AddingATitleFromTheCdStoresEachTrackOnce()
        {
            // Track lengths of 2, 3 and 64 seconds are expected as "00:02", "00:03" and "01:04".
            // Two clicks must still leave one title with three tracks.
            Ui.Disc(2, 3, 64);
            frmMain main = TypeTitle("Blues Licks");
            Ui.Click(main, "btnAddTitle");
            Ui.Click(main, "btnAddTitle");

            DataTable titles = dal.GetTutorialList();
            Assert.Equal(1, titles.Rows.Count);
            Assert.Equal("J. Doe", titles.Rows[0]["tmsAuthor"]);
            DataTable tracks = dal.GetTitleTracks(titles.Rows[0]["tmsRowID"]);
            Assert.Equal(3, tracks.Rows.Count);
            for (int i = 0; i < 3; i++)
            {
                Assert.Equal("Track 0" + (i + 1), tracks.Rows[i]["traDescription"]);
                Assert.Equal(new[] { "00:02", "00:03", "01:04" }[i], tracks.Rows[i]["traDuration"]);
            }
        }

        [Fact]
        public void AnEmptyTitleOrNoDiscStoresNothing()
        {
            Ui.Disc(2);
            // A blank title gives one message, and an empty disc gives the no-CD message. Neither
            // stores a title.
            Assert.Single(Ui.Click(TypeTitle(" "), "btnAddTitle"));
            Ui.Disc();
            Assert.Equal("There is no CD in the drive.", Ui.Click(TypeTitle("Blues Licks"), "btnAddTitle")[0]);
            Assert.Equal(0, dal.GetTutorialList().Rows.Count);
        }

        [Fact]
        public void ScreensOpenOnceHideOnClosingAndCloseWhenTheProgramExits()
        {
            frmMain main = new frmMain();
            main.Show();
            Ui.Click(main, "btnLessons");
            Ui.Click(main, "btnLessonPlans");
            frmLesson lessons = Ui.OpenForms<frmLesson>()[0];
            frmLessonPlan plans = Ui.OpenForms<frmLessonPlan>()[0];
            // Closing a screen only hides it, and the buttons bring back the same instances.
            lessons.Close();
            plans.Close();
            Assert.False(lessons.Visible || plans.Visible || lessons.IsDisposed || plans.IsDisposed);
            Ui.Click(main, "btnLessons");
            Ui.Click(main, "btnLessonPlans");
            Assert.Equal(new object[] { lessons, plans }, new object[] { Ui.OpenForms<frmLesson>()[0], Ui.OpenForms<frmLessonPlan>()[0] });
            Assert.True(lessons.Visible && plans.Visible);

            Ui.Click(main, "btnExit");
            // Once exit has begun, Close disposes the screen instead of hiding it.
            Assert.True(AppObject.ExitApplication);
            lessons.Close();
            Assert.True(lessons.IsDisposed);
        }

        [Fact]
        public void AnExceptionNobodyCaughtShowsItsMessageAndDetails()
        {
            Exception error;
            try
            {
                throw new InvalidOperationException("Outer failure", new ArgumentException("Inner cause"));
            }
            catch (Exception ex)
            {
                error = ex;
            }
            // The thread-exception handler is called directly. Its report shows the outer message,
            // and the details include both exception types and the stack trace naming this test.
            Program.Application_ThreadException(this, new ThreadExceptionEventArgs(error));

            frmErrorHandler form = Ui.OpenForms<frmErrorHandler>()[0];
            Assert.Equal("Outer failure", Ui.Find<Control>(form, "lblMessage").Text);
            string details = Ui.Find<TextBox>(form, "txtDetails").Text;
            Assert.Contains("System.InvalidOperationException: Outer failure", details);
            Assert.Contains("System.ArgumentException: Inner cause", details);
            Assert.Contains("AnExceptionNobodyCaughtShowsItsMessageAndDetails", details);

            // From any thread the report stays up until it is closed: the process may end after.
            bool returned = false, upWhileWaiting = false;
            // A Windows Forms timer ticks only while messages are pumped. Its tick can therefore
            // run only inside the handler's modal wait, and closing the report there lets the call
            // return.
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 50 };
            timer.Tick += delegate
            {
                foreach (frmErrorHandler report in Ui.OpenForms<frmErrorHandler>())
                {
                    upWhileWaiting = !returned;
                    report.Close();
                }
            };
            timer.Start();
            // isTerminating is true, as for an exception that will end the process.
            Program.CurrentDomain_UnhandledException(this, new UnhandledExceptionEventArgs(error, true));
            returned = true;
            timer.Stop();
            Assert.True(upWhileWaiting);
        }
    }
}
