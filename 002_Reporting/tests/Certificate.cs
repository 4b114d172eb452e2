/*
 * Each test builds one of these, adds templates with Templates, then calls Open, which runs the
 * viewer on PID 7 as the host would, and then drives it through Go, Print and Find. Results are
 * read back from the .ll files under <folder>/LL, counted by form feeds, and from the viewer's
 * page list. Go can open modal dialogs that block until closed, so a WinForms timer on the same
 * thread polls for them and answers them. Dispose stops that timer, disposes the viewer and
 * deletes the whole folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Mono.Data.Sqlite;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Reporting.Tests
{
	// One inspection (PID 7) in a database made from schema.sql, its templates in <folder>/LST, and
	// the viewer opened on it the way the host opens it. Modal dialogs are answered by a timer: the
	// next answer in the queue, or else a message box is closed and its text kept in Messages.
	sealed class Certificate : IDisposable
	{
		/// <summary>
		/// A random name under the temp path gives each test its own folder, so no templates or .ll
		/// files carry over between tests.
		/// </summary>
		public readonly string Folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
		public readonly List<string> Messages = new List<string>();
		/// <summary>
		/// Each queued action is used once, on the next modal dialog found, so it must be queued
		/// before the Go call that opens that dialog.
		/// </summary>
		public readonly Queue<Action<Form>> Answers = new Queue<Action<Form>>();
		public Form1 Viewer;
		/// <summary>
		/// A Windows Forms timer ticks on the UI thread, so it keeps firing inside the message loop
		/// of ShowDialog and can reach the dialog that Go is waiting on.
		/// </summary>
		readonly Timer dialogs = new Timer { Interval = 100 };

		public Certificate(int observations = 1, int boards = 1, string a6 = null, string a7 = null)
		{
			Directory.CreateDirectory(Path.Combine(Folder, "LST"));
			using (SqliteConnection connection = new SqliteConnection("Data Source=" + Database))
			{
				connection.Open();
				Execute(connection, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql")));
				// A6 and A7 are null unless given. CertNumber "C-7" is the value that templates
				// print through {CertNumber}.
				Execute(connection, "INSERT INTO [0100U_CertNic] (PID, A6, A7, CertNumber) VALUES (?, ?, ?, ?)", 7, a6, a7, "C-7");
				for (int row = 1; row <= observations; row++)
					Execute(connection, "INSERT INTO [0100U_Observation] (PID, row) VALUES (?, ?)", 7, row);
				// Board b gets Verteiler row b, Stromkreis row b * 10 and one Messung for that
				// circuit; boards: 2 gives boards 1 and 2 and circuits 10 and 20.
				for (int board = 1; board <= boards; board++)
				{
					Execute(connection, "INSERT INTO [0100_Verteiler] (VerteilerID, PrüfungID) VALUES (?, ?)", board, 7);
					Execute(connection, "INSERT INTO [0100_Stromkreis] (StromkreisID, VerteilerID) VALUES (?, ?)", board * 10, board);
					Execute(connection, "INSERT INTO [0100_Messung] (StromkreisID) VALUES (?)", board * 10);
				}
			}
			dialogs.Tick += delegate
			{
				// LastOrDefault takes the most recently opened modal form, so a dialog opened from
				// another dialog is answered first.
				Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(form => form.Modal);
				if (dialog == null)
					return;
				if (Answers.Count > 0)
					Answers.Dequeue()(dialog);
				else
				{
					// With no queued answer the dialog is treated as a message box: its text is
					// read from a non-public field msgbox_text of its type, and then OK closes it.
					Messages.Add((string)dialog.GetType().GetField("msgbox_text", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(dialog));
					dialog.DialogResult = DialogResult.OK;
				}
			};
			dialogs.Start();
		}

		public string Database { get { return Path.Combine(Folder, "cert.db"); } }

		static void Execute(SqliteConnection connection, string sql, params object[] values)
		{
			using (SqliteCommand command = new SqliteCommand(sql, connection))
			{
				// Parameters are added without names, so they bind to the "?" marks in order.
				foreach (object value in values)
					command.Parameters.Add(new SqliteParameter { Value = value });
				command.ExecuteNonQuery();
			}
		}

		// Writes <template>_<part>.lst for each part, as "Part <part> of {CertNumber}" unless given.
		public void Templates(string template, string parts, string text = null)
		{
			foreach (string part in parts.Split(' '))
				File.WriteAllText(Lst(template + "_" + part), text ?? "Part " + part + " of {CertNumber}");
		}

		public string Lst(string name) { return Path.Combine(Folder, "LST", name + ".lst"); }
		public string Ll(string name) { return Path.Combine(Folder, "LL", name + ".ll"); }
		/// <summary>
		/// Every page in an .ll file ends with a form feed, so a file of seven pages holds seven of
		/// them.
		/// </summary>
		public int Pages(string name) { return File.ReadAllText(Ll(name)).Count(c => c == '\f'); }

		public Form1 Open(string type, string mode = "View")
		{
			Viewer = new Form1();
			// The ten fields follow the host's order: PID 7, language English, offsets 0 and 0,
			// the given mode and an empty logo.
			Viewer.setParameters(string.Join(";", Folder, Database, "7", type, "English", "Title", "0", "0", mode, ""));
			Viewer.Show();
			return Viewer;
		}

		/// <summary>
		/// Searches all nested controls and takes the first match; a name with no match throws.
		/// </summary>
		public T Find<T>(string name) where T : Control { return (T)Viewer.Controls.Find(name, true)[0]; }

		public string[] PageList
		{
			get { return Find<ComboBox>("comboSendPage").Items.Cast<object>().Select(item => item.ToString()).ToArray(); }
		}

		/// <summary>
		/// The page is selected before the destination and the button is clicked last, so Go acts
		/// on this page and destination.
		/// </summary>
		public void Go(int page, string to)
		{
			Find<ComboBox>("comboSendPage").SelectedIndex = page;
			Find<ComboBox>("comboSendTo").SelectedItem = to;
			Find<Button>("goButton").PerformClick();
		}

		// What "Go" sends to the printer, which is standard output.
		public string Print(int page)
		{
			// Console.Out is process-wide, so it is replaced only for the one click and restored
			// in finally, even when Go throws.
			TextWriter console = Console.Out;
			StringWriter printer = new StringWriter();
			Console.SetOut(printer);
			try { Go(page, "Print"); }
			finally { Console.SetOut(console); }
			return printer.ToString();
		}

		/// <summary>
		/// Yields every descendant depth-first, each control just before its own children.
		/// </summary>
		public static IEnumerable<Control> All(Control parent)
		{
			foreach (Control child in parent.Controls)
				foreach (Control control in new[] { child }.Concat(All(child)))
					yield return control;
		}

		public void Dispose()
		{
			dialogs.Dispose();
			Viewer.Dispose();
			Directory.Delete(Folder, true);
		}
	}
}
