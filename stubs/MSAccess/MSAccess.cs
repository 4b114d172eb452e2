// Stand-in for Microsoft Access, a host program that is not rebuilt here.
// "MSAccess.exe /register <v>" records this folder as installed Access <v>, the way Setup does for
// 32-bit Office on 64-bit Windows. "MSAccess.exe <database>" prints the database it opens and whether
// its folder is a trusted location of the current user, then exits.
using System;
using System.IO;
using Microsoft.Win32;

static class MSAccess
{
	static int Main(string[] args)
	{
		if (args.Length == 2 && args[0] == "/register")
		{
			string root = Path.GetDirectoryName(typeof(MSAccess).Assembly.Location) + Path.DirectorySeparatorChar;
			Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\Microsoft\Office\" + args[1] + @".0\Access\InstallRoot", "Path", root);
			Console.WriteLine("Registered as Access " + args[1] + ": " + root);
			return 0;
		}
		if (args.Length != 1)
		{
			Console.Error.WriteLine("usage: MSAccess.exe /register <version> | MSAccess.exe <database>");
			return 1;
		}
		string database = Path.GetFullPath(args[0]);
		string folder = Path.GetDirectoryName(database);
		Console.WriteLine("Access opens " + database);
		// Mono writes registry values to disk about 3 s after they are set, and another process
		// sees them only then (and keeps what it read first), so Access looks once after 4 s.
		System.Threading.Thread.Sleep(4000);
		bool trusted = IsTrusted(folder);
		Console.WriteLine(folder + (trusted ? " is" : " is not") + " a trusted location");
		return 0;
	}

	// Any HKCU\SOFTWARE\Microsoft\Office\<v>\Access\Security\Trusted Locations\* key whose Path is the folder.
	static bool IsTrusted(string folder)
	{
		RegistryKey office = Registry.CurrentUser.OpenSubKey(@"SOFTWARE\Microsoft\Office");
		if (office == null)
			return false;
		foreach (string version in office.GetSubKeyNames())
		{
			RegistryKey locations = office.OpenSubKey(version + @"\Access\Security\Trusted Locations");
			if (locations == null)
				continue;
			foreach (string name in locations.GetSubKeyNames())
			{
				string path = locations.OpenSubKey(name).GetValue("Path") as string;
				if (path != null && path.TrimEnd('\\', '/') == folder)
					return true;
			}
		}
		return false;
	}
}
