namespace MusicHelper.Code
{
    public class EnumHelper
    {
        /// <summary>
        /// How the lesson control works: New and Update edit and store a lesson, Lesson plays it
        /// read-only within a lesson plan.
        /// </summary>
        public enum LessonMode
        {
            New,
            Update,
            Lesson
        }
    }
}
