// Declare used namespaces for later references
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using combit.ListLabel12;

namespace Reporting
{
	/// <summary>
	/// Form1 ist die Klasse für die Hauptform.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	public class Form1 : Form
	{
		
		// Define the project path
		const string mdePath = @"c:\projekte\fk05uk";
		/// <summary>
		/// Database file opened through the Jet OLE DB provider in CreateDataSet; setParameters
		/// replaces it with field 1 of the parameter string.
		/// </summary>
		private string mdeDatabasePath = "c:\\projekte\\fk05uk\\daten\\fdmspro15.mdb";
		/// <summary>
		/// Folder holding the .lst layout files, whose names are built as template name plus "_"
		/// plus part number; setParameters rebuilds it as field 0 plus "\LST\".
		/// </summary>
		private string mdeLSTPath = "c:\\projekte\\fk05uk\\LST\\";
		/// <summary>
		/// Folder the ListLabel preview output goes to (it is set as the preview temp path in
		/// MyFormLoad) and from which PreviewFile reads back every "&lt;template&gt;_&lt;n&gt;.ll"
		/// file and the combined "&lt;template&gt;.ll".
		/// </summary>
		private string mdeLLPath = "c:\\projekte\\fk05uk\\LL\\";
		/// <summary>
		/// Kept as text and turned into a number with Int32.Parse in CreateDataSet, so a
		/// non-numeric value throws a FormatException there before any database work starts.
		/// </summary>
		private string mdePrüfungID = "10007";
		/// <summary>
		/// Report type that MyFormLoad switches on to pick the number of parts or a dedicated build
		/// method; it is also the base of the template name made by GetReportVorlagentext.
		/// </summary>
		private string mdeReportTyp = "DPN1";
		/// <summary>
		/// "German", "DE", "AU" and "CHD" switch the ListLabel component and the preview control to
		/// German; any other value gives English.
		/// </summary>
		private string mdeUserLanguage = "English";
		private string mdeApplicationTitle = "Selmetra DMS - report viewer/designer";
		/// <summary>
		/// The two offsets stay strings and are parsed with Int32.Parse each time a new page is
		/// defined, so a non-numeric value makes every print throw.
		/// </summary>
		private string mdeOffsetX = "0";
		private string mdeOffsetY = "0";
		/// <summary>
		/// "Design" adds a fourth "Design" entry to the send-to list and turns on file logging;
		/// "Demo" and "DemoDesign" make LL_DrawPage paint a watermark; any other value disables
		/// debug output.
		/// </summary>
		private string mdeMode = "Design";
		/// <summary>
		/// Handed to the layouts unchanged as the LogoPathName variable.
		/// </summary>
		private string mdeLogoPathName = "";
		/// <summary>
		/// Index 0 holds the total page count and indexes 1 to 8 hold the page count of each part;
		/// the array is filled between the two print passes and read while printing and when
		/// choosing files.
		/// </summary>
		private int[] pagesInPart = new int[9];
		/// <summary>
		/// Page counts of the "check" layouts, used only at indexes 4 to 8; a count above 1 means
		/// the matching optional continuation part is included.
		/// </summary>
		private int[] pagesInCheck = new int[9];

		System.ComponentModel.IContainer components;
		ListLabel LL;
		ListLabelPreviewControl listLabelPreviewControl1;
		Button okButton;
		CheckBox PrintOnPlainPaper;
        ComboBox comboSendTo;
        private Button goButton;
        private GroupBox groupBox2;
        private Label label2;
        private Label label1;
        private Label label3;
        private ComboBox comboSendPage;
        /// <summary>
        /// Set when the Design action runs; the next preview, print or save calls MyFormLoad once
        /// to rebuild every preview file from the possibly changed layouts and then clears the
        /// flag.
        /// </summary>
        private bool isAfterDesignMode;

		// Defines some variables
		DataSet ds = new DataSet();
		/// <summary>
		/// Tab-separated fields of column A6 of the first CertNic row; left null when that column
		/// is DBNull.
		/// </summary>
		string[] CertNicA6;
		string[] CertNicA7;
		/// <summary>
		/// Current template name, the report type plus "_all" or "_data"; recomputed before each
		/// build, design, print or save.
		/// </summary>
		string mdeReportVorlage;
		/// <summary>
		/// Page counter given to the layouts as CurrentPage; every build step resets it to 0 right
		/// before LL.Print so each part counts its own pages.
		/// </summary>
		int currentPage;

		// Constructor
		public Form1()
		{
			// Creates the controls and wires the ListLabel events; the mde settings are read only
			// later in Form1_Load, so setParameters may be called after construction but must come
			// before the form loads.
			InitializeComponent();
		}

		/// <summary>
		/// Bereinigt alle verwendeten Ressourcen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed components are disposed only on an explicit Dispose, never from the
			// finalizer path.
			if (disposing)
			{ 
				// bereinigt unbenutzte Ressourcen
				if(components != null)
					components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Besides layout, this wires LL.DrawPage to LL_DrawPage, LL.AutoDefineNewPage to
		/// LL_AutoDefineNewPage, the preview's ButtonPress to its close handling, the two buttons
		/// and the form's Load event; the preview control starts hidden.
		/// </summary>
		private void InitializeComponent()
		{
			this.LL = new combit.ListLabel12.ListLabel();
			this.listLabelPreviewControl1 = new combit.ListLabel12.ListLabelPreviewControl();
			this.okButton = new System.Windows.Forms.Button();
			this.PrintOnPlainPaper = new System.Windows.Forms.CheckBox();
			this.comboSendTo = new System.Windows.Forms.ComboBox();
			this.comboSendPage = new System.Windows.Forms.ComboBox();
			this.goButton = new System.Windows.Forms.Button();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.groupBox2.SuspendLayout();
			this.SuspendLayout();
			// 
			// LL
			// 
			this.LL.AutoBoxType = combit.ListLabel12.LlBoxType.None;
			this.LL.AutoDestination = combit.ListLabel12.LlPrintMode.PreviewControl;
			this.LL.AutoDialogTitle = "Selmetra DMS";
			this.LL.AutoMasterMode = combit.ListLabel12.LlAutoMasterMode.AsFields;
			this.LL.AutoShowPrintOptions = false;
			this.LL.AutoShowSelectFile = false;
			this.LL.CompressStorage = true;
			this.LL.Debug = combit.ListLabel12.LlDebug.Enabled;
			this.LL.DebugLogFilePath = "C:\\WINDOWS\\COMBIT.LOG";
			this.LL.LicensingInfo = "YOUR_LICENSING_INFO";
			this.LL.PreviewControl = this.listLabelPreviewControl1;
			this.LL.DrawPage += new combit.ListLabel12.DrawPageHandler(this.LL_DrawPage);
			this.LL.AutoDefineNewPage += new combit.ListLabel12.AutoDefineNewPageHandler(this.LL_AutoDefineNewPage);
			// 
			// listLabelPreviewControl1
			// 
			this.listLabelPreviewControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.listLabelPreviewControl1.BackColor = System.Drawing.SystemColors.ControlDark;
			this.listLabelPreviewControl1.CloseMode = combit.ListLabel12.LlPreviewControlCloseMode.Default;
			this.listLabelPreviewControl1.CurrentPage = 0;
			this.listLabelPreviewControl1.Location = new System.Drawing.Point(12, 129);
			this.listLabelPreviewControl1.Name = "listLabelPreviewControl1";
			this.listLabelPreviewControl1.Size = new System.Drawing.Size(968, 396);
			this.listLabelPreviewControl1.TabIndex = 4;
			this.listLabelPreviewControl1.Text = "listLabelPreviewControl1";
			this.listLabelPreviewControl1.ToolbarButtons.Exit = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.GotoFirst = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.GotoLast = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.GotoNext = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.GotoPrev = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.PageRange = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.PrintAllPages = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.PrintCurrentPage = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.PrintToFax = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.SaveAs = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.SendTo = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.ZoomCombo = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.ZoomReset = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.ZoomRevert = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.ToolbarButtons.ZoomTimes2 = combit.ListLabel12.LlButtonState.Enabled;
			this.listLabelPreviewControl1.Visible = false;
			this.listLabelPreviewControl1.ButtonPress += new combit.ListLabel12.ListLabelPreviewControl.ButtonPressHandler(this.listLabelPreviewControl1_ButtonPress);
			// 
			// okButton
			// 
			this.okButton.Cursor = System.Windows.Forms.Cursors.Default;
			this.okButton.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.okButton.Location = new System.Drawing.Point(583, 46);
			this.okButton.Name = "okButton";
			this.okButton.Size = new System.Drawing.Size(64, 23);
			this.okButton.TabIndex = 0;
			this.okButton.Text = "Close";
			this.okButton.UseVisualStyleBackColor = true;
			this.okButton.Click += new System.EventHandler(this.okButton_Click);
			// 
			// PrintOnPlainPaper
			// 
			this.PrintOnPlainPaper.AutoSize = true;
			this.PrintOnPlainPaper.Location = new System.Drawing.Point(88, 73);
			this.PrintOnPlainPaper.Name = "PrintOnPlainPaper";
			this.PrintOnPlainPaper.Size = new System.Drawing.Size(117, 17);
			this.PrintOnPlainPaper.TabIndex = 2;
			this.PrintOnPlainPaper.Text = "Print on plain paper";
			this.PrintOnPlainPaper.UseVisualStyleBackColor = true;
			this.PrintOnPlainPaper.Visible = false;
			// 
			// comboSendTo
			// 
			this.comboSendTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboSendTo.FormattingEnabled = true;
			this.comboSendTo.Items.AddRange(new object[] {
				"Preview",
				"Print",
				"Save As"});
			this.comboSendTo.Location = new System.Drawing.Point(321, 36);
			this.comboSendTo.Name = "comboSendTo";
			this.comboSendTo.Size = new System.Drawing.Size(121, 21);
			this.comboSendTo.TabIndex = 5;
			// 
			// comboSendPage
			// 
			this.comboSendPage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboSendPage.FormattingEnabled = true;
			this.comboSendPage.Items.AddRange(new object[] {
				"All pages"});
			this.comboSendPage.Location = new System.Drawing.Point(88, 36);
			this.comboSendPage.Name = "comboSendPage";
			this.comboSendPage.Size = new System.Drawing.Size(205, 21);
			this.comboSendPage.TabIndex = 6;
			// 
			// goButton
			// 
			this.goButton.Location = new System.Drawing.Point(448, 34);
			this.goButton.Name = "goButton";
			this.goButton.Size = new System.Drawing.Size(75, 23);
			this.goButton.TabIndex = 7;
			this.goButton.Text = "Go";
			this.goButton.UseVisualStyleBackColor = true;
			this.goButton.Click += new System.EventHandler(this.goButton_Click);
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.label3);
			this.groupBox2.Controls.Add(this.label2);
			this.groupBox2.Controls.Add(this.PrintOnPlainPaper);
			this.groupBox2.Controls.Add(this.label1);
			this.groupBox2.Controls.Add(this.goButton);
			this.groupBox2.Controls.Add(this.comboSendPage);
			this.groupBox2.Controls.Add(this.comboSendTo);
			this.groupBox2.Location = new System.Drawing.Point(12, 12);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(548, 108);
			this.groupBox2.TabIndex = 8;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Select command";
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point(21, 73);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(46, 13);
			this.label3.TabIndex = 10;
			this.label3.Text = "Options:";
			this.label3.Visible = false;
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(12, 39);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(70, 13);
			this.label2.TabIndex = 9;
			this.label2.Text = "Send page(s)";
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(299, 39);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(16, 13);
			this.label1.TabIndex = 8;
			this.label1.Text = "to";
			// 
			// Form1
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(995, 537);
			this.Controls.Add(this.groupBox2);
			this.Controls.Add(this.okButton);
			this.Controls.Add(this.listLabelPreviewControl1);
			this.Name = "Form1";
			this.Text = "Form1";
			this.Load += new System.EventHandler(this.Form1_Load);
			this.groupBox2.ResumeLayout(false);
			this.groupBox2.PerformLayout();
			this.ResumeLayout(false);
		}
		#endregion

		// this function creates the routine that creates the DataSet
		void CreateDataSet()
		{
			// create a new dataset
			ds.Reset();
			// ds.Reset above drops all tables and relations from an earlier run, so calling this
			// again after a design session does not fail on duplicate relation names; the ID is
			// parsed before the connection is opened.
			int pid = Int32.Parse(mdePrüfungID);
			// create object dataadapter needed to fill dataset
			OleDbConnection myConnection = new OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + mdeDatabasePath);
			// Open sits before the try, so a failed open throws straight out without reaching the
			// finally block.
			myConnection.Open();
			// The finally block closes the connection whether or not a fill, the row access or a
			// relation throws; an exception still leaves this method and MyFormLoad's try does not
			// cover it.
			try
			{
				string selectString;
				String databaseTable = "CertNic";
				selectString = "SELECT * FROM [0100U_CertNic] WHERE PID = ?";
				// Loads every CertNic row for the ID into table "CertNic"; the code below reads
				// only the first row.
				dataAdapterFill(ds, myConnection, selectString, databaseTable, pid);

				// Rows[0] throws when no CertNic row matches the ID, which stops the whole load.
				if (ds.Tables["CertNic"].Rows[0]["A6"] != System.DBNull.Value) {
					// Split on tab keeps empty fields, so "a\t\tc" gives three entries with an
					// empty middle one; LL_AutoDefineNewPage later reads these entries by
					// position.
					this.CertNicA6 = ((String) ds.Tables["CertNic"].Rows[0]["A6"]).Split('\t');
				};
				if (ds.Tables["CertNic"].Rows[0]["A7"] != System.DBNull.Value) {
					this.CertNicA7 = ((String) ds.Tables["CertNic"].Rows[0]["A7"]).Split('\t');
				};

				databaseTable = "Observation";
				// Ordering by row keeps the observations in their stored order when the layouts
				// list them.
				selectString = "SELECT * FROM [0100U_Observation] WHERE PID = ? ORDER BY row";
				dataAdapterFill(ds, myConnection, selectString, databaseTable, pid);

				databaseTable = "Verteiler";
				// Inner join giving one row per distribution record of the ID, each carrying
				// CodeTW, the M and L columns and CertNumber from CertNic next to all of its own
				// columns; records without a matching CertNic row are dropped.
				selectString = "SELECT [0100U_CertNic].CodeTW,M1,M2,M3,M4,M5,M6,M7,M8,M9,M10,M11,M12,M13,M14,M15,M16,M17,M18,M19,M20,M21,M22,M23,M24,M25,M26,M27,M28,L1,L2,L3,L4,L5,L6,L7,L8,L9,L10,[0100U_CertNic].CertNumber,[0100_Verteiler].* FROM [0100U_CertNic] INNER JOIN [0100_Verteiler] ON [0100U_CertNic].PID = [0100_Verteiler].PrüfungID WHERE ((([0100U_CertNic].PID)=?));";
				dataAdapterFill(ds, myConnection, selectString, databaseTable, pid);

				databaseTable = "Stromkreis";
				// Circuits joined to their measurements, limited to circuits whose distribution
				// record belongs to the ID; a circuit with no measurement row does not appear.
				selectString = "SELECT [0100_Stromkreis].*, [0100_Messung].* FROM [0100_Verteiler] INNER JOIN ([0100_Stromkreis] INNER JOIN [0100_Messung] ON [0100_Stromkreis].StromkreisID = [0100_Messung].StromkreisID) ON [0100_Verteiler].VerteilerID = [0100_Stromkreis].VerteilerID WHERE ((([0100_Verteiler].PrüfungID)=?));";
				dataAdapterFill(ds, myConnection, selectString, databaseTable, pid);

				//Define the relationship of the two tables:
				ds.Relations.Add(new DataRelation("CertNic2Verteiler", ds.Tables["CertNic"].Columns["PID"], ds.Tables["Verteiler"].Columns["PrüfungID"]));
				// Each of the three relations links a parent key to child rows: CertNic to
				// Verteiler on the ID, Verteiler to Stromkreis on VerteilerID, CertNic to
				// Observation on PID. Added with default constraints, so Add throws if a parent
				// key repeats or a child row has no parent.
				ds.Relations.Add(new DataRelation("Verteiler2Stromkreis", ds.Tables["Verteiler"].Columns["VerteilerID"], ds.Tables["Stromkreis"].Columns["VerteilerID"]));
				ds.Relations.Add(new DataRelation("CertNic2Observation", ds.Tables["CertNic"].Columns["PID"], ds.Tables["Observation"].Columns["PID"]));
			}
			finally
			{
				// Released here because the DataSet keeps all loaded rows and needs no open
				// connection later.
				myConnection.Close();
			}
		}

		/// <summary>
		/// Expects at least ten semicolon-separated fields; fewer throw IndexOutOfRangeException,
		/// and extra ones are ignored. For
		/// "base;db.mdb;10007;DPN1;English;Title;0;0;Design;logo.png" the LST folder becomes
		/// "base\LST\", the ID "10007" and the mode "Design".
		/// </summary>
		public void setParameters(String sP)
		{
			String[] mdeParameters = sP.Split(';');
			mdeLSTPath = mdeParameters[0] + "\\LST\\";
			mdeLLPath = mdeParameters[0] + "\\LL\\";
			mdeDatabasePath = mdeParameters[1];
			mdePrüfungID = mdeParameters[2];
			mdeReportTyp = mdeParameters[3];
			mdeUserLanguage = mdeParameters[4];
			mdeApplicationTitle = mdeParameters[5];
			mdeOffsetX = mdeParameters[6];
			mdeOffsetY = mdeParameters[7];
			mdeMode = mdeParameters[8];
			mdeLogoPathName = mdeParameters[9];
		}

		/// <summary>
		/// Dies ist eine allgemeine Funktion, um Gruppen- und einfache SQL-Abfragen auszuführen
		/// </summary>
		private static void dataAdapterFill(DataSet ds, OleDbConnection conn, string selectString, string tableName, int pid)
		{
			// OLE DB binds "?" placeholders by position, not by name, so each query given here
			// must contain exactly one "?" for the single value added below.
			OleDbCommand cmdSelect = new OleDbCommand(selectString, conn);
			cmdSelect.Parameters.AddWithValue("PID", pid);
			OleDbDataAdapter myData = new OleDbDataAdapter(cmdSelect);
			// FillSchema creates the table with its columns and any key taken from the query
			// result before Fill adds the rows, under the table name the relations and data
			// bindings use later.
			myData.FillSchema(ds, SchemaType.Mapped, tableName);
			myData.Fill(ds, tableName);
		}

		/// <summary>
		/// Returns the template base name for a report type: ("DPN1", true) gives "DPN1_all" and
		/// ("DPN1", false) gives "DPN1_data". The result is used in .lst and .ll file names and as
		/// the key in GetDataMemberTable.
		/// </summary>
		private string GetReportVorlagentext(String basis, Boolean pp)
		{
			String ReportVorlage;
			if (pp == true) 
			{
				ReportVorlage = basis + "_all";
			} else 
			{
				ReportVorlage = basis + "_data";
			}
			return ReportVorlage;
		}

		/// <summary>
		/// Runs each time ListLabel defines a new page and republishes every variable. The page
		/// totals come from pagesInPart, so on the first print pass of a build they still hold zero
		/// or the previous build's values. That is why each build prints its parts a second time
		/// after counting.
		/// </summary>
		private void LL_AutoDefineNewPage(object sender, combit.ListLabel12.AutoDefineNewPageEventArgs e)
		{
			// To display a variable on the label, they have to be knwon, they have to be defined
			// in this function by using an an auto-designer configuration with vars in it.
			this.LL.Variables.Add("CurrentPage", currentPage++);
			// Parsed on every page, so a non-numeric offset throws here during printing.
			this.LL.Variables.Add("x", Int32.Parse(this.mdeOffsetX));
			this.LL.Variables.Add("y", Int32.Parse(this.mdeOffsetY));
			this.LL.Variables.Add("TotalPageCount", this.pagesInPart[0]);
			this.LL.Variables.Add("TotalPages1", this.pagesInPart[1]);
			this.LL.Variables.Add("TotalPages2", this.pagesInPart[2]);
			this.LL.Variables.Add("TotalPages3", this.pagesInPart[3]);
			this.LL.Variables.Add("TotalPages4", this.pagesInPart[4]);
			this.LL.Variables.Add("TotalPages5", this.pagesInPart[5]);
			this.LL.Variables.Add("TotalPages6", this.pagesInPart[6]);
			this.LL.Variables.Add("TotalPages7", this.pagesInPart[7]);
			this.LL.Variables.Add("TotalPages8", this.pagesInPart[8]);
			this.LL.Variables.Add("TotalPages4Check", this.pagesInCheck[4]);
			this.LL.Variables.Add("TotalPages5Check", this.pagesInCheck[5]);
			this.LL.Variables.Add("TotalPages6Check", this.pagesInCheck[6]);
			this.LL.Variables.Add("TotalPages7Check", this.pagesInCheck[7]);
			this.LL.Variables.Add("TotalPages8Check", this.pagesInCheck[8]);
			this.LL.Variables.Add("LogoPathName", this.mdeLogoPathName);
			// Publishes A7_0 to A7_135 from entries 0 to 135, so A7 must split into at least 136
			// fields; a shorter or null array throws while printing.
			if (this.mdeReportTyp == "IETPIR2012") {
				for (int i = 0; i < 136; i++) {
					this.LL.Variables.Add("A7_" + i, CertNicA7[i]);
				}
			}
			// Variable names start at 1 while the array starts at 0: A6_1 is entry 0 and A6_160 is
			// entry 159. This needs 160 A6 fields and 78 A7 fields.
			if (this.mdeReportTyp == "NicPeriodic2012") {
				for(int i=1; i<=160; i++) {
					this.LL.Variables.Add("A6_" + i, this.CertNicA6[i-1]);
				};
				for(int i=1; i<=78; i++) {
					this.LL.Variables.Add("A7_" + i, this.CertNicA7[i-1]);
				};
			}
		}

		/// <summary>
		/// Clearing FileName after hiding detaches the shown file; PreviewCertificate assigns a
		/// file again the next time a preview is chosen.
		/// </summary>
		private void listLabelPreviewControl1_ButtonPress(object sender, combit.ListLabel12.ListLabelPreviewControl.ButtonPressEventArgs e)
		{
			if (e.ButtonID == 114)	// Close button
			{
				this.listLabelPreviewControl1.Hide();
                this.listLabelPreviewControl1.FileName = "";
			}
		}

		/// <summary>
		/// Order matters: the mode check adds "Design" as send-to entry 3, which AfterPartClick
		/// treats as the design action. Ticking plain paper for IET types before MyFormLoad makes
		/// the template suffix "_all" for them.
		/// </summary>
		private void Form1_Load(object sender, System.EventArgs e)
		{
			this.Text = this.mdeApplicationTitle;
			// Index 0 of each list is "All pages" and "Preview", so pressing Go at once previews
			// the combined file.
			comboSendPage.SelectedIndex = 0; //All pages
			comboSendTo.SelectedIndex = 0; // Print Preview

			if (this.mdeMode == "Design") {
				comboSendTo.Items.Add("Design");
				LL.Debug = combit.ListLabel12.LlDebug.Enabled | combit.ListLabel12.LlDebug.LogToFile;
			} else {
				LL.Debug = combit.ListLabel12.LlDebug.Disabled;
			}
			if (this.mdeReportTyp.StartsWith("IET")) {
				PrintOnPlainPaper.Checked = true;
			}

			this.MyFormLoad();
		}

		/// <summary>
		/// Sets the language, loads the data, then builds preview files. Types with their own build
		/// method hand off to it and return. The remaining types print parts 1 to i twice, counting
		/// pages in between, merge the parts into one combined file and add the part entries to the
		/// page list.
		/// </summary>
		private void MyFormLoad() {
			int i;
			PreviewFile pl;
			PreviewFile plAll;
			int j;
			string sText;
			switch(this.mdeUserLanguage)
			{
				case "German" :
				case "DE":
				case "AU":
				case "CHD":
					LL.Language = combit.ListLabel12.LlLanguage.German;
					this.listLabelPreviewControl1.Language = combit.ListLabel12.LlLanguage.German;
					break;
				default:	// also English
					LL.Language = combit.ListLabel12.LlLanguage.English;
					this.listLabelPreviewControl1.Language = combit.ListLabel12.LlLanguage.English;
					break;
			}

			// Creates the database connection
			CreateDataSet();

			// Catches exceptions from printing and merging and shows the message; failures in
			// CreateDataSet happen before this block and are not caught here.
			try
			{
				LL.AutoDestination = combit.ListLabel12.LlPrintMode.PreviewControl;
				// The preview output lands in the LL folder, which is where the PreviewFile calls
				// below look for the "<template>_<n>.ll" files.
				LL.Core.LlPreviewSetTempPath(mdeLLPath);
				LL.AutoMasterMode = combit.ListLabel12.LlAutoMasterMode.AsFields;
				LL.AutoShowPrintOptions = false;
				// Kept hidden until the user asks for a preview; switching CloseMode lets the
				// toolbar button close it.
				this.listLabelPreviewControl1.Hide();

				this.listLabelPreviewControl1.CloseMode = LlPreviewControlCloseMode.CloseOnToolbarButton;
				// Set the number of pages in group:
				i = 0;
				// i is the number of parts printed and merged for the generic types; the types
				// that return here build, count and merge in their own methods, and an unknown
				// type leaves no files and no menu entries.
				switch (mdeReportTyp) 
				{
					case "IETIC1":
						i = 3;
						break;
					case "IETIC2":
						i = 4;
						break;
					case "IETPIR":
						this.CreatePreviewFileIETPIR();
						return;
					case "IETMIN":
						i = 1;
						break;
					case "ListLabelEasy":
						i = 2;
						break;
					case "DCM2":
						this.CreatePreviewFileDC();
						return;
					case "DPN1":
						this.CreatePreviewFileDP();
						return;
					case "ICM2":
						this.CreatePreviewFileIC();
						return;
					case "IMM2":
						i = 1;
						break;
					case "NicMinor2012":
						i = 1;
						break;
					case "IPM2":
						this.CreatePreviewFileIP();
						return;
					case "NicPeriodic2012":
						this.CreatePreviewFileNicPeriodic2012();
						return;
					case "IETIC12012":
						i = 3;
						break;
					case "IETIC22012":
						i = 4;
						break;
					case "IETPIR2012":
						this.CreatePreviewFileIETPIR2012();
						return;
					case "IETMIN2012":
						i = 1;
						break;
					default:
						System.Windows.Forms.MessageBox.Show("unknown certificate");
						return;
				}
				// With plain paper unticked, non-IET types get the "_data" templates, and
				// GetDataMemberTable has entries for those too.
				mdeReportVorlage = this.GetReportVorlagentext(mdeReportTyp, this.PrintOnPlainPaper.Checked);

				// First pass: part p prints layout "<template>_p.lst" bound to the table
				// GetDataMemberTable picks, writing "<template>_p.ll" in the LL folder. The page
				// totals it shows are not yet current, so only its page counts are used.
				for (int p = 1; p <=i; p++) 
				{
					LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_" + p + ".lst";
					LL.SetDataBinding(ds, GetDataMemberTable(mdeReportVorlage, p));
					currentPage = 0;
					LL.Print(); 
				}

				// Set the number of pages for each part
				this.pagesInPart[0] = 0;
				// Sums the pages of each part file; parts of 1, 2 and 1 pages give pagesInPart 1,
				// 2, 1 and a total of 4.
				for (int o = 1; o<=i; o++) 
				{
					pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_" + o + ".ll");
					pagesInPart[o] = pl.Count;
					this.pagesInPart[0] += pl.Count;
					pl.Dispose();
				}
				// calculate page(s) of tabs 4-5 ... will be added in preview
				switch (this.mdeReportTyp)
				{
					case "IETIC1":
					case "IETIC2":
					case "IETIC12012":
					case "IETIC22012":
						// For the IETIC types the pages of parts 4 and 5 are taken out of the
						// total. With parts of 1, 1, 2 and 3 pages and nothing in slot 5, the
						// total becomes 7 - 3 = 4. Slots above i keep whatever an earlier build
						// left there.
						this.pagesInPart[0] -= pagesInPart[4] + pagesInPart[5];
						break;
					default:
						break;
				}

				// prepare rest
				for (int m = 1; m <= i; m++) 
				{
					LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_" + m + ".lst";
					LL.SetDataBinding(ds, GetDataMemberTable(mdeReportVorlage, m));
					currentPage = 0;
					LL.Print();
				}
				// create "all-in-one" Preview-File
				System.IO.File.Copy(mdeLLPath + mdeReportVorlage + "_" + 1 + ".ll", mdeLLPath + mdeReportVorlage + ".ll", true);
				plAll = new PreviewFile(mdeLLPath + mdeReportVorlage + ".ll", false);
				// Appending parts 2 to i in order makes the combined file's page order match the
				// part numbers; for i = 1 nothing is appended.
				for (j = 2; j <= i; j++)
				{
					plAll.Append(mdeLLPath + mdeReportVorlage + "_" + j + ".ll");
				}
				// Closed before being disposed so the merged pages are written back before
				// PrepCertificate hands this file to the preview control.
				plAll.Close();
				plAll.Dispose();

				// create menu for print options
				if (this.comboSendPage.Items.Count <= 1)
				{
					// Create comboboxitem only if it does not exist already
					if (i > 1)	{
						sText = "Page 1" + " (" + this.pagesInPart[1] + "page(s))";
						this.comboSendPage.Items.Add(sText);
                        sText = "Page 2 and continuation sheets" + " (" + this.pagesInPart[2] + " page(s))";
						this.comboSendPage.Items.Add(sText);
					}
					if (i > 2)	{
						sText = "Page 3" + " (" + this.pagesInPart[3] + " page(s))";
						this.comboSendPage.Items.Add(sText);
					}
					if (i > 3)	{
						sText = "Page 4" + " (" + this.pagesInPart[4] + " page(s))";
						this.comboSendPage.Items.Add(sText);
					}
					if (i > 4)	{
                        sText = "Page 5 and additional pages" + " (" + this.pagesInPart[5] + " page(s))";
						this.comboSendPage.Items.Add(sText);
					}
					if (i > 5)	{
                        sText = "Page 6 and additional pages" + " (" + this.pagesInPart[6] + " page(s))";
						this.comboSendPage.Items.Add(sText);
					}
				}
			}
			catch (Exception exc)
			{
				// The message is shown as information and the method ends, leaving behind any
				// files already written.
				MessageBox.Show("Information: " + exc.Message + "\n\nThis information was generated by a List & Label custom exception.", 
					"Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}

		/// <summary>
		/// Picks the table a part of a template is bound to: "Verteiler" for the listed parts and
		/// "CertNic" otherwise. ("ICM2_data", 5) gives "Verteiler" and ("DPN1_all", 2) gives
		/// "CertNic". IET templates are listed only with "_all", so their "_data" names always get
		/// "CertNic".
		/// </summary>
		private static string GetDataMemberTable(String certificateName, int index)
		{
			switch (certificateName) {
				case "IETIC1_all":
				case "IETIC2_all":
				case "IETPIR_all":
				case "IETIC12012_all":
				case "IETIC22012_all":
				case "IETPIR2012_all":
					if (index == 3) { return "Verteiler"; }
					break;
				case "IETMIN_all":
				case "IETMIN2012_all":
					return "CertNic";
				case "DCM2_data":
				case "DCM2_all":
					if (index == 3) { return "Verteiler"; }
					break;
				case "ICM2_all":
				case "ICM2_data":
					if (index == 4 || index == 5) { return "Verteiler"; }
					break;
				case "IMM2_all":
				case "IMM2_data":
				case "NicMinor2012_all":
				case "NicMinor2012_data":
					return "CertNic";
				case "DPN1_all":
				case "DPN1_data":
					if (index == 4) { return "Verteiler"; }
					break;
				case "IPM2_all":
				case "IPM2_data":
					if (index == 5 || index == 6) { return "Verteiler"; }
					break;
				case "NicPeriodic2012_all":
				case "NicPeriodic2012_data":
					if (index == 5 || index == 6) { return "Verteiler"; }
					break;
			}
			return "CertNic";
		}

		private void okButton_Click(object sender, EventArgs e)
		{
			// okButton also has DialogResult OK, which closes the form when it is shown modally;
			// Close covers the non-modal case.
			Close();
		}

		/// <summary>
		/// Draws only in the before-paint call, so the page content is painted over the grey text;
		/// the font and brush are made and disposed for every page.
		/// </summary>
		private void LL_DrawPage(object sender, DrawPageEventArgs e)
		{
			if (e.IsBeforePaint)
			{
				if (this.mdeMode == "Demo" || this.mdeMode == "DemoDesign") {
					using (System.Drawing.Font demoFont = new System.Drawing.Font("Arial", 100, System.Drawing.FontStyle.Regular))
					using (System.Drawing.SolidBrush demoBrush = new System.Drawing.SolidBrush(System.Drawing.Color.LightGray))
					{
						e.Graphics.DrawString("DEMO-VERSION!", demoFont, demoBrush, 500, 800);
					}
				}
			}
		}

		/// <summary>
		/// partNumber is the page-list index. Index 0 does not open the designer; it swaps the list
		/// for "All Pages" and "1" to "8" so that index n then means part n. Any other index opens
		/// "&lt;template&gt;_n.lst" in the designer, bound to the table GetDataMemberTable picks.
		/// </summary>
		private void DesignCertificate(int partNumber)
		{
			mdeReportVorlage = this.GetReportVorlagentext(mdeReportTyp, PrintOnPlainPaper.Checked);

			try
			{
				if (partNumber == 0)
				{
					comboSendPage.Items.Clear();
					comboSendPage.Items.Add("All Pages");
					comboSendPage.Items.Add("1");
					comboSendPage.Items.Add("2");
					comboSendPage.Items.Add("3");
					comboSendPage.Items.Add("4");
					comboSendPage.Items.Add("5");
					comboSendPage.Items.Add("6");
					comboSendPage.Items.Add("7");
					comboSendPage.Items.Add("8");
					return;
				}
				else
				{
					// These settings stay on the shared ListLabel object after designing;
					// MyFormLoad turns print options off again, while the file options are left as
					// set here.
					LL.AutoShowPrintOptions = true;

					LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_" + partNumber + ".lst";	
					LL.AutoFileAlsoNew = true;
					LL.AutoShowSelectFile = true;

					LL.SetDataBinding(ds, GetDataMemberTable(mdeReportVorlage, partNumber));

					LL.Design();
				}
			}
			catch (Exception exc)
			{
				MessageBox.Show("Information: " + exc.Message + "\n\nThis information was generated by a List & Label custom exception.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}


		/// <summary>
		/// Turns a page-list index into a preview file path: 0 is the combined
		/// "&lt;template&gt;.ll" and n is "&lt;template&gt;_n.ll". When an optional continuation
		/// part was left out, the later entries move up one place, and the three special cases
		/// below step to the next file. An index above 8 gives an empty string.
		/// </summary>
		private string PrepCertificate(int partNumber)
		{
			mdeReportVorlage = this.GetReportVorlagentext(mdeReportTyp, PrintOnPlainPaper.Checked);

			try
			{
				string s = string.Empty;
				if (partNumber == 0)	// all Pages
				{
					s = mdeLLPath + mdeReportVorlage + ".ll";
				}
				else if (partNumber == 1)	// Page 1
				{
					s = mdeLLPath + mdeReportVorlage + "_1.ll";
				}
				else if (partNumber == 2)	// Page 2
				{
					s = mdeLLPath + mdeReportVorlage + "_2.ll";
				}
				else if (partNumber == 3)	// Page 3
				{
					s = mdeLLPath + mdeReportVorlage + "_3.ll";
				}
				else if (partNumber == 4)	// Page 4
				{
					// For IETPIR types without the observations continuation, index 4 is the
					// Guidance entry, which is part 5.
					if ((this.mdeReportTyp == "IETPIR" || this.mdeReportTyp == "IETPIR2012") && this.pagesInPart[4] == 0)
					{
						s = mdeLLPath + mdeReportVorlage + "_5.ll";
					} 
					else 
					{
						s = mdeLLPath + mdeReportVorlage + "_4.ll";
					}
				}
				else if (partNumber == 5)	// Page 5
				{
					// For DPN1 without the observations continuation, index 5 is the summary
					// continuation, which is part 6.
					if (this.mdeReportTyp == "DPN1" && this.pagesInPart[5] == 0)
					{
						s = mdeLLPath + mdeReportVorlage + "_6.ll";
					} 
					else
					{
						s = mdeLLPath + mdeReportVorlage + "_5.ll";
					}
				}
				else if (partNumber == 6)	// Page 6
				{
					s = mdeLLPath + mdeReportVorlage + "_6.ll";
				}
				else if (partNumber == 7)	// Page 7
				{
					// For IPM2 and NicPeriodic2012 without the observations continuation, index 7
					// is the summary continuation, which is part 8.
					if ((this.mdeReportTyp == "IPM2" || this.mdeReportTyp == "NicPeriodic2012") && this.pagesInPart[7] == 0)
					{
						s = mdeLLPath + mdeReportVorlage + "_8.ll";
					} 
					else
					{
						s = mdeLLPath + mdeReportVorlage + "_7.ll";
					}
				}
				else if (partNumber == 8)	// Page 8
				{
					s = mdeLLPath + mdeReportVorlage + "_8.ll";
				}
				return s;
			}
			catch (Exception exc)
			{
				MessageBox.Show("Information: " + exc.Message + "\n\nThis information was generated by a List & Label custom exception.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			// Reached only after an exception was reported, so callers get an empty file name.
			return "";
		}


		/// <summary>
		/// Loads the chosen file into the hidden preview control only for printing, then clears
		/// FileName so the control holds no file afterwards.
		/// </summary>
		private void PrintCertificate(int partNumber)
		{
			try
			{
				this.listLabelPreviewControl1.FileName = PrepCertificate(partNumber);
                this.listLabelPreviewControl1.PrintAllPages(true);
				this.listLabelPreviewControl1.FileName = "";
			}
			catch (Exception exc)
			{
				MessageBox.Show("Information: " + exc.Message + "\n\nThis information was generated by a List & Label custom exception.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}

		/// <summary>
		/// Same pattern as printing: the file is attached just long enough for the save-as dialog
		/// of the preview control.
		/// </summary>
		private void SaveCertificateAs(int partNumber)
		{
			try
			{
				this.listLabelPreviewControl1.FileName = PrepCertificate(partNumber);
				this.listLabelPreviewControl1.SaveAs();
				this.listLabelPreviewControl1.FileName = "";
			}
			catch (Exception exc)
			{
				MessageBox.Show("Information: " + exc.Message + "\n\nThis information was generated by a List & Label custom exception.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}

		/// <summary>
		/// Unlike print and save, FileName stays set while the preview is visible; the close-button
		/// handler clears it.
		/// </summary>
		private void PreviewCertificate(int partNumber)
		{
			try
			{
				this.listLabelPreviewControl1.FileName = PrepCertificate(partNumber);
				this.listLabelPreviewControl1.Show();
			}
			catch (Exception exc)
			{
				MessageBox.Show("Information: " + exc.Message + "\n\nThis information was generated by a List & Label custom exception.", "Information", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}

		/// <summary>
		/// The send-to index chooses the action: 0 preview, 1 print, 2 save, 3 design, which exists
		/// only in Design mode. After a design session the first other action reruns MyFormLoad,
		/// which reloads the data and rebuilds every preview file from the edited layouts before
		/// the file is used.
		/// </summary>
		private void AfterPartClick(int whichPart)
		{
			if (this.comboSendTo.SelectedIndex == 0) {	// print preview
				if (this.isAfterDesignMode == true) {
					this.MyFormLoad();
					this.isAfterDesignMode = false;
				}
				this.PreviewCertificate(whichPart);
				return;
			} else if (this.comboSendTo.SelectedIndex == 1) { // print directly
				if (this.isAfterDesignMode == true) {
					this.MyFormLoad();
					this.isAfterDesignMode = false;
				}
				this.PrintCertificate(whichPart);
				return;
			} else if (this.comboSendTo.SelectedIndex == 2) { // save
				if (this.isAfterDesignMode == true) {
					this.MyFormLoad();
					this.isAfterDesignMode = false;
				}
				this.SaveCertificateAs(whichPart);
				return;
			} else if (this.comboSendTo.SelectedIndex == 3) { // design
				// Set before opening the designer, so even a cancelled design session triggers a
				// rebuild on the next action.
				this.isAfterDesignMode = true;
				this.DesignCertificate(whichPart);
			} 
		}

        private void goButton_Click(object sender, EventArgs e)
        {
            // The page-list index is passed on as the part number, so the entry order built by the
            // preview builders must match the numbering in PrepCertificate.
            AfterPartClick(comboSendPage.SelectedIndex);
        }

		/// <summary>
		/// Builds the ICM2 files. The first pass prints parts 1-3 and 6 plus the "6check" layout
		/// bound to CertNic, then parts 4 and 5 bound to Verteiler; a binding stays in force until
		/// the next SetDataBinding. The check file's page count decides whether part 6 is kept.
		/// </summary>
		private void CreatePreviewFileIC()
		{
			this.mdeReportVorlage = this.GetReportVorlagentext(mdeReportTyp, PrintOnPlainPaper.Checked);
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
            LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 3
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Check Part 6
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_6check.lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 6
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_6.lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "Verteiler");
			// Prepare part 4
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 5
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_5" + ".lst";
			currentPage = 0;
			LL.Print(); 
			PreviewFile pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_6check.ll");
			this.pagesInCheck[6] = pl.Count;
			pl.Dispose();
			int i;
			// More than one page in the check output means part 6 is kept (i = 6); otherwise only
			// parts 1 to 5 are counted, reprinted and merged.
			if (this.pagesInCheck[6] > 1)
				i = 6;
			else
				i = 5;

			// Set the number of pages for each part
			this.pagesInPart[0] = 0;
			// Cleared so a count from an earlier build does not remain when part 6 is left out.
			this.pagesInPart[6] = 0;
			{
				for (int u = 1; u <= i; u++) 
				{
					pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_" + u + ".ll");
					pagesInPart[u] = pl.Count;
					this.pagesInPart[0] += pl.Count;
					pl.Dispose();
				}
			}

			// Prepare all parts again
			for (int v = 1; v <= i; v++)
			{
				LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_" + v + ".lst";
				LL.SetDataBinding(ds, GetDataMemberTable(mdeReportVorlage, v));
				currentPage = 0;
				LL.Print();
			}

			// create "all-in-one" Preview-File
			System.IO.File.Copy(mdeLLPath + mdeReportVorlage + "_" + 1 + ".ll", mdeLLPath + mdeReportVorlage + ".ll", true);
			PreviewFile plAll = new PreviewFile(mdeLLPath + mdeReportVorlage + ".ll", false);
			for (int j = 2; j <= i; j++)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_" + j + ".ll");
			}
			plAll.Close();
			plAll.Dispose();
			// The list is rebuilt so that index n is part n; the "Comments continued" entry is
			// index 6 and appears only when part 6 is kept.
			comboSendPage.Items.Clear();
			comboSendPage.Items.Add("All pages" + "");
			comboSendPage.Items.Add("Page 1" + " (" + pagesInPart[1] + "page(s))");
			comboSendPage.Items.Add("Page 2" + " (" + pagesInPart[2] + " page(s))");
			comboSendPage.Items.Add("Page 3" + " (" + pagesInPart[3] + " page(s))");
			comboSendPage.Items.Add("Page 4 and additional pages" + " (" + pagesInPart[4] + " page(s))");
			comboSendPage.Items.Add("Page 5 and additional pages" + " (" + pagesInPart[5] + " page(s))");
			if (i == 6) comboSendPage.Items.Add("Comments continued" + " (" + pagesInPart[6] + " page(s))");

			comboSendPage.SelectedIndex = 0;
		}

		/// <summary>
		/// Builds the IPM2 files: parts 1-4 bound to CertNic, 5-6 bound to Verteiler, and parts 7
		/// and 8, each with a check layout, bound to CertNic. The check page counts decide whether
		/// the observations continuation (7) and the summary continuation (8) are counted,
		/// reprinted and merged.
		/// </summary>
		private void CreatePreviewFileIP()
		{
			this.mdeReportVorlage = this.GetReportVorlagentext(mdeReportTyp, PrintOnPlainPaper.Checked);
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
            LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 3
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 4
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 5
			LL.SetDataBinding(ds, "Verteiler");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_5" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 6
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_6" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 7, find out how many pages are there
			LL.SetDataBinding(ds, "CertNic");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_7check" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_7" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_8check" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_8" + ".lst";
			currentPage = 0;
			LL.Print(); 
			PreviewFile pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_7check.ll");
			this.pagesInCheck[7] = pl.Count;
			pl.Dispose();
			pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_8check.ll");
			this.pagesInCheck[8] = pl.Count;
			pl.Dispose();

			// Set the number of pages for each part
			this.pagesInPart[0] = 0;
			{
				for (int i = 1; i<=6; i++)
				{
					pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_" + i + ".ll");
					pagesInPart[i] = pl.Count;
					// Part 2 is always counted as one page: at i = 2 the file's own count is
					// replaced before it is added, so a three-page part 2 still adds 1 to the
					// total.
					pagesInPart[2] = 1;
					this.pagesInPart[0] += pagesInPart[i];
					pl.Dispose();
				}
			}
			// Each continuation slot is reset to 0 first; PrepCertificate relies on a 0 in slot 7
			// to send index 7 to part 8.
			this.pagesInPart[7] = 0;
			if (this.pagesInCheck[7] > 1)
			{	
				pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_7.ll");
				this.pagesInPart[7] = pl.Count;
				this.pagesInPart[0] += pl.Count;
				pl.Dispose();
			} 
			this.pagesInPart[8] = 0;
			if (this.pagesInCheck[8] > 1)
			{	
				pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_8.ll");
				this.pagesInPart[8] = pl.Count;
				this.pagesInPart[0] += pl.Count;
				pl.Dispose();
			} 

			// Define data binding
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 3
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 4
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "Verteiler");
			// Prepare part 5
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_5" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 6
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_6" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 7
			if (this.pagesInCheck[7] > 1)
			{
				LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_" + 7 + ".lst";
				currentPage = 0;
				LL.Print(); 
			}
			if (this.pagesInCheck[8] > 1)
			{	// Prepare part 8
				LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_" + 8 + ".lst";
				currentPage = 0;
				LL.Print(); 
			}
			// create "all-in-one" Preview-File
			System.IO.File.Copy(mdeLLPath + mdeReportVorlage + "_" + 1 + ".ll", mdeLLPath + mdeReportVorlage + ".ll", true);
			PreviewFile plAll = new PreviewFile(mdeLLPath + mdeReportVorlage + ".ll", false);
			// Parts 1 to 6 are always merged, and 7 and 8 only when their check output ran past
			// one page, in part order.
			for (int j = 2; j <= 6; j++)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_" + j + ".ll");
			}
			if (this.pagesInCheck[7] > 1)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_7.ll");
			}
			if (this.pagesInCheck[8] > 1)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_8.ll");
			}
			plAll.Close();
			plAll.Dispose();
			// Without the observations continuation, "Summary continued" ends up at index 7, which
			// PrepCertificate sends to part 8.
			comboSendPage.Items.Clear();
			comboSendPage.Items.Add("All pages" + "");
			comboSendPage.Items.Add("Page 1" + " (" + pagesInPart[1] + "page(s))");
			comboSendPage.Items.Add("Page 2" + " (" + pagesInPart[2] + " page(s))");
			comboSendPage.Items.Add("Page 3" + " (" + pagesInPart[3] + " page(s))");
			comboSendPage.Items.Add("Page 4" + " (" + pagesInPart[4] + " page(s))");
			comboSendPage.Items.Add("Page 5 and additional pages" + " (" + pagesInPart[5] + " page(s))");
			comboSendPage.Items.Add("Page 6 and additional pages" + " (" + pagesInPart[6] + " page(s))");
			if (this.pagesInCheck[7] > 1)
			{
				comboSendPage.Items.Add("Observations continued" + " (" + pagesInPart[7] + " page(s))");
			}
			if (this.pagesInCheck[8] > 1)
			{
				comboSendPage.Items.Add("Summary continued" + " (" + pagesInPart[8] + " page(s))");
			}
			comboSendPage.SelectedIndex = 0;
		}

		/// <summary>
		/// Builds the DCM2 files: parts 1 and 2 bound to CertNic, part 3 bound to Verteiler, and
		/// part 4 with its check layout bound to CertNic. Part 4 is counted, reprinted and merged
		/// only when the check output has more than one page.
		/// </summary>
		private void CreatePreviewFileDC()
		{
			this.mdeReportVorlage = this.GetReportVorlagentext(mdeReportTyp, PrintOnPlainPaper.Checked);
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
            LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 3
			LL.SetDataBinding(ds, "Verteiler");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 4
			LL.SetDataBinding(ds, "CertNic");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4check" + ".lst";
			currentPage = 0;
			LL.Print(); 

			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
			currentPage = 0;
			LL.Print(); 
			PreviewFile pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_4check.ll");
			this.pagesInCheck[4] = pl.Count;
			pl.Dispose();

			// Set the number of pages for each part
			this.pagesInPart[0] = 0;
			{
				for (int i = 1; i<=3; i++)
				{
					pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_" + i + ".ll");
					pagesInPart[i] = pl.Count;
					this.pagesInPart[0] += pl.Count;
					pl.Dispose();
				}
			}
			// A one-page check output sets part 4's count to 0, so the total covers only parts 1
			// to 3.
			if (this.pagesInCheck[4] > 1)
			{
				pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_4.ll");
				this.pagesInPart[4] = pl.Count;
				this.pagesInPart[0] += pl.Count;
				pl.Dispose();
			} 
			else 
			{
				this.pagesInPart[4] = 0;
			}

			// Define data binding
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "Verteiler");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "CertNic");
			// When part 4 is skipped here, its first-pass file stays in the folder but is not
			// appended to the combined file.
			if (this.pagesInCheck[4] > 1)
			{	// Prepare part 4
				LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
				currentPage = 0;
				LL.Print(); 
			}
			// create "all-in-one" Preview-File
			System.IO.File.Copy(mdeLLPath + mdeReportVorlage + "_" + 1 + ".ll", mdeLLPath + mdeReportVorlage + ".ll", true);
			PreviewFile plAll = new PreviewFile(mdeLLPath + mdeReportVorlage + ".ll", false);
			plAll.Append(mdeLLPath + mdeReportVorlage + "_2.ll");
			plAll.Append(mdeLLPath + mdeReportVorlage + "_3.ll");
			if (this.pagesInCheck[4] > 1)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_4.ll");
			}
			plAll.Close();
			plAll.Dispose();
			comboSendPage.Items.Clear();
			comboSendPage.Items.Add("All pages" + "");
			comboSendPage.Items.Add("Page 1" + " (" + pagesInPart[1] + "page(s))");
			comboSendPage.Items.Add("Page 2" + " (" + pagesInPart[2] + " page(s))");
			comboSendPage.Items.Add("Page 3 and additional pages" + " (" + pagesInPart[3] + " page(s))");
			if (this.pagesInCheck[4] > 1)
			{
				comboSendPage.Items.Add("Comments continued" + " (" + pagesInPart[4] + " page(s))");
			}
			comboSendPage.SelectedIndex = 0;
		}

		/// <summary>
		/// Builds the IETPIR files: part 1 and 2 bound to CertNic, part 3 to Verteiler, then part 4
		/// with its check layout and part 5 bound to CertNic. Part 5 is printed only in the first
		/// pass and is always appended last. It adds nothing to the total.
		/// </summary>
		private void CreatePreviewFileIETPIR()
		{
			this.mdeReportVorlage = this.GetReportVorlagentext(mdeReportTyp, PrintOnPlainPaper.Checked);
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
            LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 3
			LL.SetDataBinding(ds, "Verteiler");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 4
			LL.SetDataBinding(ds, "CertNic");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4check" + ".lst";
			currentPage = 0;
			LL.Print(); 

			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 5
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_5" + ".lst";
			currentPage = 0;
			LL.Print(); 
			PreviewFile pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_4check.ll");
			this.pagesInCheck[4] = pl.Count;
			pl.Dispose();

			// Set the number of pages for each part
			this.pagesInPart[0] = 0;
			{	// part 1
				// Part 1 counts as a fixed two pages instead of being read from its file; with
				// parts 2 and 3 of 1 and 2 pages and no part 4, the total is 2 + 1 + 2 = 5.
				pagesInPart[1] = 2;
				this.pagesInPart[0] += pagesInPart[1];
				for (int i = 2; i<=3; i++)
				{
					pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_" + i + ".ll");
					pagesInPart[i] = pl.Count;
					this.pagesInPart[0] += pl.Count;
					pl.Dispose();
				}
			}
			if (this.pagesInCheck[4] > 1)
			{
				pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_4.ll");
				this.pagesInPart[4] = pl.Count;
				this.pagesInPart[0] += pl.Count;
				pl.Dispose();
			} 
			else 
			{
				this.pagesInPart[4] = 0;
			}

			// Define data binding
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Part 3 is rebound to Verteiler in the second pass just as in the first, so both
			// passes produce the same pages.
			LL.SetDataBinding(ds, "Verteiler");
			// Prepare part 3
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "CertNic");
			if (this.pagesInCheck[4] > 1)
			{	// Prepare part 4
				LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
				currentPage = 0;
				LL.Print(); 
			}
			// create "all-in-one" Preview-File
			System.IO.File.Copy(mdeLLPath + mdeReportVorlage + "_" + 1 + ".ll", mdeLLPath + mdeReportVorlage + ".ll", true);
			PreviewFile plAll = new PreviewFile(mdeLLPath + mdeReportVorlage + ".ll", false);
			plAll.Append(mdeLLPath + mdeReportVorlage + "_2.ll");
			plAll.Append(mdeLLPath + mdeReportVorlage + "_3.ll");
			if (this.pagesInCheck[4] > 1)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_4.ll");
			}
			// Part 5 is appended after the optional part 4, so it always closes the combined file.
			plAll.Append(mdeLLPath + mdeReportVorlage + "_5.ll");
			plAll.Close();
			plAll.Dispose();
			comboSendPage.Items.Clear();
			comboSendPage.Items.Add("All pages" + "");
			comboSendPage.Items.Add("Page 1" + " (" + pagesInPart[1] + "page(s))");
			comboSendPage.Items.Add("Page 2" + " (" + pagesInPart[2] + " page(s))");
			comboSendPage.Items.Add("Schedule of test results" + " (" + pagesInPart[3] + " page(s))");
			if (this.pagesInCheck[4] > 1)
			{
				comboSendPage.Items.Add("Observations continued" + " (" + pagesInPart[4] + " page(s))");
			}
			// The Guidance entry comes last, at index 5 with the observations continuation and at
			// index 4 without it; PrepCertificate maps index 4 to part 5 when part 4's count is 0.
			comboSendPage.SelectedIndex = 0;
			comboSendPage.Items.Add("Guidance" + " (" + pagesInPart[1] + "page(s))");
		}

		/// <summary>
		/// Builds the DPN1 files: parts 1-3 bound to CertNic, part 4 bound to Verteiler, and parts
		/// 5 and 6 with their check layouts bound to CertNic. Each continuation is counted,
		/// reprinted and merged only when its check output has more than one page.
		/// </summary>
		private void CreatePreviewFileDP()
		{
			this.mdeReportVorlage = this.GetReportVorlagentext(mdeReportTyp, PrintOnPlainPaper.Checked);
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
            LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 3
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 4
			LL.SetDataBinding(ds, "Verteiler");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 5
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_5check" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_5" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 6
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_6check" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_6" + ".lst";
			currentPage = 0;
			LL.Print(); 
			PreviewFile pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_5check.ll");
			this.pagesInCheck[5] = pl.Count;
			pl.Dispose();
			pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_6check.ll");
			this.pagesInCheck[6] = pl.Count;
			pl.Dispose();

			// Set the number of pages for each part
			this.pagesInPart[0] = 0;
			{
				for (int i = 1; i<=4; i++)
				{
					pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_" + i + ".ll");
					pagesInPart[i] = pl.Count;
					// As in the IPM2 build, part 2 is always counted as one page whatever its file
					// holds.
					pagesInPart[2] = 1;
					this.pagesInPart[0] += pagesInPart[i];
					pl.Dispose();
				}
			}
			if (this.pagesInCheck[5] > 1)
			{
				pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_5.ll");
				this.pagesInPart[5] = pl.Count;
				this.pagesInPart[0] += pl.Count;
				pl.Dispose();
			} 
			else 
			{
				// A zero here tells PrepCertificate that index 5 is the summary continuation and
				// must load part 6.
				this.pagesInPart[5] = 0;
			}
			if (this.pagesInCheck[6] > 1)
			{
				pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_6.ll");
				this.pagesInPart[6] = pl.Count;
				this.pagesInPart[0] += pl.Count;
				pl.Dispose();
			} 
			else 
			{
				this.pagesInPart[6] = 0;
			}

			// Define data binding
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 3
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "Verteiler");
			// Prepare part 4
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "CertNic");
			if (this.pagesInCheck[5] > 1)
			{	// Prepare part 5
				LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_" + 5 + ".lst";
				currentPage = 0;
				LL.Print(); 
			}
			if (this.pagesInCheck[6] > 1)
			{	// Prepare part 6
				LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_" + 6 + ".lst";
				currentPage = 0;
				LL.Print(); 
			}
			// create "all-in-one" Preview-File
			System.IO.File.Copy(mdeLLPath + mdeReportVorlage + "_" + 1 + ".ll", mdeLLPath + mdeReportVorlage + ".ll", true);
			PreviewFile plAll = new PreviewFile(mdeLLPath + mdeReportVorlage + ".ll", false);
			// Parts 1 to 4 are always merged; 5 and 6 follow only when included, keeping part
			// order.
			for (int j = 2; j <= 4; j++)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_" + j + ".ll");
			}
			if (this.pagesInCheck[5] > 1)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_5.ll");
			}
			if (this.pagesInCheck[6] > 1)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_6.ll");
			}
			plAll.Close();
			plAll.Dispose();

			// Index n is part n while both continuations exist; without the observations
			// continuation, "Summary continued" moves to index 5.
			comboSendPage.Items.Clear();
			comboSendPage.Items.Add("All pages" + "");
			comboSendPage.Items.Add("Page 1" + " (" + pagesInPart[1] + "page(s))");
			comboSendPage.Items.Add("Page 2" + " (" + pagesInPart[2] + " page(s))");
			comboSendPage.Items.Add("Page 3" + " (" + pagesInPart[3] + " page(s))");
			comboSendPage.Items.Add("Page 4 and additional pages" + " (" + pagesInPart[4] + " page(s))");
			if (this.pagesInCheck[5] > 1)
			{
				comboSendPage.Items.Add("Observations continued" + " (" + pagesInPart[5] + " page(s))");
			}
			if (this.pagesInCheck[6] > 1)
			{
				comboSendPage.Items.Add("Summary continued" + " (" + pagesInPart[6] + " page(s))");
			}
			comboSendPage.SelectedIndex = 0;
		}

		/// <summary>
		/// Same steps as the IETPIR build; the difference for this type is that
		/// LL_AutoDefineNewPage also publishes the A7_0 to A7_135 variables on every page.
		/// </summary>
		private void CreatePreviewFileIETPIR2012()
		{
			this.mdeReportVorlage = this.GetReportVorlagentext(mdeReportTyp, PrintOnPlainPaper.Checked);
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
            LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 3
			LL.SetDataBinding(ds, "Verteiler");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 4
			LL.SetDataBinding(ds, "CertNic");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4check" + ".lst";
			currentPage = 0;
			LL.Print(); 

			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 5
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_5" + ".lst";
			currentPage = 0;
			LL.Print(); 
			PreviewFile pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_4check.ll");
			this.pagesInCheck[4] = pl.Count;
			pl.Dispose();

			// Set the number of pages for each part
			this.pagesInPart[0] = 0;
			{	// part 1
				// Part 1 is again counted as two pages, and part 5 is left out of the total while
				// still being appended at the end.
				pagesInPart[1] = 2;
				this.pagesInPart[0] += pagesInPart[1];
				for (int i = 2; i<=3; i++)
				{
					pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_" + i + ".ll");
					pagesInPart[i] = pl.Count;
					this.pagesInPart[0] += pl.Count;
					pl.Dispose();
				}
			}
			if (this.pagesInCheck[4] > 1)
			{
				pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_4.ll");
				this.pagesInPart[4] = pl.Count;
				this.pagesInPart[0] += pl.Count;
				pl.Dispose();
			} 
			else 
			{
				this.pagesInPart[4] = 0;
			}

			// Define data binding
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "Verteiler");
			// Prepare part 3
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "CertNic");
			if (this.pagesInCheck[4] > 1)
			{	// Prepare part 4
				LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
				currentPage = 0;
				LL.Print(); 
			}
			// create "all-in-one" Preview-File
			System.IO.File.Copy(mdeLLPath + mdeReportVorlage + "_" + 1 + ".ll", mdeLLPath + mdeReportVorlage + ".ll", true);
			PreviewFile plAll = new PreviewFile(mdeLLPath + mdeReportVorlage + ".ll", false);
			plAll.Append(mdeLLPath + mdeReportVorlage + "_2.ll");
			plAll.Append(mdeLLPath + mdeReportVorlage + "_3.ll");
			if (this.pagesInCheck[4] > 1)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_4.ll");
			}
			plAll.Append(mdeLLPath + mdeReportVorlage + "_5.ll");
			plAll.Close();
			plAll.Dispose();
			comboSendPage.Items.Clear();
			comboSendPage.Items.Add("All pages" + "");
			comboSendPage.Items.Add("Page 1" + " (" + pagesInPart[1] + "page(s))");
			comboSendPage.Items.Add("Page 2" + " (" + pagesInPart[2] + " page(s))");
			comboSendPage.Items.Add("Schedule of test results" + " (" + pagesInPart[3] + " page(s))");
			if (this.pagesInCheck[4] > 1)
			{
				comboSendPage.Items.Add("Observations continued" + " (" + pagesInPart[4] + " page(s))");
			}
			// The Guidance entry is added after the selection is set, at index 4 or 5 depending on
			// whether the observations continuation is listed.
			comboSendPage.SelectedIndex = 0;
			comboSendPage.Items.Add("Guidance" + " (" + pagesInPart[1] + "page(s))");
		}

		/// <summary>
		/// Builds the NicPeriodic2012 files with the same part layout as IPM2: parts 1-4 bound to
		/// CertNic, 5-6 to Verteiler, and check-gated parts 7 and 8 bound to CertNic. During
		/// printing, LL_AutoDefineNewPage also publishes A6_1 to A6_160 and A7_1 to A7_78 for this
		/// type.
		/// </summary>
		private void CreatePreviewFileNicPeriodic2012()
		{
			this.mdeReportVorlage = this.GetReportVorlagentext(mdeReportTyp, PrintOnPlainPaper.Checked);
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
            LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 3
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 4
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 5
			LL.SetDataBinding(ds, "Verteiler");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_5" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 6
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_6" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 7, find out how many pages are there
			LL.SetDataBinding(ds, "CertNic");
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_7check" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_7" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_8check" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_8" + ".lst";
			currentPage = 0;
			LL.Print(); 
			PreviewFile pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_7check.ll");
			this.pagesInCheck[7] = pl.Count;
			pl.Dispose();
			pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_8check.ll");
			this.pagesInCheck[8] = pl.Count;
			pl.Dispose();

			// Set the number of pages for each part
			this.pagesInPart[0] = 0;
			{
				for (int i = 1; i<=6; i++)
				{
					pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_" + i + ".ll");
					pagesInPart[i] = pl.Count;
					// Part 2 is counted as one page here as well, which lowers the total when its
					// file is longer.
					pagesInPart[2] = 1;
					this.pagesInPart[0] += pagesInPart[i];
					pl.Dispose();
				}
			}
			// Both continuation slots are zeroed before the checks, so a skipped part reads as 0
			// in PrepCertificate and in the page list.
			this.pagesInPart[7] = 0;
			if (this.pagesInCheck[7] > 1)
			{	
				pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_7.ll");
				this.pagesInPart[7] = pl.Count;
				this.pagesInPart[0] += pl.Count;
				pl.Dispose();
			} 
			this.pagesInPart[8] = 0;
			if (this.pagesInCheck[8] > 1)
			{	
				pl = new PreviewFile(mdeLLPath + mdeReportVorlage + "_8.ll");
				this.pagesInPart[8] = pl.Count;
				this.pagesInPart[0] += pl.Count;
				pl.Dispose();
			} 

			// Define data binding
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 1
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_1" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 2
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_2" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 3
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_3" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 4
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_4" + ".lst";
			currentPage = 0;
			LL.Print(); 
			LL.SetDataBinding(ds, "Verteiler");
			// Prepare part 5
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_5" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Prepare part 6
			LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_6" + ".lst";
			currentPage = 0;
			LL.Print(); 
			// Parts 7 and 8 are bound back to CertNic after the Verteiler-bound parts 5 and 6.
			LL.SetDataBinding(ds, "CertNic");
			// Prepare part 7
			if (this.pagesInCheck[7] > 1)
			{
				LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_" + 7 + ".lst";
				currentPage = 0;
				LL.Print(); 
			}
			if (this.pagesInCheck[8] > 1)
			{	// Prepare part 8
				LL.AutoDesignerFile = mdeLSTPath + mdeReportVorlage + "_" + 8 + ".lst";
				currentPage = 0;
				LL.Print(); 
			}
			// create "all-in-one" Preview-File
			System.IO.File.Copy(mdeLLPath + mdeReportVorlage + "_" + 1 + ".ll", mdeLLPath + mdeReportVorlage + ".ll", true);
			PreviewFile plAll = new PreviewFile(mdeLLPath + mdeReportVorlage + ".ll", false);
			for (int j = 2; j <= 6; j++)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_" + j + ".ll");
			}
			if (this.pagesInCheck[7] > 1)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_7.ll");
			}
			if (this.pagesInCheck[8] > 1)
			{
				plAll.Append(mdeLLPath + mdeReportVorlage + "_8.ll");
			}
			plAll.Close();
			plAll.Dispose();
			// The labels group the parts differently, but index n still loads part n ("Page 4-6"
			// is part 4); a missing observations continuation moves "Summary continued" to index
			// 7, which PrepCertificate maps to part 8.
			comboSendPage.Items.Clear();
			comboSendPage.Items.Add("All pages" + "");
			comboSendPage.Items.Add("Page 1" + " (" + pagesInPart[1] + "page(s))");
			comboSendPage.Items.Add("Page 2" + " (" + pagesInPart[2] + " page(s))");
			comboSendPage.Items.Add("Page 3" + " (" + pagesInPart[3] + " page(s))");
			comboSendPage.Items.Add("Page 4-6" + " (" + pagesInPart[4] + " page(s))");
			comboSendPage.Items.Add("Page 7 and additional pages" + " (" + pagesInPart[5] + " page(s))");
			comboSendPage.Items.Add("Page 8 and additional pages" + " (" + pagesInPart[6] + " page(s))");
			if (this.pagesInCheck[7] > 1)
			{
				comboSendPage.Items.Add("Observations continued" + " (" + pagesInPart[7] + " page(s))");
			}
			if (this.pagesInCheck[8] > 1)
			{
				comboSendPage.Items.Add("Summary continued" + " (" + pagesInPart[8] + " page(s))");
			}
			comboSendPage.SelectedIndex = 0;
		}
	}
}
