/*
 * Checks GFF path reading against two sample GIT files: nested list elements, strings, bytes and
 * vectors, then the null and zero returned for paths that lead nowhere.
 */
using kotor_tool;
using Xunit;

public class GFFTests
{
	private static GFF Sample(string name)
	{
		return new GFF(ModuleEditorTests.Sample(name));
	}

	[Fact]
	public void ReadsNestedFieldsAndVectors()
	{
		GFF git = Sample("a.git");
		Assert.Equal(10f, git.GetNodeValue("TriggerList(0).Geometry(2).PointX"));
		Assert.Equal(4, git.GetListItemCount("TriggerList(0).Geometry"));
		Assert.Equal("n_trader", git.GetNodeValue("Creature List(1).TemplateResRef"));
		// HasMapNote is field type 0, so it comes back boxed as a byte and must be compared with
		// (byte)1, not the int 1.
		Assert.Equal((byte)1, git.GetNodeValue("WaypointList(0).HasMapNote"));
		GFFType17 position = (GFFType17)git.GetNodeValue("CameraList(1).Position");
		Assert.Equal(new[] { 35f, 55f, 1.5f }, new[] { position.f1, position.f2, position.f3 });
	}

	[Fact]
	public void MissingFieldsGiveNullAndMissingListsZero()
	{
		GFF git = Sample("b.git");
		// FindField returns -1 on both paths, for a label the struct lacks or an element past the
		// list's count, so GetNodeValue gives null.
		Assert.Null(git.GetNodeValue("TriggerList(0).Geometry(0).X"));
		Assert.Null(git.GetNodeValue("TriggerList(0).Geometry(3).PointX"));
		Assert.Equal(0, git.GetListItemCount("StoreList"));
	}
}
