/*
 * Starts the Windows Forms message loop with frmCyvoRio as the main form.
 */
namespace CyvoRio
{
	using System.Windows.Forms;

	public class clsMain
	{
		public clsMain()
		{
		}

		static void Main()
		{
			// Blocks until that form closes, then Main returns.
			Application.Run(new frmCyvoRio());
		}
	}
}
