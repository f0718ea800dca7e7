namespace AILabel {
    using Microsoft.VisualBasic;
    
    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class RainbowLlmLabel : System.Windows.Forms.UserControl {
        
        private System.ComponentModel.IContainer components;
        
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
            this.SuspendLayout();
            //
            //RainbowLlmLabel
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(96.0F, 96.0F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.DoubleBuffered = true;
            this.Name = "RainbowLlmLabel";
            this.ResumeLayout(false);
        }
    }
}
