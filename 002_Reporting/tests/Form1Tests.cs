/*
 * The tests run the viewer end to end through Certificate and check the .ll files it writes, the
 * entries of its page list, printed text and any message boxes. Test parallelization is disabled
 * for the assembly because Print replaces Console.Out and dialogs are found through
 * Application.OpenForms, both of which are shared by the whole process.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using combit.ListLabel12;
using Xunit;

namespace Reporting.Tests
{
	public class Form1Tests
	{
		// DPN1: parts 1 to 3 on CertNic, part 4 on the boards, parts 5 and 6 taken when their check ran
		// past one page.
		static Certificate Dpn1(int observations, string mode = "View")
		{
			// Two boards make part 4 two pages long, since each bound row starts a page.
			Certificate certificate = new Certificate(observations, boards: 2);
			certificate.Templates("DPN1_data", "1 2 3 6check 6");
			certificate.Templates("DPN1_data", "4", "Board {VerteilerID}");
			// With 25 observations, part 5's check holds a heading plus 25 lines; at 20 lines per
			// page that is two pages, so part 5 is taken. Part 6's check is one line on one page,
			// so part 6 is left out.
			certificate.Templates("DPN1_data", "5check 5", "Observations\n{Observation}");
			certificate.Open("DPN1", mode);
			return certificate;
		}

		[Fact]
		public void OpensACertificate_PrintsCountsJoinsAndListsItsParts()
		{
			using (Certificate certificate = Dpn1(observations: 25))
			{
				// Parts 1 to 3 are one page each and parts 4 and 5 two each, so the joined file
				// holds 1 + 1 + 1 + 2 + 2 = 7 pages.
				Assert.Equal(new[] { 1, 1, 1, 2, 2 }, new[] { 1, 2, 3, 4, 5 }.Select(part => certificate.Pages("DPN1_data_" + part)));
				Assert.Equal(7, certificate.Pages("DPN1_data"));
				Assert.Equal(new[] { "All pages", "Page 1 (1page(s))", "Page 2 (1 page(s))", "Page 3 (1 page(s))", "Page 4 and additional pages (2 page(s))", "Observations continued (2 page(s))" }, certificate.PageList);
				Assert.Empty(certificate.Messages);
			}
		}

		[Fact]
		public void ACheckPartIsLeftOutWhenItsCheckRanToOnePage()
		{
			using (Certificate certificate = new Certificate(observations: 3))
			{
				certificate.Templates("DCM2_data", "1 2 3 4");
				// A heading plus three observations is four lines, one page, so part 4 is left out
				// and the joined file holds parts 1 to 3 only.
				certificate.Templates("DCM2_data", "4check", "Comments\n{Observation}");
				certificate.Open("DCM2");

				Assert.Equal(3, certificate.Pages("DCM2_data"));
				Assert.Equal(new[] { "All pages", "Page 1 (1page(s))", "Page 2 (1 page(s))", "Page 3 and additional pages (1 page(s))" }, certificate.PageList);
			}
		}

		[Fact]
		public void GenericTypesPrintEveryPartTwiceAndTheTotalLeavesOutParts4And5()
		{
			using (Certificate certificate = new Certificate(boards: 2))
			{
				certificate.Templates("IETIC2_all", "1 2 3 4", "Page {CurrentPage} of {TotalPageCount}");
				certificate.Open("IETIC2");

				// The two copies of part 3 see CurrentPage 0 and then 1, both with TotalPageCount
				// 4.
				Assert.Equal("Page 0 of 4\n\fPage 1 of 4\n\f", File.ReadAllText(certificate.Ll("IETIC2_all_3")));
				// Going by the page list, parts 1, 2 and 4 give one page each and part 3 two, so 1
				// + 1 + 2 + 1 = 5.
				Assert.Equal(5, certificate.Pages("IETIC2_all"));
				Assert.Equal(new[] { "All pages", "Page 1 (1page(s))", "Page 2 and continuation sheets (1 page(s))", "Page 3 (2 page(s))", "Page 4 (1 page(s))" }, certificate.PageList);
			}
		}

		[Fact]
		public void NicPeriodic2012GivesTheFieldsOfA6AndA7AsVariablesFrom1()
		{
			// A6 holds 160 tab-separated fields and A7 78; the template reads the first and the
			// last of each, numbered from 1.
			string a6 = string.Join("\t", Enumerable.Range(1, 160).Select(i => "a" + i));
			string a7 = string.Join("\t", Enumerable.Range(1, 78).Select(i => "b" + i));
			using (Certificate certificate = new Certificate(a6: a6, a7: a7))
			{
				certificate.Templates("NicPeriodic2012_data", "2 3 4 5 6 7check 7 8check 8");
				certificate.Templates("NicPeriodic2012_data", "1", "{A6_1} {A6_160} {A7_1} {A7_78}");
				certificate.Open("NicPeriodic2012");

				Assert.Equal("a1 a160 b1 b78\n\f", File.ReadAllText(certificate.Ll("NicPeriodic2012_data_1")));
				// The check templates of parts 7 and 8 are one line each, so both parts are left
				// out and parts 1 to 6 give 6 pages.
				Assert.Equal(6, certificate.Pages("NicPeriodic2012_data"));
				Assert.Empty(certificate.Messages);
			}
		}

		[Fact]
		public void AnUnknownTypeSaysSoAndPrintsNothing()
		{
			using (Certificate certificate = new Certificate())
			{
				certificate.Open("DPN9");

				Assert.Equal(new[] { "unknown certificate" }, certificate.Messages);
				// No LL folder means that not even the output folder was created.
				Assert.False(Directory.Exists(Path.Combine(certificate.Folder, "LL")));
			}
		}

		[Fact]
		public void AMissingTemplateIsReported()
		{
			using (Certificate certificate = new Certificate())
			{
				certificate.Templates("IETMIN_all", "2");
				certificate.Open("IETMIN");

				// Single fails unless exactly one message was shown, and that message must name
				// part 1's template.
				Assert.Contains("IETMIN_all_1.lst", Assert.Single(certificate.Messages));
			}
		}

		[Fact]
		public void AfterALeftOutPartTheNextEntrySendsTheNextPart()
		{
			// With 1 observation part 4's check runs to one page and part 4 is left out; with 25
			// it runs to two and part 4 is kept. In both cases the last entry must send part 5.
			foreach (int observations in new[] { 1, 25 })
				using (Certificate certificate = new Certificate(observations))
				{
					certificate.Templates("IETPIR_all", "1 2 3 4");
					certificate.Templates("IETPIR_all", "4check", "{Observation}");
					certificate.Templates("IETPIR_all", "5", "Guidance");
					certificate.Open("IETPIR");

					Assert.StartsWith("Guidance", certificate.PageList.Last());
					Assert.Equal("Guidance\n\f", certificate.Print(certificate.PageList.Length - 1));
					Assert.Empty(certificate.Messages);
				}
		}

		[Fact]
		public void PreviewShowsTheChosenPartUntilItsCloseButton()
		{
			using (Certificate certificate = Dpn1(observations: 1))
			{
				ListLabelPreviewControl preview = certificate.Find<ListLabelPreviewControl>("listLabelPreviewControl1");
				// Entry 4 is part 4, two pages for the two boards, hence the label "Page 1 of 2".
				certificate.Go(4, "Preview");

				Assert.True(preview.Visible);
				// Backslashes are turned into slashes before comparing with the path that
				// Certificate builds.
				Assert.Equal(certificate.Ll("DPN1_data_4"), preview.FileName.Replace('\\', '/'));
				Assert.Contains(Certificate.All(preview), control => control.Text == "Page 1 of 2");
				Certificate.All(preview).OfType<Button>().Single(button => button.Text == "Close").PerformClick();
				Assert.False(preview.Visible);
			}
		}

		[Fact]
		public void PrintSendsTheChosenPartToThePrinter()
		{
			using (Certificate certificate = Dpn1(observations: 1))
				Assert.Equal("Board 1\n\fBoard 2\n\f", certificate.Print(4));
		}

		[Fact]
		public void SaveAsWritesTheChosenPartToTheFileChosen()
		{
			using (Certificate certificate = Dpn1(observations: 1))
			{
				string saved = Path.Combine(certificate.Folder, "saved.ll");
				certificate.Answers.Enqueue(dialog =>
				{
					// The combo box still showing "DPN1_data.ll" is the file name field; entry 0
					// saves the joined file.
					Certificate.All(dialog).OfType<ComboBox>().Single(box => box.Text == "DPN1_data.ll").Text = saved;
					((IButtonControl)dialog.AcceptButton).PerformClick();
				});
				certificate.Go(0, "Save As");

				Assert.Equal(File.ReadAllText(certificate.Ll("DPN1_data")), File.ReadAllText(saved));
			}
		}

		[Fact]
		public void DesignOpensAPartsTemplateAndTheNextPreviewShowsTheEdit()
		{
			using (Certificate certificate = Dpn1(observations: 1, mode: "Design"))
			{
				certificate.Go(0, "Design");
				// In Design mode the list offers each part number, 1 to 8, instead of page counts.
				Assert.Equal(new[] { "All Pages", "1", "2", "3", "4", "5", "6", "7", "8" }, certificate.PageList);

				string newTemplate = null;
				certificate.Answers.Enqueue(designer =>
				{
					newTemplate = Certificate.All(designer).OfType<TextBox>().Single().Text;
					designer.DialogResult = DialogResult.Cancel;
				});
				// Entry 7 is part 7, which has no template, so a new one is made with a {column}
				// line for each column of the bound table; the text box shows the lines ended by
				// \r\n.
				certificate.Go(7, "Design");
				Assert.StartsWith("{PID}\r\n{A6}\r\n{A7}\r\n", newTemplate);

				certificate.Answers.Enqueue(designer =>
				{
					Certificate.All(designer).OfType<TextBox>().Single().Text = "Edited {CertNumber}";
					Certificate.All(designer).OfType<Button>().Single(button => button.Text == "OK").PerformClick();
				});
				// OK saves the edited text, so the following Preview prints part 1 again from the
				// new template.
				certificate.Go(1, "Design");
				certificate.Go(1, "Preview");

				Assert.Equal("Edited C-7\n\f", File.ReadAllText(certificate.Ll("DPN1_data_1")));
				Assert.Equal("Page 1 (1page(s))", certificate.PageList[1]);
			}
		}

		[Fact]
		public void DemoModeDrawsTheWatermarkOnThePreviewPage()
		{
			using (Certificate certificate = Dpn1(observations: 1, mode: "Demo"))
			{
				ListLabelPreviewControl preview = certificate.Find<ListLabelPreviewControl>("listLabelPreviewControl1");
				certificate.Go(0, "Preview");
				using (Bitmap page = new Bitmap(preview.Width, preview.Height))
				{
					preview.DrawToBitmap(page, new Rectangle(0, 0, page.Width, page.Height));
					// Every pixel is scanned for light grey, the colour that Demo mode must draw
					// on the page.
					Assert.Contains(Color.LightGray.ToArgb(), Enumerable.Range(0, page.Width * page.Height).Select(i => page.GetPixel(i % page.Width, i / page.Width).ToArgb()));
				}
			}
		}

		[Fact]
		public void CloseClosesTheViewer()
		{
			using (Certificate certificate = Dpn1(observations: 1))
			{
				certificate.Find<Button>("okButton").PerformClick();
				Assert.True(certificate.Viewer.IsDisposed);
			}
		}
	}
}
