/*
 * A module the frame loads that, once invoked with at least two arguments, waits one second on a
 * WinForms timer and then appends a report of the frame's state to the file named by the first
 * argument. AfterInvoke stores the arguments and starts the timer. OnTick reaches the frame
 * through the IFrameWork service and reports its title, status, bounds and the controls at two
 * points. It then performs the action named by the second argument, using ClickDialogs on a second
 * timer for update and ReportAbout for about. Because each line is appended, a report file grows
 * across runs that share it.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using jalmenia.net.FrameWork.Core;

namespace jalmenia.net.Tests.Modul
{
    /// <summary>
    /// Started with the program's arguments REPORTFILE ACTION [URL]: reports the frame's title, status, bounds and what
    /// is seen at the centre (the MDI area holding the probe) and at the foot (the status bar) of its client area,
    /// then does ACTION (run, move, about or update) and closes the frame twice.
    /// </summary>
    [Modul("Probe", "Probe Titel", MainModul = true)]
    public class ProbeModul : System.Windows.Forms.Form, IModul
    {
        /// <summary>
        /// Source of both IFrameWork and IModulManager; Frame, AfterInvoke and OnTick look them up
        /// on every use instead of caching them.
        /// </summary>
        private readonly IServiceProvider _Services;
        private string[] _Args;
        private Timer _Timer;

        public ProbeModul(IServiceProvider services)
        {
            _Services = services;
            Text = "Probe";
        }

        Form Frame
        {
            // Maps the window handle that the IFrameWork service exposes back to its WinForms
            // control and casts that control to Form.
            get { return (Form)Control.FromHandle(((IFrameWork)_Services.GetService(typeof(IFrameWork))).Handle); }
        }

        void Report(string line)
        {
            // Each line ends in \n, which the tests match on. _Args[0] must already hold the path,
            // so this is only reached after AfterInvoke has seen at least two arguments.
            File.AppendAllText(_Args[0], line + "\n");
        }

        public void AfterInvoke(string[] args)
        {
            _Args = args;
            // With fewer than two arguments there is no report file or action, so no line is
            // written and no timer starts.
            if (args == null || args.Length < 2)
            {
                return;
            }
            Report("args=" + string.Join(" ", args));
            ((IModulManager)_Services.GetService(typeof(IModulManager))).StatusMessage = "Probe ready";
            // Measuring waits for the first tick, one second later; as a WinForms timer, it ticks
            // on the UI thread.
            _Timer = new Timer();
            _Timer.Interval = 1000;
            _Timer.Tick += OnTick;
            _Timer.Start();
        }

        void OnTick(object sender, EventArgs e)
        {
            // Stopped first so this handler runs only once.
            _Timer.Stop();
            IFrameWork frameWork = (IFrameWork)_Services.GetService(typeof(IFrameWork));
            Form frame = Frame;
            Report("title=" + frame.Text);
            Report("status=" + frameWork.StatusMessage);
            Report("bounds=" + frame.Bounds);
            // True when the frame's child at the middle of its client area is this module's parent
            // control. For example, an 800x600 client area is probed at (400,300).
            Report("atCentre=" + (frame.GetChildAtPoint(new Point(frame.ClientSize.Width / 2, frame.ClientSize.Height / 2)) == Parent));
            // At descends to the innermost control 4 pixels above the bottom edge of the client
            // area, where the test expects the status text.
            Report("atFoot=" + At(frame, new Point(frame.ClientSize.Width / 2, frame.ClientSize.Height - 4)).Text);
            // Any other action, such as run, only reports and closes.
            switch (_Args[1])
            {
                case "move":
                    // The bounds are set explicitly so that the next start of the frame can report
                    // whether they were kept.
                    frame.Bounds = new Rectangle(30, 20, 600, 400);
                    Report("moved=" + frame.Bounds);
                    break;
                case "about":
                    // This timer is started before ShowAbout is called, so its tick a second later
                    // can read the about box; the delegate stops the timer to make it fire once.
                    Timer aboutTimer = new Timer();
                    aboutTimer.Interval = 1000;
                    aboutTimer.Tick += delegate { aboutTimer.Stop(); ReportAbout(); };
                    aboutTimer.Start();
                    frameWork.ShowAbout();
                    break;
                case "update":
                    // While Check4Updates runs, this timer presses one dialog button every 700 ms;
                    // it is stopped once Check4Updates returns.
                    Timer clickTimer = new Timer();
                    clickTimer.Interval = 700;
                    clickTimer.Tick += delegate { ClickDialogs(frame); };
                    clickTimer.Start();
                    // _Args[2] is the update list URL. The tests pass an empty string here.
                    frameWork.Check4Updates(_Args[2], false);
                    clickTimer.Stop();
                    break;
            }
            // The frame is closed twice, with the title and visibility recorded between the two
            // calls.
            frame.Close();
            Report("afterFirstClose=" + frame.Text + " visible=" + frame.Visible);
            frame.Close();
        }

        /// <summary>The innermost control that a user sees at a point of the frame's client area.</summary>
        static Control At(Form frame, Point point)
        {
            // Starts at the frame and steps into whatever child lies under the point until none is
            // found. The point goes through screen coordinates into each control's own client
            // coordinates, so nested offsets are accounted for. If no child is there, the result
            // is the frame itself.
            Control found = frame;
            Control child;
            while ((child = found.GetChildAtPoint(found.PointToClient(frame.PointToScreen(point)))) != null)
            {
                found = child;
            }
            return found;
        }

        /// <summary>Answers the update dialogs the way a user confirms them: Start, OK, OK and Close.</summary>
        void ClickDialogs(Form frame)
        {
            // OpenForms is copied first because pressing a button can open or close forms while
            // the loop runs.
            foreach (Form form in new System.Collections.ArrayList(Application.OpenForms))
            {
                // Skips the frame, this module and hidden forms, so only dialogs raised during the
                // update are answered.
                if (form == frame || form == this || !form.Visible)
                {
                    continue;
                }
                foreach (Control control in form.Controls)
                {
                    Button button = control as Button;
                    if (button != null && button.Enabled && button.Visible && (button.Text == "Start" || button.Text == "OK" || button.Text == "Close"))
                    {
                        Report("clicked=" + form.Text + ":" + button.Text);
                        button.PerformClick();
                        // Only one button is pressed per tick, so a chain of dialogs is answered
                        // one step every 700 ms.
                        return;
                    }
                }
            }
        }

        void ReportAbout()
        {
            foreach (Form form in new System.Collections.ArrayList(Application.OpenForms))
            {
                // The about box is found by its Name, and its SubModul and Version properties are
                // read through reflection.
                if (form.Name == "AboutBox")
                {
                    Report("about.text=" + form.Text);
                    Report("about.submodul=" + form.GetType().GetProperty("SubModul").GetValue(form, null));
                    Report("about.version=" + form.GetType().GetProperty("Version").GetValue(form, null));
                    // Find searches all nested controls for tpagMain and takes the first match.
                    // Each of its child controls is cast to ListView, and its item texts are
                    // reported as moduls.
                    foreach (Control page in form.Controls.Find("tpagMain", true)[0].Controls)
                    {
                        foreach (ListViewItem item in ((ListView)page).Items)
                        {
                            Report("about.modul=" + item.Text);
                        }
                    }
                    form.Close();
                }
            }
        }
    }
}
