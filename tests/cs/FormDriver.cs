using System;
using System.Collections.Generic;
using System.Reflection;
using System.Windows.Forms;

namespace Tests
{
    /// <summary>
    /// Drives dialogs for the tests, as tests/vb/FormDriver.vb: each queued step waits until a
    /// form that it accepts is open, then acts on it. Steps run in order from a timer on the
    /// test's thread, which ticks while a dialog or message box runs its loop.
    /// </summary>
    public static class FormDriver
    {
        private static readonly Queue<KeyValuePair<Func<Form, bool>, Action<Form>>> m_oSteps = new Queue<KeyValuePair<Func<Form, bool>, Action<Form>>>();
        private static Timer m_oTimer;

        /// <summary>Queues a step for the first open form whose caption starts with sTitle.</summary>
        public static void WhenShown(string sTitle, Action<Form> oAct)
        {
            WhenShown(f => f.Visible && f.Text.StartsWith(sTitle), oAct);
        }

        public static void WhenShown(Func<Form, bool> oAccept, Action<Form> oAct)
        {
            m_oSteps.Enqueue(new KeyValuePair<Func<Form, bool>, Action<Form>>(oAccept, oAct));
            if (m_oTimer == null)
            {
                m_oTimer = new Timer { Interval = 100 };
                m_oTimer.Tick += Tick;
            }
            m_oTimer.Enabled = true;
        }

        /// <summary>Queues an answer to the message box with this caption; returns its text.</summary>
        public static Func<string> AnswerMessage(string sCaption, DialogResult eAnswer)
        {
            string sText = null;
            WhenShown(f => f.Visible && f.GetType().Name == "MessageBoxForm" && f.Text == sCaption, f =>
            {
                sText = MessageText(f);
                f.DialogResult = eAnswer;
            });
            return () => sText;
        }

        /// <summary>Drops the steps left by a test that failed.</summary>
        public static void Reset()
        {
            m_oSteps.Clear();
            if (m_oTimer != null) m_oTimer.Enabled = false;
        }

        /// <summary>Raises a control's Click, for controls without PerformClick.</summary>
        public static void Click(Control oControl)
        {
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(oControl, new object[] { EventArgs.Empty });
        }

        public static T Find<T>(Form f, string sName) where T : Control
        {
            return (T)f.Controls.Find(sName, true)[0];
        }

        public static string MessageText(Form f)
        {
            return (string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
        }

        private static void Tick(object sender, EventArgs e)
        {
            if (m_oSteps.Count == 0)
            {
                m_oTimer.Enabled = false;
                return;
            }
            var oStep = m_oSteps.Peek();
            foreach (Form f in Application.OpenForms)
            {
                if (oStep.Key(f))
                {
                    // Mono's timer does not tick again while its own Tick runs, so the action
                    // runs from the message queue: it may open a dialog that later steps drive.
                    m_oSteps.Dequeue();
                    f.BeginInvoke(oStep.Value, f);
                    return;
                }
            }
        }
    }
}
