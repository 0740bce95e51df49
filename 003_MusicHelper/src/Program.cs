using System;
using System.Windows.Forms;
using System.Threading;
using MusicHelper.Code;


namespace MusicHelper
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            // Must run before any window exists, so it comes before the splash screen; called
            // later, it throws.
            Application.SetCompatibleTextRenderingDefault(false);
            Application.ThreadException += new ThreadExceptionEventHandler(Application_ThreadException);
            AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);
            frmSplash.ShowSplash();
            Application.Run(new frmMain());
        }
        
        /// <summary>
        /// Handles exceptions nothing caught, on any thread; it can report one but can't stop the
        /// runtime ending the process.
        /// </summary>
        public static void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {

            string errorMsg = ((Exception)e.ExceptionObject).Message;

            //Suppress the remote network error
            bool SuppressMessage = false;
            // Matching is on message text: this test accepts the phrase anywhere, the others need
            // the whole message equal.
            if (errorMsg.IndexOf("The remote name could not be resolved") >= 0)
            {
                SuppressMessage = true;
            //Suppress the Handle Was Created On Another Thread Error
            }
            else if (errorMsg == "Invoke or BeginInvoke cannot be called on a control until the window handle has been created.")
            {   
                SuppressMessage=true;
            //Suppress the dictionary already added Error
            }
            else if (errorMsg == "Item has already been added. Key in dictionary: 'System.Object'  Key being added: 'System.Object'")
            {
                SuppressMessage = true;
            }

            if (!SuppressMessage)
            {
                string errorMsgDetailed = ExceptionHandling.GetFullExceptionInfo((Exception)e.ExceptionObject); 
                frmErrorHandler err = new frmErrorHandler(errorMsg, errorMsgDetailed);
                // ShowDialog, so the report stays up until closed: the runtime may end the
                // process once this handler returns, and a worker thread has no message loop.
                err.ShowDialog();
            }
        }

        /// <summary>
        /// Filters only the first two messages; the duplicate-key message is shown here.
        /// </summary>
        public static void Application_ThreadException(object sender, ThreadExceptionEventArgs e)
        {
            string errorMsg = e.Exception.Message;

            //Suppress the remote network error
            bool SuppressMessage = false;
            if (errorMsg.IndexOf("The remote name could not be resolved") >= 0)
            {
                SuppressMessage = true;
            //Suppress the Handle Was Created On Another Thread Error
            }
            else if (errorMsg == "Invoke or BeginInvoke cannot be called on a control until the window handle has been created.")
            {
                SuppressMessage = true;
            }

            if (!SuppressMessage)
            {
                string errorMsgDetailed = ExceptionHandling.GetFullExceptionInfo(e.Exception);
                frmErrorHandler err = new frmErrorHandler(errorMsg, errorMsgDetailed);
                err.Show();
            }
        }

    }
}
