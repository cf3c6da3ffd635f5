using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using TalviRen;

namespace CALNONO.UserControls {
	/// <summary>
	/// Displays a circle representing an interrupter disk, with the interrupted and
	/// uninterrupted arcs indicated. The outer black dots represents the location
	/// of the interrupter sensor. The interrupter can be rotated by setting the
	/// AxisPositionDegs property.
	/// </summary>
	public partial class ucHomeSensorVisualizer : UserControl {
		#region Members
		
		double _interrupterStartAngleDegs = 0;
		double _interrupterLengthDegs = 180;
		double _axisPositionDegs = 0;

		#endregion Members

		#region Construction

		/// <summary>
		/// Create a ucHomeSensorVisualizer.
		/// </summary>
		public ucHomeSensorVisualizer() {
			InitializeComponent();
			this.DoubleBuffered = true;
		}
		#endregion Construction
		#region Properties

		/// <summary>
		/// Gets or sets the value that indicates the starting angle of the interrupt arc (in degrees).
		/// </summary>
		public double InterrupterStartAngleDegs {
			get { return _interrupterStartAngleDegs; }
			set { _interrupterStartAngleDegs = value; Invalidate(); }
		}

		/// <summary>
		/// Gets or sets the value that indicates the angular length of the interrupt arc (in degrees).
		/// </summary>
		public double InterrupterLengthDegs {
			get { return _interrupterLengthDegs; }
            set { _interrupterLengthDegs = value; Invalidate(); }
		}

		/// <summary>
		/// Gets or sets the value that indicates the rotation of the disk being visualized (in degrees).
		/// </summary>
		public double AxisPositionDegs {
			get { return _axisPositionDegs; }
            set { _axisPositionDegs = value; Invalidate(); }
		}

		/// <summary>
		/// Gets the value that indicates whether the simulated HOME sensor is being interrupted
		/// by the interrupter, based on the AxisPositionDegs, InterrupterStartAngleDegs and
		/// InterrupterLengthDegs property settings.
		/// </summary>
		public bool IsInterrupted {
			get {
				// s is the axis angle measured from the start of the arc.
				double s = MathUtil.Rerange(AxisPositionDegs - InterrupterStartAngleDegs, 0, 360);
				if (InterrupterLengthDegs < 0) {
					// A negative length runs the arc backwards from its start, so the sensor is
					// covered only in the last |length| degrees, e.g. a length of -30 needs s
					// above 330.
					return s > 360 + InterrupterLengthDegs;
				} else {
					return s < InterrupterLengthDegs;
				}
			}
		}

		#endregion Properties
		#region Event Handlers

		private void UcHomeSensorVisualizer_Paint(object sender, PaintEventArgs e) {
			try {
				Graphics g = e.Graphics;
				g.SmoothingMode = SmoothingMode.AntiAlias;

				int sensorOffset = 10;

				int diameter = Math.Min(ClientRectangle.Width, ClientRectangle.Height) - 2 * sensorOffset;
				if (diameter <= 0)
					return;

				int r = diameter / 2;
				int x = ClientRectangle.Width / 2;
				int y = ClientRectangle.Height / 2;
				int left = x - r;
				int top = y - r;

				g.FillEllipse(Brushes.LightGray, left, top, diameter, diameter);

				Brush bg = IsInterrupted ? Brushes.Red : Brushes.Black;
				// The two marks sit just outside and just inside the rim at the top. The outer one
				// relies on the sensorOffset margin left around the circle.
				g.FillRectangle(bg, x - 2, top - 4 - 4, 4, 4);
				g.FillRectangle(bg, x - 2, top + 4, 4, 4);

				// Rotating about the control centre by the negated axis angle brings the disk
				// angle equal to AxisPositionDegs under the sensor at the top, matching
				// IsInterrupted.
				g.TranslateTransform(x, y);
				float rotation = (float) -AxisPositionDegs;
				g.RotateTransform(rotation);
				g.TranslateTransform(-x, -y);

				if (Math.Abs(InterrupterLengthDegs) > 0.2) {
					using (Pen arcPen = new Pen(Color.Black, 2)) {
						// GDI+ measures arc angles clockwise from three o'clock, so subtracting 90
						// puts zero at the top, where the sensor marks sit.
						g.DrawArc(arcPen, left, top, diameter, diameter, (float)InterrupterStartAngleDegs - 90, (float)InterrupterLengthDegs);
					}
				}

				float len = r * 0.75f;
				g.DrawLine(Pens.Black, x, y, x, y - len);
				g.DrawLine(Pens.Black, x, y - len, x - 4, y - len + 4);
				g.DrawLine(Pens.Black, x, y - len, x + 4, y - len + 4);

				g.ResetTransform();
			} catch (Exception ex) {
				Trace.WriteLine(ex.ToString());
			}
		}

		private void UcHomeSensorVisualizer_SizeChanged(object sender, EventArgs e) {
			// The layout depends on the client size, so a resize forces a full repaint.
			Invalidate();
		}

		#endregion Event Handlers
	}
}
