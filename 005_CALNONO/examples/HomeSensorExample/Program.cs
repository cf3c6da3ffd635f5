// Example: ucHomeSensorVisualizer with an interrupter arc and an axis position.
// HomeSensorExample.exe [arcStartDegs arcLengthDegs axisPositionDegs]   (defaults 30 120 60)
using System;
using System.Globalization;
using System.Windows.Forms;
using CALNONO.UserControls;

static class HomeSensorExample
{
    [STAThread]
    static void Main(string[] args)
    {
        double[] v = { 30, 120, 60 };
        for (int i = 0; i < args.Length && i < 3; i++)
            v[i] = double.Parse(args[i], CultureInfo.InvariantCulture);
        var visualizer = new ucHomeSensorVisualizer { Dock = DockStyle.Fill, InterrupterStartAngleDegs = v[0], InterrupterLengthDegs = v[1], AxisPositionDegs = v[2] };
        var form = new Form { Width = 300, Height = 300, Text = "Interrupted: " + visualizer.IsInterrupted };
        form.Controls.Add(visualizer);
        Application.Run(form);
    }
}
