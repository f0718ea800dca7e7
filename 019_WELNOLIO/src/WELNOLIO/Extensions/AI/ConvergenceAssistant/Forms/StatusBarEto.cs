/*
 * Builds a status bar for the convergence assistant with a header row and a nested activity row.
 * The header row holds an enable checkbox, buttons that open settings, start data generation or
 * start model training, and a status indicator. The activity row holds progress bars, a cancel
 * button, an elapsed-time clock and CPU and memory readouts. Each job is wired up by assigning
 * progress, status and finish callbacks that marshal updates onto the UI thread, and is then
 * started with a fresh cancellation source. Busy is set when a job starts and cleared by its
 * finish callback, and it is shared with a one-second timer that refreshes the readouts and, while
 * idle, repaints the indicator from the global convergence setting.
 */
using Eto.Drawing;
using Eto.Forms;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Timers;
using WELNOLIO;
using WELNOLIO.SharedClasses.AI.ConvergenceAssistant;
using WELNOLIO.UI.Extensions;

namespace WELNOLIO.Extensions.AI.ConvergenceAssistant.Forms
{
    public class StatusBarEto : TableLayout
    {

        public Label lblWorking;

        public ImageView pictureStatus;

        public Label lblStatus;

        public ProgressBar progressBar2;

        public WELNOLIO.Interfaces.IFlowsheet Flowsheet;

        public ImageView pictureBox3;

        public ProgressBar progressBar1;

        private TableLayout ActivityContainer;

        public ImageView pictureBox2;

        private Label lblCPU;

        private Label lblMEM;

        public ImageView pbClock;

        private Label lbClock;

        private Button btnGenerateData;

        private Button btnCancel;

        private Button btnSettings;

        private Button btnTrainModels;

        /// <summary>
        /// Replaced with a new source each time a job starts; Cancel always targets the most recent
        /// one, which both job kinds share.
        /// </summary>
        private CancellationTokenSource TokenSource;

        /// <summary>
        /// Raises Elapsed on a thread-pool thread, which is why Timer_Elapsed routes every control
        /// change through RunCodeOnUIThread.
        /// </summary>
        private System.Timers.Timer timer;

        /// <summary>
        /// Measures wall time since construction and is paired with the process's processor time to
        /// derive the CPU percentage between ticks.
        /// </summary>
        private Stopwatch sw = new Stopwatch();

        private Process proc = Process.GetCurrentProcess();

        /// <summary>
        /// Job clock shown in lbClock. It is started when a job begins and reset (stopped and
        /// zeroed) by the finish callback, so it reads 00:00:00 between jobs.
        /// </summary>
        private Stopwatch clock = new Stopwatch();

        /// <summary>
        /// Previous and current samples of processor milliseconds and wall milliseconds; each tick
        /// moves the current sample into the previous one before reading new values.
        /// </summary>
        private double prevcpu = 0;

        private double currcpu = 0;

        private long prevtime = 0;

        private long currtime = 0;

        /// <summary>
        /// True from job start until JobFinished runs. It is read on the timer thread so the blue
        /// Busy indicator is not overwritten while a job runs.
        /// </summary>
        private bool Busy = false;

        /// <summary>
        /// Flowsheet is stored before Init and before the timer starts, because every tick calls
        /// Flowsheet.RunCodeOnUIThread.
        /// </summary>
        public StatusBarEto(WELNOLIO.Interfaces.IFlowsheet fs)
        {
            Flowsheet = fs;
            Init();
            sw.Start();
            timer = new System.Timers.Timer();
            timer.Interval = 1000;
            timer.Elapsed += Timer_Elapsed;
            // Started here so readings begin at once. Load starts it again, which has no effect
            // while it is already running, after UnLoad has stopped it.
            timer.Start();
            Load += (s, e) => timer.Start();
            UnLoad += (s, e) => timer.Stop();
        }

        /// <summary>
        /// Creates every control, nests the activity row inside the header row, and ends by hiding
        /// the activity widgets. Handlers are attached here, but they only run later on clicks.
        /// </summary>
        public void Init()
        {

            Spacing = new Size(5, 5);

            var trowconvenh = new TableRow();

            lblWorking = new Label()
            {
                Text = "Working...",
                TextAlignment = TextAlignment.Left,
                VerticalAlignment = VerticalAlignment.Center
            };

            pictureStatus = new ImageView
            {
                Image = Bitmap.FromResource("WELNOLIO.Extensions.AI.ConvergenceAssistant.Icons.green_circle_48px.png"),
                Width = 30,
                Height = 30
            };

            lblStatus = new Label()
            {
                Text = "Active",
                TextColor = Colors.Green,
                TextAlignment = TextAlignment.Left,
                VerticalAlignment = VerticalAlignment.Center
            };

            progressBar2 = new ProgressBar() { Height = 10 };

            progressBar1 = new ProgressBar() { Height = 10 };

            ActivityContainer = new TableLayout() { Spacing = new Size(5, 5) };

            lblCPU = new Label()
            {
                Text = "",
                TextAlignment = TextAlignment.Left,
                VerticalAlignment = VerticalAlignment.Center
            };

            lblMEM = new Label()
            {
                Text = "",
                TextAlignment = TextAlignment.Left,
                VerticalAlignment = VerticalAlignment.Center
            };

            pbClock = new ImageView
            {
                Image = Bitmap.FromResource("WELNOLIO.Extensions.AI.ConvergenceAssistant.Icons.clock_40px.png"),
                Width = 30,
                Height = 30
            };

            lbClock = new Label()
            {
                Text = "00:00:00",
                TextAlignment = TextAlignment.Left,
                VerticalAlignment = VerticalAlignment.Center
            };

            Padding = 5;

            var pictureBox2 = new ImageView
            {
                Image = Bitmap.FromResource("WELNOLIO.Extensions.AI.ConvergenceAssistant.Icons.machine_learning_64px.png"),
                Width = 30,
                Height = 30
            };

            trowconvenh.Cells.Add(new TableCell(pictureBox2));

            trowconvenh.Cells.Add(new TableCell(new Label()
            {
                Text = "Convergence Enhancer    ",
                Font = SystemFonts.Bold(),
                TextAlignment = TextAlignment.Left,
                VerticalAlignment = VerticalAlignment.Center
            }));

            // The initial state follows the global setting. The handler is attached after Checked
            // is set, so building the control does not write the setting back.
            var chkEnabled = new CheckBox()
            {
                Text = "Enabled    ",
                Checked = WELNOLIO.GlobalSettings.Settings.AIAssistedConvergenceLevel != WELNOLIO.GlobalSettings.Settings.AIAssistedConvergenceMode.Disabled,
            };

            chkEnabled.CheckedChanged += ChkEnabled_CheckedChanged;

            trowconvenh.Cells.Add(new TableCell(chkEnabled));

            btnSettings = new Button() { Text = "Settings" };
            btnSettings.Click += (s, e) =>
            {
                WELNOLIO.SharedClasses.AI.ConvergenceAssistant.Manager.DisplayEditor(Flowsheet);
            };

            trowconvenh.Cells.Add(new TableCell(btnSettings));

            btnGenerateData = new Button() { Text = "Generate Data" };
            btnGenerateData.Click += (s, e) =>
            {
                // Any answer other than No proceeds. All callbacks are assigned before the job is
                // started, so early progress or completion is not lost.
                if (MessageBox.Show("Please don't do any changes to the flowsheet until the process is finished. Make sure that your flowsheet is solved and click 'Yes' to proceed.", "AI Assistant Data Generation", MessageBoxButtons.YesNo, MessageBoxType.Warning, MessageBoxDefaultButton.Default) != DialogResult.No)
                {
                    clock.Start();
                    var bgen = new WELNOLIO.AI.ConvergenceAssistant.Classes.BatchDataGenerator();
                    bgen.Progress1 = (p1) =>
                    {
                        Flowsheet.RunCodeOnUIThread(() =>
                        {
                            // Progress arrives as a fraction and is scaled to the bar's
                            // percentage; 0.375 becomes 37 because the int cast truncates.
                            progressBar1.Value = (int)(p1 * 100);
                        });
                    };
                    bgen.Progress2 = (p2) =>
                    {
                        Flowsheet.RunCodeOnUIThread(() =>
                        {
                            progressBar2.Value = (int)(p2 * 100);
                        });
                    };
                    bgen.StatusUpdate = (txt) =>
                    {
                        Flowsheet.RunCodeOnUIThread(() =>
                        {
                            lblWorking.Text = txt;
                        });
                    };

                    ToggleVisibility(true);

                    TokenSource = new CancellationTokenSource();

                    lblStatus.Text = "Busy";
                    lblStatus.TextColor = Colors.Blue;
                    pictureStatus.Image = Bitmap.FromResource("WELNOLIO.Extensions.AI.ConvergenceAssistant.Icons.blue_circle_48px.png");
                    Busy = true;

                    // Busy is cleared directly, but the controls are restored on the UI thread.
                    // The next timer tick then repaints the indicator green or white, and the
                    // solution provider switched off below is turned back on here.
                    bgen.JobFinished = () =>
                    {
                        Busy = false;
                        Flowsheet.RunCodeOnUIThread(() =>
                        {
                            ToggleVisibility(false);
                        });
                        clock.Reset();
                        WELNOLIO.AI.ConvergenceAssistant.MainSolutionProvider.Enabled = true;
                    };

                    // The solution provider stays off for the whole batch run and is turned back
                    // on only by JobFinished.
                    WELNOLIO.AI.ConvergenceAssistant.MainSolutionProvider.Enabled = false;

                    bgen.BatchGenerateDataComps(Flowsheet, TokenSource);
                }
            };

            trowconvenh.Cells.Add(new TableCell(btnGenerateData));

            btnTrainModels = new Button() { Text = "Train Models" };
            btnTrainModels.Click += (s, e) =>
            {
                if (MessageBox.Show("WELNOLIO may crash during model training. Continue?", "Warning", MessageBoxButtons.YesNo, MessageBoxType.Warning, MessageBoxDefaultButton.Default) != DialogResult.No)
                {
                    clock.Start();
                    TokenSource = new CancellationTokenSource();
                    // Compound names are sorted alphabetically. Each property package is cast to
                    // the concrete PropertyPackage type, so any other implementation would throw
                    // InvalidCastException here.
                    List<string> compounds = Flowsheet.SelectedCompounds.Keys.OrderBy(x => x).ToList();
                    List<string> pps = Flowsheet.PropertyPackages.Values.Select(p => ((WELNOLIO.Thermodynamics.PropertyPackages.PropertyPackage)p).ComponentName).ToList();
                    // Packages whose ComponentName is null or empty are dropped before the list is
                    // passed on.
                    pps.RemoveAll(x => x == null);
                    pps.RemoveAll(x => x == "");
                    // These callbacks are assigned on the ModelUpdater type itself, so each click
                    // overwrites whatever a previous run, from any status bar, assigned.
                    WELNOLIO.AI.ConvergenceAssistant.ModelUpdater.Progress1 = (p1) =>
                    {
                        Flowsheet.RunCodeOnUIThread(() =>
                        {
                            progressBar1.Value = (int)(p1 * 100);
                        });
                    };
                    WELNOLIO.AI.ConvergenceAssistant.ModelUpdater.Progress2 = (p2) =>
                    {
                        Flowsheet.RunCodeOnUIThread(() =>
                        {
                            progressBar2.Value = (int)(p2 * 100);
                        });
                    };
                    WELNOLIO.AI.ConvergenceAssistant.ModelUpdater.StatusUpdate = (txt) =>
                    {
                        Flowsheet.RunCodeOnUIThread(() =>
                        {
                            lblWorking.Text = txt;
                        });
                    };
                    lblStatus.Text = "Busy";
                    lblStatus.TextColor = Colors.Blue;
                    pictureStatus.Image = Bitmap.FromResource("WELNOLIO.Extensions.AI.ConvergenceAssistant.Icons.blue_circle_48px.png");
                    Busy = true;
                    // Unlike data generation, this path leaves MainSolutionProvider unchanged.
                    WELNOLIO.AI.ConvergenceAssistant.ModelUpdater.JobFinished = () =>
                    {
                        Busy = false;
                        Flowsheet.RunCodeOnUIThread(() =>
                        {
                            ToggleVisibility(false);
                        });
                        clock.Reset();
                    };
                    ToggleVisibility(true);
                    WELNOLIO.AI.ConvergenceAssistant.ModelUpdater.UpdateAll(TokenSource, compounds, pps);
                }
            };

            trowconvenh.Cells.Add(new TableCell(btnTrainModels));


            var trowactivity = new TableRow();

            trowactivity.Cells.Add(new TableCell(lblWorking));

            // The second argument makes this cell scale, so the two stacked progress bars take the
            // spare width of the activity row.
            trowactivity.Cells.Add(new TableCell(new StackLayout { Orientation = Orientation.Vertical, Items = { progressBar1, progressBar2 }, Spacing = 4, Padding = new Padding(0, 4, 0, 0), HorizontalContentAlignment = HorizontalAlignment.Stretch, VerticalContentAlignment = VerticalAlignment.Stretch }, true));

            btnCancel = new Button() { Text = "Cancel" };
            // This only requests cancellation through the token and hides the activity widgets.
            // Busy, the clock and the disabled start buttons stay as they are until the running
            // job calls JobFinished.
            btnCancel.Click += (s, e) =>
            {
                TokenSource?.Cancel();
                ToggleVisibility(false);
                if (Busy)
                {
                    btnSettings.Enabled = false;
                    btnGenerateData.Enabled = false;
                    btnTrainModels.Enabled = false;
                }
            };

            trowactivity.Cells.Add(new TableCell(btnCancel));

            trowactivity.Cells.Add(new TableCell(pbClock));
            trowactivity.Cells.Add(new TableCell(lbClock));

            var pictureBox3 = new ImageView
            {
                Image = Bitmap.FromResource("WELNOLIO.Extensions.AI.ConvergenceAssistant.Icons.electronics_48px.png"),
                Width = 30,
                Height = 30
            };

            trowactivity.Cells.Add(new TableCell(pictureBox3));
            // ToggleVisibility does not touch the CPU and memory labels, so they stay visible
            // whether or not a job runs.
            trowactivity.Cells.Add(new TableCell(lblCPU));

            var pictureBox4 = new ImageView
            {
                Image = Bitmap.FromResource("WELNOLIO.Extensions.AI.ConvergenceAssistant.Icons.memory_slot_48px.png"),
                Width = 30,
                Height = 30
            };

            trowactivity.Cells.Add(new TableCell(pictureBox4));
            trowactivity.Cells.Add(new TableCell(lblMEM));

            // The whole activity row sits in the header row's scaling cell, between the buttons
            // and the status indicator.
            trowconvenh.Cells.Add(new TableCell(ActivityContainer, true));

            trowconvenh.Cells.Add(new TableCell(pictureStatus));
            trowconvenh.Cells.Add(new TableCell(lblStatus));

            ActivityContainer.Rows.Add(trowactivity);

            Rows.Add(trowconvenh);
            
            // This runs last because it touches controls created above. The bar starts idle, with
            // the activity widgets hidden and the start buttons enabled.
            ToggleVisibility(false);

        }

        /// <summary>
        /// Changes are ignored until the control is loaded. A null (indeterminate) state counts as
        /// unchecked. Checking always sets Advanced, whatever non-disabled level was set before.
        /// </summary>
        private void ChkEnabled_CheckedChanged(object sender, EventArgs e)
        {

            if (Loaded)
            {
                if (((CheckBox)sender).Checked.GetValueOrDefault())
                {
                    WELNOLIO.GlobalSettings.Settings.AIAssistedConvergenceLevel = GlobalSettings.Settings.AIAssistedConvergenceMode.Advanced;
                    btnTrainModels.Enabled = true;
                    btnSettings.Enabled = true;
                    btnGenerateData.Enabled = true;
                    ActivityContainer.Enabled = true;
                }
                else
                {
                    WELNOLIO.GlobalSettings.Settings.AIAssistedConvergenceLevel = GlobalSettings.Settings.AIAssistedConvergenceMode.Disabled;
                    btnTrainModels.Enabled = false;
                    btnSettings.Enabled = false;
                    btnGenerateData.Enabled = false;
                    ActivityContainer.Enabled = false;
                }
            }

        }

        /// <summary>
        /// The single switch between idle and running. Passing true shows cancel, progress, working
        /// text and clock and disables the three start buttons; passing false does the reverse.
        /// </summary>
        private void ToggleVisibility(bool visible)
        {
            btnCancel.Visible = visible;
            lblWorking.Visible = visible;
            progressBar1.Visible = visible;
            progressBar2.Visible = visible;
            btnSettings.Enabled = !visible;
            btnGenerateData.Enabled = !visible;
            btnTrainModels.Enabled = !visible;
            lbClock.Visible = visible;
            pbClock.Visible = visible;
        }

        private void Timer_Elapsed(object sender, ElapsedEventArgs e)
        {
            prevcpu = currcpu;
            currcpu = proc.TotalProcessorTime.TotalMilliseconds;
            prevtime = currtime;
            currtime = sw.ElapsedMilliseconds;
            // Processor time over wall time between ticks, divided across cores; for example, 500
            // ms of CPU in 1000 ms on 4 processors gives 500/1000*100/4 = 12.5%.
            var cpu = (currcpu - prevcpu) / (currtime - prevtime) * 100 / Environment.ProcessorCount;
            // GetTotalMemory(true) forces a full collection before it measures, so each tick pays
            // for a GC. It counts managed heap bytes, so 52,428,800 bytes shows as 50.00 MB.
            var mem = GC.GetTotalMemory(true) / 1024.0 / 1024.0;
            bool updating = false;
            if (Flowsheet != null)
            {
                if (!updating)
                {
                    Flowsheet.RunCodeOnUIThread(() =>
                    {
                        updating = true;
                        // The format gives hours, minutes and seconds, so 187 seconds shows as
                        // 00:03:07.
                        lbClock.Text = clock.Elapsed.ToString(@"hh\:mm\:ss");
                        lblCPU.Text = cpu.ToString("N2") + "%";
                        lblMEM.Text = mem.ToString("N2") + " MB";
                        updating = false;
                    });
                }
            }

            // While a job runs the indicator keeps its blue Busy look. Once idle, each tick
            // redraws it from the global setting, so checkbox changes appear within about a
            // second.
            if (!Busy)
            {
                Flowsheet.RunCodeOnUIThread(() =>
                {
                    if (WELNOLIO.GlobalSettings.Settings.AIAssistedConvergenceLevel != WELNOLIO.GlobalSettings.Settings.AIAssistedConvergenceMode.Disabled)
                    {
                        pictureStatus.Image = Bitmap.FromResource("WELNOLIO.Extensions.AI.ConvergenceAssistant.Icons.green_circle_48px.png");
                        lblStatus.Text = "Active";
                        lblStatus.TextColor = Colors.Green;
                    }
                    else
                    {
                        pictureStatus.Image = Bitmap.FromResource("WELNOLIO.Extensions.AI.ConvergenceAssistant.Icons.white_circle_48px.png");
                        lblStatus.Text = "Disabled";
                        lblStatus.TextColor = Colors.DarkGray;
                    }
                });
            }
        }

    }

}
