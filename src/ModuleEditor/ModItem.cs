using System.Collections;

namespace kotor_tool
{
	// One item of the module map: where it is drawn, where it stands in the world, and the node
	// path, such as "Creature List(3)", of its entry in the GIT file.
	public class ModItem
	{
		public int X;
		public int Y;
		public float WorldX;
		public float WorldY;
		public string Name;
		public string NodePath;
		public string XPosAccessor;
		public string YPosAccessor;
		public string ZPosAccessor;
		public int ItemType;
		public ArrayList GeometryList;

		public ModItem(int x, int y, float worldX, float worldY, string name, string nodePath)
		{
			this.X = x;
			this.Y = y;
			this.WorldX = worldX;
			this.WorldY = worldY;
			this.Name = name;
			this.NodePath = nodePath;
		}

		// True when other stands for the same entry of the file.
		public bool IsEqual(ModItem other)
		{
			return other != null && other.NodePath == this.NodePath;
		}
	}
}
