// Part of the List & Label 12 stand-in: a preview file (.ll) is the printed pages, each ended by a
// form feed. PreviewFile counts them and, when not read-only, appends other files and writes them.
using System;
using System.IO;
using System.Text;

namespace combit.ListLabel12
{
	public class PreviewFile : IDisposable
	{
		readonly string fileName;
		readonly bool readOnly;
		readonly StringBuilder pages;
		bool changed;

		public PreviewFile(string fileName) : this(fileName, true) { }

		public PreviewFile(string fileName, bool readOnly)
		{
			this.fileName = ListLabel.Local(fileName);
			this.readOnly = readOnly;
			pages = new StringBuilder(File.ReadAllText(this.fileName));
		}

		public int Count
		{
			get { return Pages(pages.ToString()).Length; }
		}

		internal static string[] Pages(string text)
		{
			string[] pages = text.Split('\f');
			Array.Resize(ref pages, pages.Length - 1);
			return pages;
		}

		public void Append(string fileName)
		{
			if (readOnly)
				throw new InvalidOperationException(this.fileName + " is opened read-only.");
			pages.Append(File.ReadAllText(ListLabel.Local(fileName)));
			changed = true;
		}

		public void Close()
		{
			if (changed)
				File.WriteAllText(fileName, pages.ToString());
			changed = false;
		}

		public void Dispose()
		{
			Close();
		}
	}
}
