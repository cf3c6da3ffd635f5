/*
 * Builds a dark panel with a heading, four labelled number boxes and a three-choice daylight
 * saving list for the site location. Values move from Config.Location into the controls once, in
 * the constructor, and back only through UpdateConfigClassWithNewValues, so edits stay local to
 * the controls until that call.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CALNONO
{
    /// <summary>
    /// Shows the site location (Config.Location). It loads the values when it is created, as its
    /// panel on the settings form may be hidden; UpdateConfigClassWithNewValues copies them back.
    /// </summary>
    public class ucConfig_Location : UserControl
    {
        TextBox textBoxLongitude, textBoxLatitude, textBoxElevation, textBoxTimezone;
        ComboBox comboBoxDST = new ComboBox();

        public ucConfig_Location()
        {
            BackColor = Color.FromArgb(32, 32, 32);
            ForeColor = Color.White;
            Size = new Size(470, 192);
            Controls.Add(new Label { Text = "Location", Location = new Point(13, 7), Size = new Size(107, 18), ForeColor = Color.FromArgb(128, 128, 255),
                Font = new Font("Microsoft Sans Serif", 11.25F, FontStyle.Bold) });
            // AddRow puts each label and box pair at the given y, with rows 28 pixels apart (35,
            // 63, 91, 119), and the daylight saving row follows the same step at 147.
            textBoxLongitude = AddRow("Longitude (degrees, east positive)", 35);
            textBoxLatitude = AddRow("Latitude (degrees)", 63);
            textBoxElevation = AddRow("Elevation (meters)", 91);
            textBoxTimezone = AddRow("Time zone (hours from UTC)", 119);
            Controls.Add(new Label { Text = "Daylight saving time", Location = new Point(16, 147), Size = new Size(220, 20), TextAlign = ContentAlignment.MiddleLeft });
            // DropDownList allows picking only the listed items, so once an index is set the user
            // cannot leave the list empty or type free text.
            comboBoxDST.DropDownStyle = ComboBoxStyle.DropDownList;
            comboBoxDST.Items.AddRange(new object[] { "Off", "On", "Computer decides" });
            comboBoxDST.Location = new Point(240, 147);
            comboBoxDST.Size = new Size(150, 21);
            Controls.Add(comboBoxDST);

            textBoxLongitude.Text = Config.Location.LongitudeDegree.ToString();
            textBoxLatitude.Text = Config.Location.LatitudeDegree.ToString();
            textBoxElevation.Text = Config.Location.ElevationMeters.ToString();
            textBoxTimezone.Text = Config.Location.Timezone.ToString();
            // The uint cast turns a negative value into a huge one, so one comparison rejects both
            // below 0 and past the last item; a stored -1 becomes 4294967295, fails the test, and
            // the list falls back to ComputerDecides.
            comboBoxDST.SelectedIndex = (uint)Config.Location.DST_Source < comboBoxDST.Items.Count ? Config.Location.DST_Source : (int)enumDaylightSaveSource.ComputerDecides;
        }

        /// <summary>
        /// Adds a 220-wide label at x 16 and a 100-wide text box at x 240 on row y, and returns the
        /// box so the caller can keep it in a field.
        /// </summary>
        TextBox AddRow(string name, int y)
        {
            Controls.Add(new Label { Text = name, Location = new Point(16, y), Size = new Size(220, 20), TextAlign = ContentAlignment.MiddleLeft });
            TextBox t = new TextBox { Location = new Point(240, y), Size = new Size(100, 20), BorderStyle = BorderStyle.FixedSingle,
                BackColor = Color.FromArgb(32, 32, 32), ForeColor = Color.White };
            Controls.Add(t);
            return t;
        }

        /// <summary>
        /// Copies the shown values into Config.Location. A text that is not a number throws, as
        /// the other boxes of the settings form do.
        /// </summary>
        public void UpdateConfigClassWithNewValues()
        {
            Config.Location.LongitudeDegree = Convert.ToDouble(textBoxLongitude.Text);
            Config.Location.LatitudeDegree = Convert.ToDouble(textBoxLatitude.Text);
            Config.Location.ElevationMeters = Convert.ToDouble(textBoxElevation.Text);
            Config.Location.Timezone = Convert.ToDouble(textBoxTimezone.Text);
            // SelectedIndex is stored as it is, so the item order Off, On, Computer decides fixes
            // which number each choice saves as.
            Config.Location.DST_Source = comboBoxDST.SelectedIndex;
        }
    }
}
