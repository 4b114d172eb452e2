// The host's part: the database front end creates the viewer, hands it the parameter string
// "folder;database;inspection id;report type;language;title;offset x;offset y;mode;logo" and shows it.
using System;
using System.Windows.Forms;

static class Program
{
	[STAThread]
	static void Main(string[] args)
	{
		Reporting.Form1 viewer = new Reporting.Form1();
		viewer.setParameters(args[0]);
		Application.Run(viewer);
	}
}
