/*
 * Switches a compact AI indicator between two modes: SetStatus shows the animated status label in
 * Thinking state with one icon, while SetText hides it and shows plain result text with another
 * icon.
 */
namespace AILabel
{
    partial class AILabelControl
    {
        public AILabelControl()
        {
            InitializeComponent();
            // Replaces the icon the designer assigned, so the control starts with AI_24.
            PictureBox1.Image = My.Resources.Resources.AI_24;
        }

        public void SetStatus(string text)
        {
            PictureBox1.Image = My.Resources.Resources.icons8_ai;
            LabelStatus.State = LlmAnimationState.Thinking;
            LabelResult.Visible = false;
            LabelStatus.Visible = true;
            LabelStatus.LabelText = text;
        }
        public void SetText(string text)
        {
            PictureBox1.Image = My.Resources.Resources.AI;
            LabelStatus.Visible = false;
            LabelResult.Visible = true;
            LabelResult.Text = text;
        }
    }
}
