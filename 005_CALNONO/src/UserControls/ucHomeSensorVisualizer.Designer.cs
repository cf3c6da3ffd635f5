namespace CALNONO.UserControls {
	partial class ucHomeSensorVisualizer {
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing) {
			if (disposing && (components != null)) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary>
		/// Required method for Designer support.
		/// </summary>
		private void InitializeComponent() {
			this.SuspendLayout();
			// 
			// ucHomeSensorVisualizer
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Name = "ucHomeSensorVisualizer";
			this.SizeChanged += new System.EventHandler(this.UcHomeSensorVisualizer_SizeChanged);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.UcHomeSensorVisualizer_Paint);
			this.ResumeLayout(false);
		}

		#endregion
	}
}
