// Stand-in for the List & Label 12 report engine (combit.ListLabel12), which is not rebuilt here:
// only the members that Reporting.Form1 uses. A template (.lst) is UTF-8 text. Print() fills it from
// the bound table into <temp path>/<template name>.ll, each page ended by a form feed.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace combit.ListLabel12
{
	/// <summary>
	/// Pages here break at each row of the bound table and after a fixed 20 lines, and templates
	/// are plain text with {Name} placeholders, unlike List &amp; Label, whose projects place
	/// objects on a page and break pages by their layout.
	/// </summary>
	public enum LlBoxType { None }
	public enum LlPrintMode { PreviewControl }
	public enum LlAutoMasterMode { AsFields }
	public enum LlLanguage { German, English }
	[Flags]
	public enum LlDebug { Disabled = 0, Enabled = 1, LogToFile = 2 }

	public class AutoDefineNewPageEventArgs : EventArgs { }
	public delegate void AutoDefineNewPageHandler(object sender, AutoDefineNewPageEventArgs e);

	public class DrawPageEventArgs : EventArgs
	{
		public DrawPageEventArgs(Graphics graphics, bool isBeforePaint)
		{
			Graphics = graphics;
			IsBeforePaint = isBeforePaint;
		}
		public Graphics Graphics { get; private set; }
		public bool IsBeforePaint { get; private set; }
	}
	public delegate void DrawPageHandler(object sender, DrawPageEventArgs e);

	public class VariableCollection
	{
		internal readonly Dictionary<string, object> Values = new Dictionary<string, object>();
		public void Add(string name, object value) { Values[name] = value; }
	}

	public class LlCore
	{
		internal string TempPath = "";
		public void LlPreviewSetTempPath(string path) { TempPath = path; }
	}

	public class ListLabel : Component
	{
		const int LinesPerPage = 20;
		DataSet dataSet;
		string dataMember;
		ListLabelPreviewControl previewControl;

		public LlBoxType AutoBoxType { get; set; }
		public LlPrintMode AutoDestination { get; set; }
		public string AutoDialogTitle { get; set; }
		public LlAutoMasterMode AutoMasterMode { get; set; }
		public bool AutoShowPrintOptions { get; set; }
		public bool AutoShowSelectFile { get; set; }
		public bool AutoFileAlsoNew { get; set; }
		public string AutoDesignerFile { get; set; }
		public bool CompressStorage { get; set; }
		/// <summary>
		/// Debug and DebugLogFilePath are only stored in this stub, so no log file is written even
		/// with LogToFile.
		/// </summary>
		public LlDebug Debug { get; set; }
		public string DebugLogFilePath { get; set; }
		public string LicensingInfo { get; set; }
		public LlLanguage Language { get; set; }
		public LlCore Core { get; } = new LlCore();
		public VariableCollection Variables { get; } = new VariableCollection();

		public ListLabelPreviewControl PreviewControl
		{
			get { return previewControl; }
			set { previewControl = value; value.ListLabel = this; }
		}

		public event DrawPageHandler DrawPage;
		public event AutoDefineNewPageHandler AutoDefineNewPage;

		internal void OnDrawPage(DrawPageEventArgs e)
		{
			if (DrawPage != null)
				DrawPage(this, e);
		}

		// Form1 builds its paths with backslashes.
		internal static string Local(string path)
		{
			return path.Replace('\\', Path.DirectorySeparatorChar);
		}

		public void SetDataBinding(object dataSource, string dataMember)
		{
			dataSet = (DataSet)dataSource;
			this.dataMember = dataMember;
		}

		// Every row of the bound table starts a page; a line that is only {Table}, for a table related
		// to the bound one, gives one line per child row; a page holds at most LinesPerPage lines.
		public void Print()
		{
			string template = Local(AutoDesignerFile);
			if (!File.Exists(template))
				throw new FileNotFoundException("The project file " + template + " does not exist.", template);
			string[] lines = File.ReadAllLines(template);
			DataTable table = dataSet.Tables[dataMember];
			List<List<string>> pages = new List<List<string>>();
			foreach (DataRow row in table.Rows)
			{
				NewPage(pages);
				foreach (string line in lines)
				{
					DataRelation relation = ChildRelation(table, line.Trim());
					if (relation == null)
					{
						Put(pages, () => Fill(line, row));
						continue;
					}
					foreach (DataRow child in row.GetChildRows(relation))
						Put(pages, () => string.Join("\t", child.ItemArray));
				}
			}
			StringBuilder text = new StringBuilder();
			foreach (List<string> page in pages)
			{
				foreach (string line in page)
					text.Append(line).Append('\n');
				text.Append('\f');
			}
			string folder = Local(Core.TempPath);
			Directory.CreateDirectory(folder);
			File.WriteAllText(Path.Combine(folder, Path.GetFileNameWithoutExtension(template) + ".ll"), text.ToString());
		}

		void NewPage(List<List<string>> pages)
		{
			if (AutoDefineNewPage != null)
				AutoDefineNewPage(this, new AutoDefineNewPageEventArgs());
			pages.Add(new List<string>());
		}

		void Put(List<List<string>> pages, Func<string> line)
		{
			if (pages[pages.Count - 1].Count == LinesPerPage)
				NewPage(pages);
			pages[pages.Count - 1].Add(line());
		}

		static DataRelation ChildRelation(DataTable table, string line)
		{
			foreach (DataRelation relation in table.ChildRelations)
				if (line == "{" + relation.ChildTable.TableName + "}")
					return relation;
			return null;
		}

		// {Name} is the row's column of that name, else the variable of that name.
		string Fill(string line, DataRow row)
		{
			return Regex.Replace(line, @"\{([^{}]+)\}", m =>
			{
				string name = m.Groups[1].Value;
				object value;
				if (row.Table.Columns.Contains(name))
					return Convert.ToString(row[name]);
				return Variables.Values.TryGetValue(name, out value) ? Convert.ToString(value) : m.Value;
			});
		}

		// A new template lists {column} for each column of the bound table; OK saves the edited text.
		public void Design()
		{
			string template = Local(AutoDesignerFile);
			if (!File.Exists(template))
			{
				if (!AutoFileAlsoNew)
					throw new FileNotFoundException("The project file " + template + " does not exist.", template);
				StringBuilder text = new StringBuilder();
				foreach (DataColumn column in dataSet.Tables[dataMember].Columns)
					text.Append('{').Append(column.ColumnName).Append("}\n");
				Directory.CreateDirectory(Path.GetDirectoryName(template));
				File.WriteAllText(template, text.ToString());
			}
			using (Form designer = new Form())
			{
				TextBox editor = new TextBox { Multiline = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill, Font = new Font(FontFamily.GenericMonospace, 10), Text = File.ReadAllText(template).Replace("\n", "\r\n") };
				Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
				designer.Text = AutoDialogTitle + " - " + template;
				designer.Size = new Size(640, 480);
				designer.Controls.Add(editor);
				designer.Controls.Add(ok);
				designer.Shown += delegate { editor.Select(0, 0); };
				if (designer.ShowDialog() == DialogResult.OK)
					File.WriteAllText(template, editor.Text.Replace("\r\n", "\n"));
			}
		}
	}
}
