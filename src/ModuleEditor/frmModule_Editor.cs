/*
 * Redraws the module map by rebuilding, for each list in the GIT data, an array of ModItem records
 * and drawing a marker for each record onto the shared bitmap bmp. Point items (creatures,
 * placeables, doors, sounds, waypoints, stores, cameras) are converted from world to pixel
 * coordinates by scaling with nudXmul/nudYmul, subtracting nudXoff/nudYoff and passing Y through
 * invy. Each point item gets a colored 3x3 box, and five of these lists also get a white facing
 * line. Triggers and encounters become polygons whose Regions are kept in arrays indexed like
 * their ModItem arrays. Every array is replaced on each call, so it reflects the last draw and the
 * scale and offset values at that time.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Collections.Generic;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace kotor_tool
{
	public partial class frmModule_Editor : frmParent
	{
		/// <summary>
		/// Reads every supported GIT list in a fixed order and draws onto bmp. The item that
		/// IsEqual to IndicatedModItem is marked with IndicateModItem. Reads outside the try blocks
		/// are not guarded, so a failed read or conversion there leaves Draw.
		/// </summary>
		public void Draw()
		{
			// The array is sized from the list count. An empty list gives length 0, so
			// GetUpperBound(0) returns -1 and the loop body never runs.
			this.CreatureArr = new ModItem[this.GITfile.GetListItemCount("Creature List")];
			int upperBound = this.CreatureArr.GetUpperBound(0);
			int i;
			int count;
			int positionX;
			int positionY;
			float worldX;
			float worldY;
			Color color;
			// Start time for the creature timing that is written to the console after this loop.
			long ticks = DateAndTime.Now.Ticks;
			for (i = 0; i <= upperBound; i++)
			{
				worldX = Conversions.ToSingle(this.GITfile.GetNodeValue("Creature List(" + Conversions.ToString(i) + ").XPosition"));
				worldY = Conversions.ToSingle(this.GITfile.GetNodeValue("Creature List(" + Conversions.ToString(i) + ").YPosition"));
				// Pixel X is Math.Round(nudXmul * worldX) minus nudXoff. For example, with nudXmul
				// 10, worldX 3.26 and nudXoff 5, 32.6 rounds to 33 and the result is 28.
				// Math.Round uses round-half-to-even, so 32.5 becomes 32.
				positionX = Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudXmul.Value) * worldX))) - this.nudXoff.Value);
				// Y uses the same scale and offset step with the Y controls, and the result then
				// goes through invy.
				positionY = this.invy(Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudYmul.Value) * worldY))) - this.nudYoff.Value));
				// The ModItem keeps both pixel and world coordinates, the TemplateResRef as its
				// label, and the list path "Creature List(i)". The record is stored before the
				// guarded drawing below, so it stays in the array even if drawing fails.
				this.CreatureArr[i] = new ModItem(positionX, positionY, worldX, worldY, Conversions.ToString(this.GITfile.GetNodeValue("Creature List(" + Conversions.ToString(i) + ").TemplateResRef")), "Creature List(" + Conversions.ToString(i) + ")");
				// These are the field names this list uses for its position. They match the
				// XPosition and YPosition fields read above.
				this.CreatureArr[i].XPosAccessor = "XPosition";
				this.CreatureArr[i].YPosAccessor = "YPosition";
				this.CreatureArr[i].ZPosAccessor = "ZPosition";
				// Each list assigns its own distinct ItemType value.
				this.CreatureArr[i].ItemType = 2027;
				// The indicator is drawn before the line and box, so the item's own marker is
				// painted on top of it.
				if (this.CreatureArr[i].IsEqual(this.IndicatedModItem))
				{
					this.IndicateModItem(Graphics.FromImage((Image)this.bmp), positionX, positionY);
				}
				// Only the drawing is guarded. A bad orientation value or drawing error skips this
				// item's line and box, and the loop continues.
				try
				{
					// DrawLine arguments run from the item's pixel to (positionX +
					// XOrientation*nudXmul, positionY - YOrientation*nudYmul). With XOrientation
					// 1, YOrientation 0 and nudXmul 10, the line runs 10 pixels in +X. The Y term
					// is subtracted, so its sign is the opposite of X.
					object[] Arguments = new object[]
					{
						new Pen(Color.White, 1f),
						positionX,
						positionY,
						Operators.AddObject(positionX, Operators.MultiplyObject(this.GITfile.GetNodeValue("Creature List(" + Conversions.ToString(i) + ").XOrientation"), this.nudXmul.Value)),
						Operators.SubtractObject(positionY, Operators.MultiplyObject(this.GITfile.GetNodeValue("Creature List(" + Conversions.ToString(i) + ").YOrientation"), this.nudYmul.Value))
					};
					// Marks arguments 1 and 2 (positionX, positionY) as candidates to copy back
					// after the late-bound call. The late binder updates these flags.
					bool[] copyBack = new bool[]
					{
						false,
						true,
						true,
						false,
						false
					};
					// DrawLine is invoked through late binding because the endpoint values above
					// are objects produced by Operators.
					NewLateBinding.LateCall(Graphics.FromImage((Image)this.bmp), null, "DrawLine", Arguments, null, null, copyBack, true);
					// positionX and positionY are re-read from Arguments only when their copyBack
					// flag is still set. The box below uses whatever values result.
					if (copyBack[2])
					{
						positionY = Conversions.ToInteger(Arguments[2]);
					}
					if (copyBack[1])
					{
						positionX = Conversions.ToInteger(Arguments[1]);
					}
					// A hot pink box marks creatures.
					this.Draw3x3Box(this.bmp, positionX, positionY, Color.HotPink);
				}
				catch (SystemException ex)
				{
					// The exception is recorded in the VB error state and cleared at once, so
					// nothing is reported.
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
				}
			}
			// Elapsed creature time, in milliseconds, is written to the console.
			TimeSpan timeSpan = new TimeSpan(DateAndTime.Now.Ticks - ticks);
			Console.WriteLine("Creatures Drawing Time: " + Conversions.ToString(timeSpan.TotalMilliseconds));
			// The start time is reset here, so the next console figure covers only placeables.
			ticks = DateAndTime.Now.Ticks;

			// Placeables read their position from the fields X and Y, not XPosition/YPosition, and
			// their accessors below match those fields.
			this.PlaceableArr = new ModItem[this.GITfile.GetListItemCount("Placeable List")];
			upperBound = this.PlaceableArr.GetUpperBound(0);
			for (i = 0; i <= upperBound; i++)
			{
				worldX = Conversions.ToSingle(this.GITfile.GetNodeValue("Placeable List(" + Conversions.ToString(i) + ").X"));
				worldY = Conversions.ToSingle(this.GITfile.GetNodeValue("Placeable List(" + Conversions.ToString(i) + ").Y"));
				positionX = Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudXmul.Value) * worldX))) - this.nudXoff.Value);
				positionY = this.invy(Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudYmul.Value) * worldY))) - this.nudYoff.Value));
				this.PlaceableArr[i] = new ModItem(positionX, positionY, worldX, worldY, Conversions.ToString(this.GITfile.GetNodeValue("Placeable List(" + Conversions.ToString(i) + ").TemplateResRef")), "Placeable List(" + Conversions.ToString(i) + ")");
				this.PlaceableArr[i].XPosAccessor = "X";
				this.PlaceableArr[i].YPosAccessor = "Y";
				this.PlaceableArr[i].ZPosAccessor = "Z";
				this.PlaceableArr[i].ItemType = 2044;
				if (this.PlaceableArr[i].IsEqual(this.IndicatedModItem))
				{
					this.IndicateModItem(Graphics.FromImage((Image)this.bmp), positionX, positionY);
				}
				try
				{
					// worldX is reused to hold the bearing in radians. The ModItem has already
					// captured the world X coordinate.
					worldX = Conversions.ToSingle(this.GITfile.GetNodeValue("Placeable List(" + Conversions.ToString(i) + ").Bearing"));
					// The facing line ends at (positionX - cos(bearing)*nudXmul, positionY +
					// sin(bearing)*nudYmul). With bearing 0 and nudXmul 10, it runs 10 pixels
					// toward -X.
					Graphics.FromImage((Image)this.bmp).DrawLine(new Pen(Color.White, 1f), positionX, positionY, positionX - (int)Math.Round(Math.Cos((double)worldX) * Convert.ToDouble(this.nudXmul.Value)), positionY + (int)Math.Round(Math.Sin((double)worldX) * Convert.ToDouble(this.nudYmul.Value)));
					this.Draw3x3Box(this.bmp, positionX, positionY, Color.LightGreen);
				}
				catch (SystemException ex)
				{
					ProjectData.SetProjectError(ex);
					// Logs the error with the start point and computed end point. If reading the
					// bearing itself failed, worldX still holds the X coordinate, and the logged
					// end point is computed from that value.
					string text = ex.Message
						+ ":  " + Conversions.ToString(positionX)
						+ "  " + Conversions.ToString(positionY)
						+ "  " + Conversions.ToString(positionX - (int)Math.Round(Math.Cos((double)worldX) * Convert.ToDouble(this.nudXmul.Value)))
						+ "  " + Conversions.ToString(positionY + (int)Math.Round(Math.Sin((double)worldX) * Convert.ToDouble(this.nudYmul.Value)));
					Console.WriteLine(text);
					ProjectData.ClearProjectError();
				}
			}
			// After this point ticks is not reset again, so the final "Drawing Time" covers
			// everything from placeables through encounters.
			timeSpan = new TimeSpan(DateAndTime.Now.Ticks - ticks);
			Console.WriteLine("Placeables Drawing Time: " + Conversions.ToString(timeSpan.TotalMilliseconds));

			// Doors use the same X/Y field names as placeables but draw a yellow box.
			this.DoorArr = new ModItem[this.GITfile.GetListItemCount("Door List")];
			upperBound = this.DoorArr.GetUpperBound(0);
			for (i = 0; i <= upperBound; i++)
			{
				worldX = Conversions.ToSingle(this.GITfile.GetNodeValue("Door List(" + Conversions.ToString(i) + ").X"));
				worldY = Conversions.ToSingle(this.GITfile.GetNodeValue("Door List(" + Conversions.ToString(i) + ").Y"));
				positionX = Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudXmul.Value) * worldX))) - this.nudXoff.Value);
				positionY = this.invy(Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudYmul.Value) * worldY))) - this.nudYoff.Value));
				this.DoorArr[i] = new ModItem(positionX, positionY, worldX, worldY, Conversions.ToString(this.GITfile.GetNodeValue("Door List(" + Conversions.ToString(i) + ").TemplateResRef")), "Door List(" + Conversions.ToString(i) + ")");
				this.DoorArr[i].XPosAccessor = "X";
				this.DoorArr[i].YPosAccessor = "Y";
				this.DoorArr[i].ZPosAccessor = "Z";
				this.DoorArr[i].ItemType = 2042;
				if (this.DoorArr[i].IsEqual(this.IndicatedModItem))
				{
					this.IndicateModItem(Graphics.FromImage((Image)this.bmp), positionX, positionY);
				}
				try
				{
					// The door's line direction is Bearing plus π/2, computed with late-bound
					// addition. Bearing 0 becomes π/2, so cos ≈ 0 and sin = 1, and the line ends
					// near (positionX, positionY + nudYmul).
					worldX = Conversions.ToSingle(Operators.AddObject(this.GITfile.GetNodeValue("Door List(" + Conversions.ToString(i) + ").Bearing"), Math.PI / 2));
					Graphics.FromImage((Image)this.bmp).DrawLine(new Pen(Color.White, 1f), positionX, positionY, positionX - (int)Math.Round(Math.Cos((double)worldX) * Convert.ToDouble(this.nudXmul.Value)), positionY + (int)Math.Round(Math.Sin((double)worldX) * Convert.ToDouble(this.nudYmul.Value)));
					this.Draw3x3Box(this.bmp, positionX, positionY, Color.Yellow);
				}
				catch (SystemException ex)
				{
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
				}
			}

			// Sounds get a blue box only, with no facing line.
			this.SoundArr = new ModItem[this.GITfile.GetListItemCount("SoundList")];
			upperBound = this.SoundArr.GetUpperBound(0);
			for (i = 0; i <= upperBound; i++)
			{
				worldX = Conversions.ToSingle(this.GITfile.GetNodeValue("SoundList(" + Conversions.ToString(i) + ").XPosition"));
				worldY = Conversions.ToSingle(this.GITfile.GetNodeValue("SoundList(" + Conversions.ToString(i) + ").YPosition"));
				positionX = Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudXmul.Value) * worldX))) - this.nudXoff.Value);
				positionY = this.invy(Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudYmul.Value) * worldY))) - this.nudYoff.Value));
				this.SoundArr[i] = new ModItem(positionX, positionY, worldX, worldY, Conversions.ToString(this.GITfile.GetNodeValue("SoundList(" + Conversions.ToString(i) + ").TemplateResRef")), "SoundList(" + Conversions.ToString(i) + ")");
				this.SoundArr[i].XPosAccessor = "XPosition";
				this.SoundArr[i].YPosAccessor = "YPosition";
				this.SoundArr[i].ZPosAccessor = "ZPosition";
				this.SoundArr[i].ItemType = 2035;
				if (this.SoundArr[i].IsEqual(this.IndicatedModItem))
				{
					this.IndicateModItem(Graphics.FromImage((Image)this.bmp), positionX, positionY);
				}
				try
				{
					this.Draw3x3Box(this.bmp, positionX, positionY, Color.Blue);
				}
				catch (SystemException ex)
				{
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
				}
			}

			// Waypoints draw their facing line the same way creatures do, with a box color chosen
			// per item.
			this.WaypointArr = new ModItem[this.GITfile.GetListItemCount("WaypointList")];
			upperBound = this.WaypointArr.GetUpperBound(0);
			for (i = 0; i <= upperBound; i++)
			{
				worldX = Conversions.ToSingle(this.GITfile.GetNodeValue("WaypointList(" + Conversions.ToString(i) + ").XPosition"));
				worldY = Conversions.ToSingle(this.GITfile.GetNodeValue("WaypointList(" + Conversions.ToString(i) + ").YPosition"));
				positionX = Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudXmul.Value) * worldX))) - this.nudXoff.Value);
				positionY = this.invy(Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudYmul.Value) * worldY))) - this.nudYoff.Value));
				this.WaypointArr[i] = new ModItem(positionX, positionY, worldX, worldY, Conversions.ToString(this.GITfile.GetNodeValue("WaypointList(" + Conversions.ToString(i) + ").TemplateResRef")), "WaypointList(" + Conversions.ToString(i) + ")");
				this.WaypointArr[i].XPosAccessor = "XPosition";
				this.WaypointArr[i].YPosAccessor = "YPosition";
				this.WaypointArr[i].ZPosAccessor = "ZPosition";
				this.WaypointArr[i].ItemType = 2058;
				if (this.WaypointArr[i].IsEqual(this.IndicatedModItem))
				{
					this.IndicateModItem(Graphics.FromImage((Image)this.bmp), positionX, positionY);
				}
				// A waypoint with HasMapNote true is drawn red. All other waypoints are drawn
				// orange.
				if (Conversions.ToBoolean(this.GITfile.GetNodeValue("WaypointList(" + Conversions.ToString(i) + ").HasMapNote")))
				{
					color = Color.Red;
				}
				else
				{
					color = Color.Orange;
				}
				try
				{
					object[] Arguments = new object[]
					{
						new Pen(Color.White, 1f),
						positionX,
						positionY,
						Operators.AddObject(positionX, Operators.MultiplyObject(this.GITfile.GetNodeValue("WaypointList(" + Conversions.ToString(i) + ").XOrientation"), this.nudXmul.Value)),
						Operators.SubtractObject(positionY, Operators.MultiplyObject(this.GITfile.GetNodeValue("WaypointList(" + Conversions.ToString(i) + ").YOrientation"), this.nudYmul.Value))
					};
					bool[] copyBack = new bool[]
					{
						false,
						true,
						true,
						false,
						false
					};
					NewLateBinding.LateCall(Graphics.FromImage((Image)this.bmp), null, "DrawLine", Arguments, null, null, copyBack, true);
					if (copyBack[2])
					{
						positionY = Conversions.ToInteger(Arguments[2]);
					}
					if (copyBack[1])
					{
						positionX = Conversions.ToInteger(Arguments[1]);
					}
					this.Draw3x3Box(this.bmp, positionX, positionY, color);
				}
				catch (SystemException ex)
				{
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
				}
			}

			// Stores are held in MerchantArr. Their label is read from the field ResRef, not
			// TemplateResRef.
			this.MerchantArr = new ModItem[this.GITfile.GetListItemCount("StoreList")];
			upperBound = this.MerchantArr.GetUpperBound(0);
			for (i = 0; i <= upperBound; i++)
			{
				worldX = Conversions.ToSingle(this.GITfile.GetNodeValue("StoreList(" + Conversions.ToString(i) + ").XPosition"));
				worldY = Conversions.ToSingle(this.GITfile.GetNodeValue("StoreList(" + Conversions.ToString(i) + ").YPosition"));
				positionX = Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudXmul.Value) * worldX))) - this.nudXoff.Value);
				positionY = this.invy(Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudYmul.Value) * worldY))) - this.nudYoff.Value));
				this.MerchantArr[i] = new ModItem(positionX, positionY, worldX, worldY, Conversions.ToString(this.GITfile.GetNodeValue("StoreList(" + Conversions.ToString(i) + ").ResRef")), "StoreList(" + Conversions.ToString(i) + ")");
				this.MerchantArr[i].XPosAccessor = "XPosition";
				this.MerchantArr[i].YPosAccessor = "YPosition";
				this.MerchantArr[i].ZPosAccessor = "ZPosition";
				this.MerchantArr[i].ItemType = 2051;
				if (this.MerchantArr[i].IsEqual(this.IndicatedModItem))
				{
					this.IndicateModItem(Graphics.FromImage((Image)this.bmp), positionX, positionY);
				}
				try
				{
					object[] Arguments = new object[]
					{
						new Pen(Color.White, 1f),
						positionX,
						positionY,
						Operators.AddObject(positionX, Operators.MultiplyObject(this.GITfile.GetNodeValue("StoreList(" + Conversions.ToString(i) + ").XOrientation"), this.nudXmul.Value)),
						Operators.SubtractObject(positionY, Operators.MultiplyObject(this.GITfile.GetNodeValue("StoreList(" + Conversions.ToString(i) + ").YOrientation"), this.nudYmul.Value))
					};
					bool[] copyBack = new bool[]
					{
						false,
						true,
						true,
						false,
						false
					};
					NewLateBinding.LateCall(Graphics.FromImage((Image)this.bmp), null, "DrawLine", Arguments, null, null, copyBack, true);
					if (copyBack[2])
					{
						positionY = Conversions.ToInteger(Arguments[2]);
					}
					if (copyBack[1])
					{
						positionX = Conversions.ToInteger(Arguments[1]);
					}
					// A plum box marks stores.
					this.Draw3x3Box(this.bmp, positionX, positionY, Color.Plum);
				}
				catch (SystemException ex)
				{
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
				}
			}

			// Cameras are counted directly, and the loop runs 0 to count - 1. A count of 0 skips
			// the loop.
			count = this.GITfile.GetListItemCount("CameraList");
			this.CameraArr = new ModItem[count];
			for (i = 0; i <= count - 1; i++)
			{
				// The camera position is one GFFType17 value. Its f1 and f2 are used as world X
				// and Y.
				GFFType17 position = (GFFType17)this.GITfile.GetNodeValue("CameraList(" + Conversions.ToString(i) + ").Position");
				worldX = position.f1;
				worldY = position.f2;
				positionX = Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudXmul.Value) * worldX))) - this.nudXoff.Value);
				positionY = this.invy(Convert.ToInt32(Convert.ToDecimal((int)Math.Round((double)(Convert.ToSingle(this.nudYmul.Value) * worldY))) - this.nudYoff.Value));
				// The CameraID takes the label slot that other lists fill with a resref.
				this.CameraArr[i] = new ModItem(positionX, positionY, worldX, worldY, Conversions.ToString(this.GITfile.GetNodeValue("CameraList(" + Conversions.ToString(i) + ").CameraID")), "CameraList(" + Conversions.ToString(i) + ")");
				// No position accessors are set for cameras, unlike the lists above.
				this.CameraArr[i].ItemType = 6;
				if (this.CameraArr[i].IsEqual(this.IndicatedModItem))
				{
					this.IndicateModItem(Graphics.FromImage((Image)this.bmp), positionX, positionY);
				}
				try
				{
					this.Draw3x3Box(this.bmp, positionX, positionY, Color.Olive);
				}
				catch (SystemException ex)
				{
					ProjectData.SetProjectError(ex);
					ProjectData.ClearProjectError();
				}
			}

			// bmp becomes the picture box image here. Triggers and encounters are then drawn onto
			// this same image.
			this.pbox.Image = (Image)this.bmp;
			// This single Graphics object is shared by all DrawRegionPoints calls below.
			Graphics graphics = Graphics.FromImage(this.pbox.Image);

			// TriggerRegions and TriggerArr are sized together, so index i in one matches index i
			// in the other.
			count = this.GITfile.GetListItemCount("TriggerList");
			this.TriggerRegions = new Region[count];
			this.TriggerArr = new ModItem[count];
			for (i = 0; i <= count - 1; i++)
			{
				float regionX = Conversions.ToSingle(this.GITfile.GetNodeValue("TriggerList(" + Conversions.ToString(i) + ").XPosition"));
				float regionY = Conversions.ToSingle(this.GITfile.GetNodeValue("TriggerList(" + Conversions.ToString(i) + ").YPosition"));
				// The trigger origin in pixels is kept unrounded and, unlike the point items, is
				// not passed through invy. It becomes the ModItem's pixel position after rounding.
				float x = Convert.ToSingle(this.nudXmul.Value) * regionX - Convert.ToSingle(this.nudXoff.Value);
				float y = Convert.ToSingle(this.nudYmul.Value) * regionY - Convert.ToSingle(this.nudYoff.Value);
				// Vertex coordinates are offsets from the trigger origin. Pixel X is
				// ToInteger(nudXmul * (regionX + PointX)) - nudXoff. With regionX 2, PointX 1,
				// nudXmul 10 and nudXoff 5, the result is 25.
				float firstX = Convert.ToSingle(Convert.ToDecimal(Conversions.ToInteger(Operators.MultiplyObject(this.nudXmul.Value, Operators.AddObject(regionX, this.GITfile.GetNodeValue("TriggerList(" + Conversions.ToString(i) + ").Geometry(0).PointX"))))) - this.nudXoff.Value);
				float firstY = this.invy(Convert.ToInt32(Convert.ToDecimal(Conversions.ToInteger(Operators.MultiplyObject(this.nudYmul.Value, Operators.AddObject(regionY, this.GITfile.GetNodeValue("TriggerList(" + Conversions.ToString(i) + ").Geometry(0).PointY"))))) - this.nudYoff.Value));
				// Trigger records get no position accessors. Their label is the TemplateResRef.
				this.TriggerArr[i] = new ModItem((int)Math.Round((double)x), (int)Math.Round((double)y), regionX, regionY, Conversions.ToString(this.GITfile.GetNodeValue("TriggerList(" + Conversions.ToString(i) + ").TemplateResRef")), "TriggerList(" + Conversions.ToString(i) + ")");
				this.TriggerArr[i].ItemType = 2032;
				this.TriggerArr[i].GeometryList = new ArrayList();
				// Vertex 0 is added first, and the loop below appends vertices 1 through lastPoint
				// in list order.
				this.TriggerArr[i].GeometryList.Add(new Point((int)Math.Round((double)firstX), (int)Math.Round((double)firstY)));
				// lastPoint is the index of the last Geometry entry.
				int lastPoint = this.GITfile.GetListItemCount("TriggerList(" + Conversions.ToString(i) + ").Geometry") - 1;
				for (int point = 1; point <= lastPoint; point++)
				{
					// worldX and worldY are reused here to hold vertex pixel coordinates, not
					// world values.
					worldX = Convert.ToSingle(Convert.ToDecimal(Conversions.ToInteger(Operators.MultiplyObject(this.nudXmul.Value, Operators.AddObject(regionX, this.GITfile.GetNodeValue("TriggerList(" + Conversions.ToString(i) + ").Geometry(" + Conversions.ToString(point) + ").PointX"))))) - this.nudXoff.Value);
					worldY = this.invy(Convert.ToInt32(Convert.ToDecimal(Conversions.ToInteger(Operators.MultiplyObject(this.nudYmul.Value, Operators.AddObject(regionY, this.GITfile.GetNodeValue("TriggerList(" + Conversions.ToString(i) + ").Geometry(" + Conversions.ToString(point) + ").PointY"))))) - this.nudYoff.Value));
					try
					{
						this.TriggerArr[i].GeometryList.Add(new Point((int)Math.Round((double)worldX), (int)Math.Round((double)worldY)));
					}
					catch (SystemException ex)
					{
						ProjectData.SetProjectError(ex);
						ProjectData.ClearProjectError();
					}
				}
				// The indicator for a trigger is placed at the average of its vertex pixels. For
				// example, (0,0), (10,0), (10,10) and (0,10) average to (5,5).
				if (this.TriggerArr[i].IsEqual(this.IndicatedModItem))
				{
					worldX = 0f;
					worldY = 0f;
					for (int point = 0; point <= lastPoint; point++)
					{
						// The Point values in GeometryList are read through late-bound X and Y
						// because ArrayList holds objects.
						worldX = Conversions.ToSingle(Operators.AddObject(worldX, NewLateBinding.LateGet(this.TriggerArr[i].GeometryList[point], null, "X", new object[0], null, null, null)));
						worldY = Conversions.ToSingle(Operators.AddObject(worldY, NewLateBinding.LateGet(this.TriggerArr[i].GeometryList[point], null, "Y", new object[0], null, null, null)));
					}
					// lastPoint + 1 is the number of vertices, counting vertex 0.
					worldX = (int)Math.Round((double)(worldX / (lastPoint + 1)));
					worldY = (int)Math.Round((double)(worldY / (lastPoint + 1)));
					// The indicator is drawn before the polygon, so the polygon is painted over
					// it.
					this.IndicateModItem(Graphics.FromImage((Image)this.bmp), (int)Math.Round((double)worldX), (int)Math.Round((double)worldY));
				}
				// DrawRegionPoints draws the vertex polygon and returns a Region, which is stored
				// at the same index as the trigger's ModItem.
				this.TriggerRegions[i] = this.DrawRegionPoints(graphics, this.TriggerArr[i].GeometryList, Color.MediumTurquoise, true);
			}

			// Encounters mirror triggers, with their own region and item arrays sized from one
			// count.
			count = this.GITfile.GetListItemCount("Encounter List");
			this.EncounterRegions = new Region[count];
			this.EncounterArr = new ModItem[count];
			for (i = 0; i <= count - 1; i++)
			{
				float regionX = Conversions.ToSingle(this.GITfile.GetNodeValue("Encounter List(" + Conversions.ToString(i) + ").XPosition"));
				float regionY = Conversions.ToSingle(this.GITfile.GetNodeValue("Encounter List(" + Conversions.ToString(i) + ").YPosition"));
				float x = Convert.ToSingle(this.nudXmul.Value) * regionX - Convert.ToSingle(this.nudXoff.Value);
				float y = Convert.ToSingle(this.nudYmul.Value) * regionY - Convert.ToSingle(this.nudYoff.Value);
				float firstX = Convert.ToSingle(Convert.ToDecimal(Conversions.ToInteger(Operators.MultiplyObject(this.nudXmul.Value, Operators.AddObject(regionX, this.GITfile.GetNodeValue("Encounter List(" + Conversions.ToString(i) + ").Geometry(0).X"))))) - this.nudXoff.Value);
				float firstY = this.invy(Convert.ToInt32(Convert.ToDecimal(Conversions.ToInteger(Operators.MultiplyObject(this.nudYmul.Value, Operators.AddObject(regionY, this.GITfile.GetNodeValue("Encounter List(" + Conversions.ToString(i) + ").Geometry(0).Y"))))) - this.nudYoff.Value));
				this.EncounterArr[i] = new ModItem((int)Math.Round((double)x), (int)Math.Round((double)y), regionX, regionY, Conversions.ToString(this.GITfile.GetNodeValue("Encounter List(" + Conversions.ToString(i) + ").TemplateResRef")), "Encounter List(" + Conversions.ToString(i) + ")");
				this.EncounterArr[i].ItemType = 2040;
				this.EncounterArr[i].GeometryList = new ArrayList();
				this.EncounterArr[i].GeometryList.Add(new Point((int)Math.Round((double)firstX), (int)Math.Round((double)firstY)));
				// Unlike triggers, the encounter indicator is placed at vertex 0 and drawn before
				// the remaining vertices are read.
				if (this.EncounterArr[i].IsEqual(this.IndicatedModItem))
				{
					this.IndicateModItem(Graphics.FromImage((Image)this.bmp), (int)Math.Round((double)firstX), (int)Math.Round((double)firstY));
				}
				int lastPoint = this.GITfile.GetListItemCount("Encounter List(" + Conversions.ToString(i) + ").Geometry") - 1;
				for (int point = 1; point <= lastPoint; point++)
				{
					// Encounter points, vertex 0 above included, are read from the fields X and Y.
					worldX = Convert.ToSingle(Convert.ToDecimal(Conversions.ToInteger(Operators.MultiplyObject(this.nudXmul.Value, Operators.AddObject(regionX, this.GITfile.GetNodeValue("Encounter List(" + Conversions.ToString(i) + ").Geometry(" + Conversions.ToString(point) + ").X"))))) - this.nudXoff.Value);
					worldY = this.invy(Convert.ToInt32(Convert.ToDecimal(Conversions.ToInteger(Operators.MultiplyObject(this.nudYmul.Value, Operators.AddObject(regionY, this.GITfile.GetNodeValue("Encounter List(" + Conversions.ToString(i) + ").Geometry(" + Conversions.ToString(point) + ").Y"))))) - this.nudYoff.Value));
					try
					{
						this.EncounterArr[i].GeometryList.Add(new Point((int)Math.Round((double)worldX), (int)Math.Round((double)worldY)));
					}
					catch (SystemException ex)
					{
						ProjectData.SetProjectError(ex);
						ProjectData.ClearProjectError();
					}
				}
				// Encounter polygons are drawn in teal, and their Regions are kept by index like
				// the triggers.
				this.EncounterRegions[i] = this.DrawRegionPoints(graphics, this.EncounterArr[i].GeometryList, Color.Teal, true);
			}
			// This figure covers placeables through encounters, since ticks was last reset before
			// placeables.
			timeSpan = new TimeSpan(DateAndTime.Now.Ticks - ticks);
			Console.WriteLine("Drawing Time: " + Conversions.ToString(timeSpan.TotalMilliseconds));
		}
	}
}
