using System.Drawing;
using System.Windows.Forms;

namespace kotor_tool
{
	public partial class frmModule_Editor
	{
		public PictureBox pbox;
		public NumericUpDown nudXmul;
		public NumericUpDown nudYmul;
		public NumericUpDown nudXoff;
		public NumericUpDown nudYoff;

		private void InitializeComponent()
		{
			this.pbox = new PictureBox();
			this.nudXmul = this.AddBox("X scale", 0, 1m);
			this.nudYmul = this.AddBox("Y scale", 1, 1m);
			this.nudXoff = this.AddBox("X offset", 2, -10000m);
			this.nudYoff = this.AddBox("Y offset", 3, -10000m);
			this.nudXmul.Value = 10m;
			this.nudYmul.Value = 10m;
			this.pbox.BackColor = Color.FromArgb(32, 32, 32);
			this.pbox.Location = new Point(8, 40);
			this.pbox.Size = new Size(640, 640);
			this.pbox.MouseClick += this.pbox_MouseClick;
			this.Controls.Add(this.pbox);
			this.ClientSize = new Size(656, 688);
			this.Text = "Module Editor";
			this.Load += this.Redraw;
			this.nudXmul.ValueChanged += this.Redraw;
			this.nudYmul.ValueChanged += this.Redraw;
			this.nudXoff.ValueChanged += this.Redraw;
			this.nudYoff.ValueChanged += this.Redraw;
		}

		// A short label and its box, in column column of the row above the map.
		private NumericUpDown AddBox(string text, int column, decimal minimum)
		{
			Label label = new Label();
			label.Text = text;
			label.Location = new Point(8 + column * 160, 12);
			label.Size = new Size(64, 20);
			NumericUpDown box = new NumericUpDown();
			box.Minimum = minimum;
			box.Maximum = 10000m;
			box.Location = new Point(72 + column * 160, 8);
			box.Size = new Size(80, 20);
			this.Controls.Add(label);
			this.Controls.Add(box);
			return box;
		}
	}
}
