// Part of the List & Label 12 stand-in: the preview control shows the pages of FileName as text,
// with previous, next and close buttons; close raises ButtonPress with ButtonID 114. Its ListLabel's
// DrawPage is raised before a page is painted. PrintAllPages sends the pages to the printer, which
// here is standard output.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace combit.ListLabel12
{
	/// <summary>
	/// This stub draws each page as lines of text at fixed positions on a white A4 sheet, where
	/// List &amp; Label's preview control shows the stored pages as they were laid out.
	/// </summary>
	public enum LlPreviewControlCloseMode { Default, CloseOnToolbarButton }
	public enum LlButtonState { Enabled }

	public class PreviewToolbarButtons
	{
		public LlButtonState Exit { get; set; }
		public LlButtonState GotoFirst { get; set; }
		public LlButtonState GotoLast { get; set; }
		public LlButtonState GotoNext { get; set; }
		public LlButtonState GotoPrev { get; set; }
		public LlButtonState PageRange { get; set; }
		public LlButtonState PrintAllPages { get; set; }
		public LlButtonState PrintCurrentPage { get; set; }
		public LlButtonState PrintToFax { get; set; }
		public LlButtonState SaveAs { get; set; }
		public LlButtonState SendTo { get; set; }
		public LlButtonState ZoomCombo { get; set; }
		public LlButtonState ZoomReset { get; set; }
		public LlButtonState ZoomRevert { get; set; }
		public LlButtonState ZoomTimes2 { get; set; }
	}

	public class ListLabelPreviewControl : Control
	{
		public class ButtonPressEventArgs : EventArgs
		{
			public ButtonPressEventArgs(int buttonID) { ButtonID = buttonID; }
			public int ButtonID { get; private set; }
		}
		public delegate void ButtonPressHandler(object sender, ButtonPressEventArgs e);
		public event ButtonPressHandler ButtonPress;

		internal ListLabel ListLabel;
		string fileName = "";
		string[] pages = new string[0];
		int currentPage;
		readonly Panel toolbar = new Panel { Dock = DockStyle.Top, Height = 30 };
		readonly Label pageLabel = new Label { AutoSize = true, Location = new Point(170, 8) };

		public ListLabelPreviewControl()
		{
			DoubleBuffered = true;
			ResizeRedraw = true;
			AddButton("<", 0, delegate { CurrentPage--; });
			AddButton(">", 40, delegate { CurrentPage++; });
			AddButton("Close", 80, delegate { if (ButtonPress != null) ButtonPress(this, new ButtonPressEventArgs(114)); });
			toolbar.Controls.Add(pageLabel);
			Controls.Add(toolbar);
		}

		void AddButton(string text, int x, EventHandler click)
		{
			Button button = new Button { Text = text, Location = new Point(x + 4, 3), Size = new Size(text.Length > 1 ? 80 : 36, 24) };
			button.Click += click;
			toolbar.Controls.Add(button);
		}

		public LlPreviewControlCloseMode CloseMode { get; set; }
		public LlLanguage Language { get; set; }
		/// <summary>
		/// ToolbarButtons and CloseMode are only stored in this stub, which always shows the same
		/// three buttons, unlike List &amp; Label, where these settings decide which toolbar
		/// buttons are offered.
		/// </summary>
		public PreviewToolbarButtons ToolbarButtons { get; } = new PreviewToolbarButtons();

		public int CurrentPage
		{
			get { return currentPage; }
			set
			{
				currentPage = Math.Max(0, Math.Min(value, pages.Length - 1));
				pageLabel.Text = pages.Length == 0 ? "" : "Page " + (currentPage + 1) + " of " + pages.Length;
				Invalidate();
			}
		}

		public string FileName
		{
			get { return fileName; }
			set
			{
				fileName = value;
				pages = value == "" ? new string[0] : PreviewFile.Pages(File.ReadAllText(ListLabel.Local(value)));
				CurrentPage = 0;
			}
		}

		public void PrintAllPages(bool showPrintOptions)
		{
			foreach (string page in pages)
				Console.Write(page + "\f");
			Console.Out.Flush();
		}

		public void SaveAs()
		{
			using (SaveFileDialog dialog = new SaveFileDialog())
			{
				dialog.FileName = Path.GetFileName(ListLabel.Local(fileName));
				if (dialog.ShowDialog() == DialogResult.OK)
					File.Copy(ListLabel.Local(fileName), dialog.FileName, true);
			}
		}

		// The page is A4 in tenths of a millimetre, scaled into the space below the toolbar.
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			if (pages.Length == 0)
				return;
			float scale = Math.Min((Width - 20) / 2100f, (Height - toolbar.Height - 20) / 2970f);
			e.Graphics.TranslateTransform(10, toolbar.Height + 10);
			e.Graphics.ScaleTransform(scale, scale);
			e.Graphics.FillRectangle(Brushes.White, 0, 0, 2100, 2970);
			if (ListLabel != null)
				ListLabel.OnDrawPage(new DrawPageEventArgs(e.Graphics, true));
			using (Font font = new Font(FontFamily.GenericMonospace, 55))
			{
				string[] lines = pages[currentPage].Split('\n');
				for (int i = 0; i < lines.Length; i++)
					e.Graphics.DrawString(lines[i], font, Brushes.Black, 150, 150 + i * 130);
			}
		}
	}
}
