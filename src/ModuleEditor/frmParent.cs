using System.Windows.Forms;

namespace kotor_tool
{
	// The form that the program's editors derive from.
	public class frmParent : Form
	{
	}
}
