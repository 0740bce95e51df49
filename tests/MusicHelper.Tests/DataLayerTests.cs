/*
 * Exercises the data access layer against the real database file. Each test's base constructor
 * first deletes every row from seven tables, and helpers then build artists, titles, tracks and
 * lessons through the same DAL calls the program uses. The tests assert what the queries return.
 * Row IDs come back as strings or boxed objects, and later calls take them as keys. All test
 * classes share one file, so the assembly attribute runs tests one at a time; parallel tests would
 * see or delete each other's rows.
 */
using System;
using System.Data;
using bizMusicHelper;
using bizMusicHelper.TableEntities;
using Xunit;

// One database file beside the assemblies: the tests take it in turn.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MusicHelper.Tests
{
    /// <summary>Empties the database the build made from the shipped schema.</summary>
    public abstract class DatabaseTest
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets fresh DAL objects. Field
        /// initializers run before the constructor body below empties the tables.
        /// </summary>
        protected readonly MusicHelperDAL dal = new MusicHelperDAL();
        protected readonly LessonPlanDAL planDal = new LessonPlanDAL();

        protected DatabaseTest()
        {
            // Order matters where rows point at others. LessonPlanDetail holds lpdlplRowID and
            // lpdlesRowID, so it is emptied before LessonPlan and Lesson, and tracks go before
            // their titles. The statement takes no parameters, hence the null.
            foreach (string table in new[] { "LessonPlanDetail", "LessonPlan", "Lesson", "Track", "TitleMaster", "Artist", "Registration" })
                new BusinessObject().ExecNonQuery("DELETE FROM " + table, null);
        }

        /// <summary>A title with tracks "Track 01".."Track nn" as the CD import stores them.</summary>
        protected string AddTitle(string artist, string title, params string[] durations)
        {
            // ArtistGetRowID and GetTitleRowID find or create, as the first test checks. A second
            // AddTitle with the same names therefore reuses the title.
            string tmsRowID = dal.GetTitleRowID(title, "Author", dal.ArtistGetRowID(artist));
            // Example: durations {"01:00", "02:00"} insert "Track 01" with number "1" and "Track
            // 02" with number "2"; the zero-padded name matches what the main window test expects
            // from a CD.
            for (int i = 0; i < durations.Length; i++)
                dal.TrackInsert(tmsRowID, "Track " + (i + 1).ToString("00"), durations[i], (i + 1).ToString());
            return tmsRowID;
        }

        protected string TrackID(string tmsRowID, int index)
        {
            // Tracks come back ordered by number, so index 0 is the lowest-numbered track. An
            // index past the last row throws.
            return dal.GetTitleTracks(tmsRowID).Rows[index]["traRowID"].ToString();
        }

        protected string AddLesson(string traRowID, string description, string start, string end)
        {
            // Pause is always "0" and lesson time a fixed "00:10", whatever the start and end.
            dal.InsertLesson(new LessonEntity { lestraRowID = traRowID, lesDescription = description, lesStartTime = start, lesEndTime = end, lesPauseTime = "0", lesLessonTime = "00:10" });
            // The new row's ID is found by matching the description among the track's lessons. If
            // two lessons on a track share a description, the first row GetLessons returns wins.
            // Null means none matched.
            foreach (DataRow row in dal.GetLessons(traRowID).Rows)
                if (row["lesDescription"].ToString() == description)
                    return row["lesRowID"].ToString();
            return null;
        }
    }

    public class DataLayerTests : DatabaseTest
    {
        [Fact]
        public void TitlesFindOrCreateAndListTracksInNumberOrder()
        {
            // The same name gives the same ID and another name a new one, so artists are found or
            // created by name. Titles are checked the same way.
            string artist = dal.ArtistGetRowID("Band");
            Assert.Equal(artist, dal.ArtistGetRowID("Band"));
            Assert.NotEqual(artist, dal.ArtistGetRowID("Other Band"));
            string title = dal.GetTitleRowID("Blues", "Author", artist);
            Assert.Equal(title, dal.GetTitleRowID("Blues", "Author", artist));
            // Tracks 10 and 9 go in that order, then Track 9 a second time. Only two rows are
            // expected, with 9 first. So a repeated track is stored once, and the sort is numeric:
            // as text, "10" would sort before "9".
            for (int n = 10; n >= 9; n--)
                dal.TrackInsert(title, "Track " + n, "0" + n + ":05", n.ToString());
            dal.TrackInsert(title, "Track 9", "09:05", "9");
            AddTitle("Other Band", "Alpha", "01:00");

            // "Alpha" is added after "Blues" and belongs to "Other Band", yet it is expected
            // first. So the list is ordered neither by insert nor by artist name.
            DataTable titles = dal.GetTutorialList();
            Assert.Equal(new[] { "Alpha", "Blues" }, new[] { titles.Rows[0]["tmsTitle"], titles.Rows[1]["tmsTitle"] });
            DataTable tracks = dal.GetTitleTracks(title);
            Assert.Equal(2, tracks.Rows.Count);
            string traRowID = tracks.Rows[0]["traRowID"].ToString();
            // TrackGetOne takes the raw cell object, not a string.
            TrackEntity track = dal.TrackGetOne(tracks.Rows[0]["traRowID"]);
            Assert.Equal(9, track.traNumber);
            Assert.Equal(traRowID, track.traRowID);
            Assert.Equal("09:05", dal.GetTrackDuration(traRowID));
            Assert.Equal("Track 9", dal.GetTrackDescription(traRowID));
            Assert.Equal("Blues", dal.TitleMasterGetTitleDescription(traRowID));
            Assert.Equal("Track 9", dal.GetTitleAndTrackDescription(traRowID).Rows[0]["traDescription"]);
            // An ID matching no track gives an empty string rather than null or an exception.
            Assert.Equal("", dal.GetTrackDuration(Guid.NewGuid().ToString()));
        }

        [Fact]
        public void DeletingTracksAndTitlesTakesTheirLessons()
        {
            string title = AddTitle("Band", "Blues", "01:00", "02:00");
            string first = TrackID(title, 0), second = TrackID(title, 1);
            AddLesson(first, "Intro", "00:00", "00:10");
            AddLesson(second, "Solo", "00:10", "00:20");

            // Deleting one track removes its lesson and leaves its sibling. Deleting the title
            // then removes the remaining track, its lesson and the title itself.
            dal.TrackDelete(first);
            Assert.Equal(0, dal.GetLessons(first).Rows.Count);
            Assert.Equal(1, dal.GetTitleTracks(title).Rows.Count);
            dal.TitleMasterDelete(title);
            Assert.Equal(0, dal.GetLessons(second).Rows.Count);
            Assert.Equal(0, dal.GetTitleTracks(title).Rows.Count);
            Assert.Equal(0, dal.GetTutorialList().Rows.Count);
        }

        [Fact]
        public void LessonsInsertListSaveAndDelete()
        {
            string track = TrackID(AddTitle("Band", "Blues", "03:00"), 0);
            string lesRowID = AddLesson(track, "Riff", "00:10", "00:30");
            AddLesson(track, "Bridge", "01:00", "01:30");

            // Bridge comes back first although it was added second and starts later. Its row also
            // carries the picker columns selected = false and playTimes = 1, which AddLesson never
            // set.
            DataTable lessons = dal.GetTrackLessons(track);
            Assert.Equal("Bridge", lessons.Rows[0]["lesDescription"]);
            Assert.Equal(false, lessons.Rows[0]["selected"]);
            Assert.Equal(1, lessons.Rows[0]["playTimes"]);
            // A lesson inserted without notes reads back with lesNotes as "", not null.
            LessonEntity lesson = dal.GetLesson(lesRowID);
            Assert.Equal(track, lesson.lestraRowID);
            Assert.Equal("", lesson.lesNotes);
            lesson.lesEndTime = "00:40";
            lesson.lesNotes = "slower";
            // SaveLesson updates the row named by the entity's lesRowID with the changed end time
            // and notes.
            dal.SaveLesson(lesson);
            Assert.Equal("00:40", dal.GetLesson(lesRowID).lesEndTime);
            Assert.Equal("slower", dal.GetLesson(lesRowID).lesNotes);
            // lessons was read before the save. Rows[1] is therefore Riff, with Bridge at Rows[0],
            // and deleting it leaves one lesson.
            dal.DeleteLesson(lessons.Rows[1]["lesRowID"]);
            Assert.Equal(1, dal.GetLessons(track).Rows.Count);
        }

        [Fact]
        public void LessonPlansWithDetails()
        {
            string title = AddTitle("Band", "Blues", "03:00", "04:00");
            string riff = AddLesson(TrackID(title, 0), "Riff", "00:10", "00:30");
            string solo = AddLesson(TrackID(title, 1), "Solo", "01:00", "01:30");
            // The returned key is an object. Later calls take it as it is or through ToString().
            object plan = planDal.LessonPlanInsert("Warm up");
            object other = planDal.LessonPlanInsert("Evening");
            // The whole description is compared without regard to case: "WARM UP" matches "Warm
            // up", but the prefix "Warm" does not.
            Assert.True(planDal.LessonPlanExist("WARM UP"));
            Assert.False(planDal.LessonPlanExist("Warm"));
            // The batch insert and the single insert are both used so that both code paths store
            // rows.
            planDal.LessonPlanDetailInsert(new[] {
                new LessonPlanDetailEntity { lpdlplRowID = plan, lpdlesRowID = riff, lpdPlayTimes = 2 },
                new LessonPlanDetailEntity { lpdlplRowID = plan, lpdlesRowID = solo, lpdPlayTimes = 1 } });
            planDal.LessonPlanDetailInsertOne(new LessonPlanDetailEntity { lpdlplRowID = other, lpdlesRowID = solo, lpdPlayTimes = 3 });

            // "Evening" is expected first although it was inserted second.
            Assert.Equal("Evening", planDal.LessonPlanGetList().Rows[0]["lplDescription"]);
            Assert.Equal("Warm up", planDal.LessonPlanGetOne(plan.ToString()).Rows[0]["lplDescription"]);
            DataTable play = planDal.LessonPlanDetailGetPlayList(plan);
            Assert.Equal(2, play.Rows.Count);
            // Every play-list row starts ticked with timesPlayed 0. lpdPlayTimes must be a boxed
            // int, because the form tests cast it with (int).
            Assert.Equal(true, play.Rows[0]["selected"]);
            Assert.Equal(0, play.Rows[0]["timesPlayed"]);
            Assert.IsType<int>(play.Rows[0]["lpdPlayTimes"]);
            Assert.Equal(2, planDal.LessonPlanGetTrackInformation(plan).Rows.Count);
            Assert.Equal(2, dal.GetLessonPlanDetails(plan.ToString()).Rows.Count);

            // The second argument sets the selected column: "1" gives true and "0" gives false.
            DataTable details = planDal.LessonPlanDetailGetList(other, "1");
            Assert.Equal(true, details.Rows[0]["selected"]);
            Assert.Equal(false, planDal.LessonPlanDetailGetList(other, "0").Rows[0]["selected"]);
            // The update needs only lpdRowID and the new play times.
            planDal.LessonPlanDetailUpdate(new LessonPlanDetailEntity { lpdRowID = details.Rows[0]["lpdRowID"], lpdPlayTimes = 5 });
            Assert.Equal(5, planDal.LessonPlanDetailGetList(other, "1").Rows[0]["lpdPlayTimes"]);
            planDal.LessonPlanDetailDelete(details.Rows[0]["lpdRowID"]);
            Assert.Equal(0, planDal.LessonPlanDetailGetList(other, "1").Rows.Count);

            // Deleting a plan also removes its detail rows and leaves the other plan.
            planDal.LessonPlanDelete(plan);
            Assert.Equal(0, planDal.LessonPlanDetailGetPlayList(plan).Rows.Count);
            Assert.Equal(1, planDal.LessonPlanGetList().Rows.Count);
        }

        [Fact]
        public void GetLessonPlansAddsABlankRowOnlyWhenPlansExist()
        {
            // With no plans the table is empty. With one plan it has two rows, the first a blank
            // entry with an empty description.
            Assert.Equal(0, dal.GetLessonPlans().Rows.Count);
            planDal.LessonPlanInsert("Warm up");
            DataTable plans = dal.GetLessonPlans();
            Assert.Equal(2, plans.Rows.Count);
            Assert.Equal("", plans.Rows[0]["lplDescription"]);
        }

        [Fact]
        public void RegistrationInsertReadAndDelete()
        {
            // RegistrationGetOne takes no key, so it relies on the constructor having emptied
            // Registration. After a delete it returns an entity whose fields are null rather than
            // null itself. regDateEntered is filled in by the store with today's date.
            RegistrationDAL registration = new RegistrationDAL();
            registration.RegistrationInsert(new RegistrationEntity { regFirstName = "Ann", regLastName = "Lee", regSerialNumber = "S-1", regEmail = "ann@example.org", regPassword = "pw" });
            RegistrationEntity entity = registration.RegistrationGetOne();
            Assert.Equal("Lee", entity.regLastName);
            Assert.NotEqual("", entity.regRowID);
            Assert.Equal(DateTime.Today, entity.regDateEntered.Date);
            registration.RegistrationDelete();
            Assert.Null(registration.RegistrationGetOne().regFirstName);
        }
    }
}
