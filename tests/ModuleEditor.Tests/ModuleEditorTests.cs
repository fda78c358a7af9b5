/*
 * Drives the module editor form on sample GIT files. Each test opens the form so that its Load
 * handler draws the map, then reads item arrays and bitmap pixels or raises clicks on the picture
 * box. One test patches the file's bytes before opening it. At assumes the boxes still hold scale
 * 10 and offset 0, so a test that changes them reads pixels directly.
 */
using System;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using kotor_tool;
using Xunit;

public class ModuleEditorTests
{
	// The bytes of a sample GIT.
	internal static byte[] Sample(string name)
	{
		return File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name));
	}

	// The editor on a GIT file, shown as the program shows it: its Load draws the map.
	private static frmModule_Editor Open(byte[] git)
	{
		frmModule_Editor editor = new frmModule_Editor(new GFF(git));
		// Show raises Load, which InitializeComponent wires to Redraw, so bmp is only set after
		// this call.
		editor.Show();
		return editor;
	}

	// The pixel of the map at world (x, y), with the boxes at scale 10 and offset 0.
	private static int At(frmModule_Editor editor, float x, float y)
	{
		// At scale 10, world (10, 10) gives column 100 and row invy(100) = 639 - 100 = 539 on the
		// 640-pixel box.
		return editor.bmp.GetPixel((int)Math.Round(x * 10), editor.invy((int)Math.Round(y * 10))).ToArgb();
	}

	// A click on the picture box, raised as the control raises it.
	private static void Click(frmModule_Editor editor, int x, int y)
	{
		// OnMouseClick is protected, so it is invoked by reflection to raise MouseClick and reach
		// pbox_MouseClick without a real pointer.
		typeof(Control).GetMethod("OnMouseClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(editor.pbox, new object[] { new MouseEventArgs(MouseButtons.Left, 1, x, y, 0) });
	}

	[Fact]
	public void DrawsEveryKindOfItemInItsColour()
	{
		using (frmModule_Editor editor = Open(Sample("a.git")))
		{
			Assert.Equal(new[] { 2, 2, 1, 1, 2, 1, 2, 1, 1 }, new[] { editor.CreatureArr.Length, editor.PlaceableArr.Length, editor.DoorArr.Length, editor.SoundArr.Length, editor.WaypointArr.Length, editor.MerchantArr.Length, editor.CameraArr.Length, editor.TriggerArr.Length, editor.EncounterArr.Length });
			Assert.Equal(Color.HotPink.ToArgb(), At(editor, 10f, 10f));
			Assert.Equal(Color.LightGreen.ToArgb(), At(editor, 20f, 10f));
			Assert.Equal(Color.Yellow.ToArgb(), At(editor, 30f, 10f));
			Assert.Equal(Color.Blue.ToArgb(), At(editor, 40f, 10f));
			Assert.Equal(Color.Red.ToArgb(), At(editor, 50f, 10f));
			Assert.Equal(Color.Orange.ToArgb(), At(editor, 50f, 20f));
			Assert.Equal(Color.Plum.ToArgb(), At(editor, 10f, 50f));
			Assert.Equal(Color.Olive.ToArgb(), At(editor, 35f, 55f));
			Assert.Equal(Color.MediumTurquoise.ToArgb(), At(editor, 45f, 30f));
			Assert.Equal(Color.Teal.ToArgb(), At(editor, 9f, 31f));
		}
	}

	[Fact]
	public void AnItemFarOutsideAndEmptyOrMissingListsLeaveTheRest()
	{
		using (frmModule_Editor editor = Open(Sample("b.git")))
		{
			Assert.Equal(3, editor.CreatureArr.Length);
			Assert.Equal(Color.HotPink.ToArgb(), At(editor, 45f, 45f));
			Assert.Empty(editor.SoundArr);
			Assert.Empty(editor.MerchantArr);
			Assert.Empty(editor.CameraArr);
			Assert.Empty(editor.EncounterRegions);
			Assert.Equal(2, editor.TriggerRegions.Length);
		}
	}

	[Fact]
	public void EachBoxRedrawsTheMap()
	{
		using (frmModule_Editor editor = Open(Sample("a.git")))
		{
			editor.nudXmul.Value = 5m;
			Assert.Equal(50, editor.CreatureArr[0].X);
			editor.nudYmul.Value = 5m;
			Assert.Equal(639 - 50, editor.CreatureArr[0].Y);
			// Pixel x is world x times the scale minus the offset: 10 * 5 - 20 = 30; likewise y
			// gives 50 - (-20) = 70 before the flip.
			editor.nudXoff.Value = 20m;
			Assert.Equal(30, editor.CreatureArr[0].X);
			editor.nudYoff.Value = -20m;
			Assert.Equal(639 - 70, editor.CreatureArr[0].Y);
			Assert.Equal(Color.HotPink.ToArgb(), editor.bmp.GetPixel(30, 639 - 70).ToArgb());
			// At still maps to (100, 539), which is now empty ground, and a fresh bitmap holds 0
			// there.
			Assert.Equal(0, At(editor, 10f, 10f));
		}
	}

	[Fact]
	public void AClickSelectsThePointItemThereAndEmptyGroundSelectsNothing()
	{
		using (frmModule_Editor editor = Open(Sample("a.git")))
		{
			// (102, 537) is within 3 pixels of creature 0 at (100, 539); the cyan square's left
			// edge at x - 5 passes through (95, 539).
			Click(editor, 102, 537);
			Assert.True(editor.CreatureArr[0].IsEqual(editor.IndicatedModItem));
			Assert.Equal(Color.Cyan.ToArgb(), editor.bmp.GetPixel(95, 539).ToArgb());
			Click(editor, 300, 300);
			Assert.Null(editor.IndicatedModItem);
			// The redraw after clicking empty ground uses a new bitmap, so the old mark's pixel
			// reads 0.
			Assert.Equal(0, editor.bmp.GetPixel(95, 539).ToArgb());
		}
	}

	[Fact]
	public void AClickInsideARegionSelectsItsTriggerOrEncounter()
	{
		using (frmModule_Editor editor = Open(Sample("a.git")))
		{
			// No point item lies within 3 pixels of (420, 320), so ModItemAt falls through to the
			// trigger regions.
			Click(editor, 420, 320);
			Assert.True(editor.TriggerArr[0].IsEqual(editor.IndicatedModItem));
			// (445, 289) is the top-left corner of a square marked at (450, 294).
			Assert.Equal(Color.Cyan.ToArgb(), editor.bmp.GetPixel(445, 289).ToArgb());
			Click(editor, 60, 380);
			Assert.True(editor.EncounterArr[0].IsEqual(editor.IndicatedModItem));
		}
	}

	[Fact]
	public void AnEncounterOutlineAndMarkStartAtItsFirstVertex()
	{
		// a.git with the X of the encounter's vertex 0, the first X field that holds 0, set to 4.
		byte[] git = Sample("a.git");
		// Each label is 16 bytes from the label table offset at byte 24; this finds the index of
		// "X".
		int label = 0;
		while (Encoding.ASCII.GetString(git, BitConverter.ToInt32(git, 24) + label * 16, 16).TrimEnd('\0') != "X") label++;
		int field = BitConverter.ToInt32(git, 16);
		while (BitConverter.ToInt32(git, field + 4) != label || BitConverter.ToSingle(git, field + 8) != 0f) field += 12;
		BitConverter.GetBytes(4f).CopyTo(git, field + 8);
		using (frmModule_Editor editor = Open(git))
		{
			Assert.Equal(new Point(90, 389), (Point)editor.EncounterArr[0].GeometryList[0]);
			Click(editor, 100, 370);
			Assert.True(editor.EncounterArr[0].IsEqual(editor.IndicatedModItem));
			// (85, 384) is 5 pixels up and left of vertex 0 at (90, 389), so the mark follows the
			// moved vertex.
			Assert.Equal(Color.Cyan.ToArgb(), editor.bmp.GetPixel(85, 384).ToArgb());
		}
	}
}
