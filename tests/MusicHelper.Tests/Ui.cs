using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using MusicHelper.Code;

namespace MusicHelper.Tests
{
    /// <summary>Drives the program's windows as a user would: by their controls.</summary>
    public static class Ui
    {
        public static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }

        public static void Type(Control parent, string name, string text)
        {
            Find<Control>(parent, name).Text = text;
        }

        /// <summary>A private field of a window, such as the lesson control it creates.</summary>
        public static T Field<T>(object owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }

        /// <summary>Clicks a button, answering each message box it shows; returns their texts.</summary>
        public static List<string> Click(Control parent, string button, DialogResult answer = DialogResult.OK)
        {
            return Answer(() => Find<Button>(parent, button).PerformClick(), answer);
        }

        /// <summary>Runs an action, answering each message box it shows; returns their texts.</summary>
        public static List<string> Answer(Action action, DialogResult answer = DialogResult.OK)
        {
            List<string> texts = new List<string>();
            HashSet<Form> answered = new HashSet<Form>();
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 50 };
            timer.Tick += delegate
            {
                foreach (Form form in new List<Form>(OpenForms<Form>()))
                {
                    if (form.GetType().Name == "MessageBoxForm" && answered.Add(form))
                    {
                        FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                        texts.Add(text == null ? form.Text : (string)text.GetValue(form));
                        form.DialogResult = answer;
                    }
                }
            };
            timer.Start();
            try
            {
                action();
            }
            finally
            {
                timer.Stop();
            }
            return texts;
        }

        public static List<T> OpenForms<T>() where T : Form
        {
            List<T> forms = new List<T>();
            foreach (Form form in Application.OpenForms)
            {
                if (form is T)
                {
                    forms.Add((T)form);
                }
            }
            return forms;
        }

        /// <summary>Runs the message loop until done() holds or the time is up.</summary>
        public static bool PumpUntil(Func<bool> done, double seconds)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (!done() && DateTime.Now < end)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
            return done();
        }

        /// <summary>
        /// Puts a disc of silent tracks of these lengths (seconds) in the stand-in drive.
        /// </summary>
        public static void Disc(params int[] seconds)
        {
            CdAudio.Stop();
            string folder = Path.Combine(Path.GetTempPath(), "musichelper-disc-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            for (int i = 0; i < seconds.Length; i++)
            {
                int bytes = seconds[i] * 44100 * 4;
                using (BinaryWriter wav = new BinaryWriter(File.Create(Path.Combine(folder, "track" + i + ".wav"))))
                {
                    wav.Write(Encoding.ASCII.GetBytes("RIFF"));
                    wav.Write(36 + bytes);
                    wav.Write(Encoding.ASCII.GetBytes("WAVEfmt "));
                    wav.Write(16);
                    wav.Write((short)1);
                    wav.Write((short)2);
                    wav.Write(44100);
                    wav.Write(44100 * 4);
                    wav.Write((short)4);
                    wav.Write((short)16);
                    wav.Write(Encoding.ASCII.GetBytes("data"));
                    wav.Write(bytes);
                    wav.Write(new byte[bytes]);
                }
            }
            Environment.SetEnvironmentVariable("CDROM_DISC", folder);
        }
    }

    /// <summary>Each test starts with an empty database, no program exit under way and no open window.</summary>
    public abstract class FormTest : DatabaseTest, IDisposable
    {
        protected FormTest()
        {
            AppObject.ExitApplication = false;
        }

        public void Dispose()
        {
            CdAudio.Stop();
            foreach (Form form in Ui.OpenForms<Form>())
            {
                form.Dispose();
            }
        }
    }
}
