namespace MusicHelper.Code
{
    /// <summary>
    /// State the whole program shares.
    /// </summary>
    public static class AppObject
    {
        /// <summary>
        /// Set once the program is exiting, so the screens that only hide on closing close for good.
        /// </summary>
        public static bool ExitApplication;
    }
}
