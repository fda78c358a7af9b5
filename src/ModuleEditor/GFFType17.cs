namespace kotor_tool
{
	// A GFF Vector value (field type 17): three floats.
	public class GFFType17
	{
		public float f1;
		public float f2;
		public float f3;

		public GFFType17(float f1, float f2, float f3)
		{
			this.f1 = f1;
			this.f2 = f2;
			this.f3 = f3;
		}
	}
}
