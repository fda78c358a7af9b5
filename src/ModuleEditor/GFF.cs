using System;
using System.Text;

namespace kotor_tool
{
	// A GFF V3.2 file read from its bytes. A path names a field by its label, a list element
	// as Label(i), joined by dots: "TriggerList(0).Geometry(2).PointX".
	public class GFF
	{
		private readonly byte[] data;
		private readonly int structOffset;
		private readonly int fieldOffset;
		private readonly int labelOffset;
		private readonly int fieldDataOffset;
		private readonly int fieldIndicesOffset;
		private readonly int listIndicesOffset;

		public GFF(byte[] data)
		{
			this.data = data;
			this.structOffset = this.IntAt(8);
			this.fieldOffset = this.IntAt(16);
			this.labelOffset = this.IntAt(24);
			this.fieldDataOffset = this.IntAt(32);
			this.fieldIndicesOffset = this.IntAt(40);
			this.listIndicesOffset = this.IntAt(48);
		}

		// The number of elements of the list at path; 0 where the list is missing.
		public int GetListItemCount(string path)
		{
			int field = this.FindField(path);
			return field < 0 ? 0 : this.IntAt(this.listIndicesOffset + this.IntAt(this.fieldOffset + field * 12 + 8));
		}

		// The value of the field at path: numbers boxed as their own type, CResRef and CExoString
		// as string, a Vector as GFFType17; null where the field is missing.
		public object GetNodeValue(string path)
		{
			int field = this.FindField(path);
			if (field < 0)
			{
				return null;
			}
			int inPlace = this.fieldOffset + field * 12 + 8;
			int inData = this.fieldDataOffset + this.IntAt(inPlace);
			switch (this.IntAt(this.fieldOffset + field * 12))
			{
				case 0: return this.data[inPlace];
				case 1: return (sbyte)this.data[inPlace];
				case 2: return BitConverter.ToUInt16(this.data, inPlace);
				case 3: return BitConverter.ToInt16(this.data, inPlace);
				case 4: return BitConverter.ToUInt32(this.data, inPlace);
				case 5: return BitConverter.ToInt32(this.data, inPlace);
				case 6: return BitConverter.ToUInt64(this.data, inData);
				case 7: return BitConverter.ToInt64(this.data, inData);
				case 8: return BitConverter.ToSingle(this.data, inPlace);
				case 9: return BitConverter.ToDouble(this.data, inData);
				case 10: return Encoding.ASCII.GetString(this.data, inData + 4, this.IntAt(inData));
				case 11: return Encoding.ASCII.GetString(this.data, inData + 1, this.data[inData]);
				case 17: return new GFFType17(BitConverter.ToSingle(this.data, inData), BitConverter.ToSingle(this.data, inData + 4), BitConverter.ToSingle(this.data, inData + 8));
				default: return null;
			}
		}

		// The index of the field that path names, or -1 where there is none.
		private int FindField(string path)
		{
			string[] parts = path.Split('.');
			int structIndex = 0;
			for (int p = 0; ; p++)
			{
				string label = parts[p];
				int element = -1;
				int open = label.IndexOf('(');
				if (open >= 0)
				{
					element = int.Parse(label.Substring(open + 1, label.Length - open - 2));
					label = label.Substring(0, open);
				}
				int field = this.FieldOf(structIndex, label);
				if (field < 0 || p == parts.Length - 1)
				{
					return field;
				}
				structIndex = this.IntAt(this.fieldOffset + field * 12 + 8);
				if (element >= 0)
				{
					int list = this.listIndicesOffset + structIndex;
					if (element >= this.IntAt(list))
					{
						return -1;
					}
					structIndex = this.IntAt(list + 4 + element * 4);
				}
			}
		}

		// The index of the field of struct structIndex that has this label, or -1.
		private int FieldOf(int structIndex, string label)
		{
			int structAt = this.structOffset + structIndex * 12;
			int fieldCount = this.IntAt(structAt + 8);
			for (int k = 0; k < fieldCount; k++)
			{
				int field = fieldCount == 1 ? this.IntAt(structAt + 4) : this.IntAt(this.fieldIndicesOffset + this.IntAt(structAt + 4) + k * 4);
				int labelAt = this.labelOffset + this.IntAt(this.fieldOffset + field * 12 + 4) * 16;
				if (Encoding.ASCII.GetString(this.data, labelAt, 16).TrimEnd('\0') == label)
				{
					return field;
				}
			}
			return -1;
		}

		private int IntAt(int offset)
		{
			return BitConverter.ToInt32(this.data, offset);
		}
	}
}
