/*
 * A progress dialog: a caller sets the captions and range with initStep, then reports positions
 * through updateProgress and reads cancelPressed, which the Cancel button sets, to find out
 * whether to stop.
 */
using System;
using System.Windows.Forms;

namespace BriveLia
{
    public class frmRun : Form
    {
        public bool cancelPressed;
        private readonly Label lblCaption = new Label { Dock = DockStyle.Top };
        private readonly Label lblSub = new Label { Dock = DockStyle.Top };
        private readonly ProgressBar pbProgress = new ProgressBar { Dock = DockStyle.Top };
        private readonly Button btnCancel = new Button { Text = "Cancel", Dock = DockStyle.Bottom };

        public frmRun()
        {
            Width = 360;
            Height = 150;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            // Top-docked controls added later dock above earlier ones, so the caption ends up at
            // the top, then the subcaption, then the bar.
            Controls.Add(pbProgress);
            Controls.Add(lblSub);
            Controls.Add(lblCaption);
            Controls.Add(btnCancel);
            btnCancel.Click += (s, e) => cancelPressed = true;
        }

        public void initStep(string caption, string subCaption, int min, int max, int step)
        {
            Text = caption;
            lblCaption.Text = caption;
            lblSub.Text = subCaption;
            pbProgress.Minimum = min;
            // A max below min is raised to min, so initStep("a", "b", 5, 2, 1) gives the range 5
            // to 5.
            pbProgress.Maximum = Math.Max(min, max);
            pbProgress.Step = step;
            pbProgress.Value = min;
        }

        public void updateProgress(string caption, string subCaption, int position)
        {
            // An empty caption or subcaption keeps the current label text.
            if (caption != "") lblCaption.Text = caption;
            if (subCaption != "") lblSub.Text = subCaption;
            // An out-of-range position is clamped, so 150 with a maximum of 100 shows 100.
            pbProgress.Value = Math.Max(pbProgress.Minimum, Math.Min(pbProgress.Maximum, position));
            // Pumping messages here repaints the form and handles a Cancel click during the
            // caller's loop.
            Application.DoEvents();
        }
    }
}
