namespace AILabel {
    using Microsoft.VisualBasic;

    [Microsoft.VisualBasic.CompilerServices.DesignerGenerated()]
    public partial class AILabelControl : System.Windows.Forms.UserControl {
    
        private System.ComponentModel.IContainer components;
        
        internal virtual System.Windows.Forms.PictureBox PictureBox1 {
            get {
                return this._PictureBox1;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._PictureBox1 = value;
            }
        }
        
        internal virtual System.Windows.Forms.Label LabelResult {
            get {
                return this._LabelResult;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._LabelResult = value;
            }
        }
        
        public virtual AILabel.RainbowLlmLabel LabelStatus {
            get {
                return this._LabelStatus;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._LabelStatus = value;
            }
        }
        
        internal virtual System.Windows.Forms.TableLayoutPanel TableLayoutPanel1 {
            get {
                return this._TableLayoutPanel1;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._TableLayoutPanel1 = value;
            }
        }
        
        public virtual System.Windows.Forms.Label LabelStats {
            get {
                return this._LabelStats;
            }
            [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
            set {
                this._LabelStats = value;
            }
        }
        
        [System.Diagnostics.DebuggerNonUserCode()]
        protected override void Dispose(bool disposing) {
            try {
                if (disposing && (this.components != null)) {
                    this.components.Dispose();
                }
            }
            finally {
                base.Dispose(disposing);
            }
        }
        
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
            this.PictureBox1 = new System.Windows.Forms.PictureBox();
            this.LabelStatus = new AILabel.RainbowLlmLabel();
            this.LabelResult = new System.Windows.Forms.Label();
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.LabelStats = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit();
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // PictureBox1
            // 
            this.PictureBox1.Dock = System.Windows.Forms.DockStyle.Top;
            this.PictureBox1.Image = global::AILabel.My.Resources.Resources.icons8_ai;
            this.PictureBox1.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.PictureBox1.Location = new System.Drawing.Point(3, 3);
            this.PictureBox1.Name = "PictureBox1";
            this.PictureBox1.Size = new System.Drawing.Size(28, 24);
            this.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.PictureBox1.TabIndex = 35;
            this.PictureBox1.TabStop = false;
            // 
            // LabelStatus
            // 
            this.LabelStatus.AnimateDots = true;
            this.LabelStatus.BackColor = System.Drawing.Color.Transparent;
            this.LabelStatus.Dock = System.Windows.Forms.DockStyle.Top;
            this.LabelStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LabelStatus.FontSize = 9F;
            this.LabelStatus.ForeColor = System.Drawing.Color.White;
            this.LabelStatus.FrameInterval = 20;
            this.LabelStatus.HueSpread = 0.01F;
            this.LabelStatus.LabelText = "Idle";
            this.LabelStatus.Location = new System.Drawing.Point(109, 3);
            this.LabelStatus.Name = "LabelStatus";
            this.LabelStatus.Size = new System.Drawing.Size(259, 27);
            this.LabelStatus.State = AILabel.LlmAnimationState.Idle;
            this.LabelStatus.TabIndex = 34;
            // 
            // LabelResult
            // 
            this.LabelResult.AutoSize = true;
            this.LabelResult.Dock = System.Windows.Forms.DockStyle.Fill;
            this.LabelResult.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.LabelResult.ForeColor = System.Drawing.Color.DarkSlateGray;
            this.LabelResult.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.LabelResult.Location = new System.Drawing.Point(374, 3);
            this.LabelResult.Margin = new System.Windows.Forms.Padding(3);
            this.LabelResult.Name = "LabelResult";
            this.LabelResult.Padding = new System.Windows.Forms.Padding(0, 5, 0, 0);
            this.LabelResult.Size = new System.Drawing.Size(217, 185);
            this.LabelResult.TabIndex = 33;
            this.LabelResult.Text = "sdgfsdfdsf";
            this.LabelResult.Visible = false;
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.ColumnCount = 4;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 34F));
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.TableLayoutPanel1.Controls.Add(this.LabelStats, 1, 0);
            this.TableLayoutPanel1.Controls.Add(this.PictureBox1, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.LabelResult, 3, 0);
            this.TableLayoutPanel1.Controls.Add(this.LabelStatus, 2, 0);
            this.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(594, 191);
            this.TableLayoutPanel1.TabIndex = 36;
            // 
            // LabelStats
            // 
            this.LabelStats.AutoSize = true;
            this.LabelStats.Dock = System.Windows.Forms.DockStyle.Fill;
            this.LabelStats.ForeColor = System.Drawing.Color.Gray;
            this.LabelStats.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.LabelStats.Location = new System.Drawing.Point(37, 3);
            this.LabelStats.Margin = new System.Windows.Forms.Padding(3);
            this.LabelStats.Name = "LabelStats";
            this.LabelStats.Padding = new System.Windows.Forms.Padding(0, 3, 0, 0);
            this.LabelStats.Size = new System.Drawing.Size(66, 185);
            this.LabelStats.TabIndex = 36;
            this.LabelStats.Text = "[initializing...]";
            this.LabelStats.Visible = false;
            // 
            // AILabelControl
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.Controls.Add(this.TableLayoutPanel1);
            this.Name = "AILabel";
            this.Size = new System.Drawing.Size(594, 191);
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit();
            this.TableLayoutPanel1.ResumeLayout(false);
            this.TableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
        }
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("PictureBox1")]
        private System.Windows.Forms.PictureBox _PictureBox1;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("LabelResult")]
        private System.Windows.Forms.Label _LabelResult;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("LabelStatus")]
        private AILabel.RainbowLlmLabel _LabelStatus;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("TableLayoutPanel1")]
        private System.Windows.Forms.TableLayoutPanel _TableLayoutPanel1;
        
        [System.Runtime.CompilerServices.AccessedThroughProperty("LabelStats")]
        private System.Windows.Forms.Label _LabelStats;
    }
}
