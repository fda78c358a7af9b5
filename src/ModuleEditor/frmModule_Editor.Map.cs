using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace kotor_tool
{
	public partial class frmModule_Editor
	{
		public GFF GITfile;
		public Bitmap bmp;
		public ModItem IndicatedModItem;
		public ModItem[] CreatureArr;
		public ModItem[] PlaceableArr;
		public ModItem[] DoorArr;
		public ModItem[] SoundArr;
		public ModItem[] WaypointArr;
		public ModItem[] MerchantArr;
		public ModItem[] CameraArr;
		public ModItem[] TriggerArr;
		public ModItem[] EncounterArr;
		public Region[] TriggerRegions;
		public Region[] EncounterRegions;

		public frmModule_Editor(GFF GITfile)
		{
			this.GITfile = GITfile;
			this.InitializeComponent();
		}

		// Draws the map afresh on a new bitmap the size of the picture box.
		private void Redraw(object sender, EventArgs e)
		{
			this.bmp = new Bitmap(this.pbox.Width, this.pbox.Height);
			this.Draw();
		}

		// Selects the item under the pointer, or none on empty ground, and redraws the map.
		private void pbox_MouseClick(object sender, MouseEventArgs e)
		{
			this.IndicatedModItem = this.ModItemAt(e.X, e.Y);
			this.Redraw(sender, e);
		}

		// A point item whose box is at (x, y), give or take a few pixels; else the trigger or
		// encounter whose region holds (x, y); else null.
		private ModItem ModItemAt(int x, int y)
		{
			foreach (ModItem[] items in new ModItem[][] { this.CreatureArr, this.PlaceableArr, this.DoorArr, this.SoundArr, this.WaypointArr, this.MerchantArr, this.CameraArr })
			{
				foreach (ModItem item in items)
				{
					if (Math.Abs(item.X - x) <= 3 && Math.Abs(item.Y - y) <= 3)
					{
						return item;
					}
				}
			}
			return RegionItemAt(this.TriggerRegions, this.TriggerArr, x, y) ?? RegionItemAt(this.EncounterRegions, this.EncounterArr, x, y);
		}

		// The item whose region, kept at the same index as the item, holds (x, y); else null.
		private static ModItem RegionItemAt(Region[] regions, ModItem[] items, int x, int y)
		{
			for (int i = 0; i < regions.Length; i++)
			{
				if (regions[i].IsVisible(x, y))
				{
					return items[i];
				}
			}
			return null;
		}

		// Flips y within the bitmap, so that a larger world y is drawn higher.
		public int invy(int y)
		{
			return this.bmp.Height - 1 - y;
		}

		// Sets the 3x3 pixels centred on (x, y); throws outside the bitmap.
		public void Draw3x3Box(Bitmap bitmap, int x, int y, Color color)
		{
			for (int dx = -1; dx <= 1; dx++)
			{
				for (int dy = -1; dy <= 1; dy++)
				{
					bitmap.SetPixel(x + dx, y + dy, color);
				}
			}
		}

		// The mark of the selected item: a square around (x, y).
		public void IndicateModItem(Graphics graphics, int x, int y)
		{
			graphics.DrawRectangle(new Pen(Color.Cyan, 1f), x - 5, y - 5, 10, 10);
		}

		// Draws the outline through points, closed or not, and returns the polygon's region.
		public Region DrawRegionPoints(Graphics graphics, ArrayList points, Color color, bool closed)
		{
			Point[] polygon = (Point[])points.ToArray(typeof(Point));
			if (closed)
			{
				graphics.DrawPolygon(new Pen(color, 1f), polygon);
			}
			else
			{
				graphics.DrawLines(new Pen(color, 1f), polygon);
			}
			GraphicsPath path = new GraphicsPath();
			path.AddPolygon(polygon);
			return new Region(path);
		}
	}
}
