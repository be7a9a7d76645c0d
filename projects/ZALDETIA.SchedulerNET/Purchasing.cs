/*
 * Shows a dialog that turns the queued purchase items into vendor files and a grouped report. For
 * each item, ProcessParts looks up the work order and writes a DXF file holding only the glass and
 * grille layers. It reads the item's BOM and appends one WorkOrder element to an XML document,
 * with its lite instructions written by the recursive GeneratePurchasingInformation overloads.
 * Each matched item is then marked submitted and saved. The XML is written to a temporary file,
 * fed to PurchaseReportGrouped, exported to RTF and optionally shown. Initialize must be called
 * before OK is pressed.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.Xml;
using System.Text;

using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.Primes;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for Purchasing.
	/// </summary>
	public class Purchasing : System.Windows.Forms.Form, IPurchasing
	{
		/// <summary>
		/// Items to purchase and the data access object, both supplied by Initialize and read by
		/// ProcessParts.
		/// </summary>
		private TormeVex.Scheduling.PurchaseItemList m_oItems;
		private BaseDataAccess m_oDA;
		/// <summary>
		/// Layers to include in the DXF; it is a field reused for every item, so it is cleared
		/// before each one.
		/// </summary>
		private ArrayList m_oGlassLayers;

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button buttonOK;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.DateTimePicker dateTimePicker1;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Button buttonBrowse;
		private System.Windows.Forms.TextBox textBoxSaveDirectory;
		private System.Windows.Forms.ComboBox comboBoxVendor;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.DateTimePicker dateTimePicker2;
		private System.Windows.Forms.CheckBox checkBoxView;
		private System.Windows.Forms.TextBox textFilename;
		private System.Windows.Forms.Label label6;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Purchasing()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Only the purchase date is defaulted; the ETA picker keeps its own initial value.
			dateTimePicker1.Value = DateTime.Today;

			// Index 1 selects the second vendor entry, so by default the vendor text does not
			// match the literal tested in the BOM overload, and grid instructions are chosen on
			// that basis.
			comboBoxVendor.SelectedIndex = 1;

			m_oGlassLayers = new ArrayList();
		}

		/// <summary>
		/// Must run before buttonOK_Click, since ProcessParts dereferences both values.
		/// </summary>
		public void Initialize(PurchaseItemList Items, BaseDataAccess oDA)
		{
			m_oItems = Items;
			m_oDA = oDA;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.comboBoxVendor = new System.Windows.Forms.ComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.buttonOK = new System.Windows.Forms.Button();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.dateTimePicker1 = new System.Windows.Forms.DateTimePicker();
			this.label4 = new System.Windows.Forms.Label();
			this.buttonBrowse = new System.Windows.Forms.Button();
			this.textBoxSaveDirectory = new System.Windows.Forms.TextBox();
			this.label5 = new System.Windows.Forms.Label();
			this.dateTimePicker2 = new System.Windows.Forms.DateTimePicker();
			this.checkBoxView = new System.Windows.Forms.CheckBox();
			this.textFilename = new System.Windows.Forms.TextBox();
			this.label6 = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// comboBoxVendor
			// 
			this.comboBoxVendor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxVendor.Items.AddRange(new object[] {
																"Cardinal",
																"Old Castle"});
			this.comboBoxVendor.Location = new System.Drawing.Point(112, 8);
			this.comboBoxVendor.Name = "comboBoxVendor";
			this.comboBoxVendor.Size = new System.Drawing.Size(176, 21);
			this.comboBoxVendor.TabIndex = 1;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(100, 20);
			this.label1.TabIndex = 0;
			this.label1.Text = "Vendor";
			// 
			// buttonOK
			// 
			this.buttonOK.Location = new System.Drawing.Point(124, 184);
			this.buttonOK.Name = "buttonOK";
			this.buttonOK.TabIndex = 13;
			this.buttonOK.Text = "OK";
			this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
			// 
			// buttonCancel
			// 
			this.buttonCancel.Location = new System.Drawing.Point(212, 184);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.TabIndex = 14;
			this.buttonCancel.Text = "Cancel";
			this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(8, 36);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(340, 20);
			this.label2.TabIndex = 2;
			this.label2.Text = "***PO Number is assigned with WO Number for each Work Order.";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(8, 120);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(100, 16);
			this.label3.TabIndex = 7;
			this.label3.Text = "Save Directory";
			// 
			// dateTimePicker1
			// 
			this.dateTimePicker1.Location = new System.Drawing.Point(112, 64);
			this.dateTimePicker1.Name = "dateTimePicker1";
			this.dateTimePicker1.Size = new System.Drawing.Size(192, 20);
			this.dateTimePicker1.TabIndex = 4;
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(8, 64);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(100, 20);
			this.label4.TabIndex = 3;
			this.label4.Text = "Purchase Date";
			// 
			// buttonBrowse
			// 
			this.buttonBrowse.Location = new System.Drawing.Point(292, 120);
			this.buttonBrowse.Name = "buttonBrowse";
			this.buttonBrowse.Size = new System.Drawing.Size(75, 20);
			this.buttonBrowse.TabIndex = 9;
			this.buttonBrowse.Text = "Browse";
			this.buttonBrowse.Click += new System.EventHandler(this.buttonBrowse_Click);
			// 
			// textBoxSaveDirectory
			// 
			this.textBoxSaveDirectory.Location = new System.Drawing.Point(112, 120);
			this.textBoxSaveDirectory.Name = "textBoxSaveDirectory";
			this.textBoxSaveDirectory.Size = new System.Drawing.Size(176, 20);
			this.textBoxSaveDirectory.TabIndex = 8;
			this.textBoxSaveDirectory.Text = "C:\\";
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(8, 92);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(100, 20);
			this.label5.TabIndex = 5;
			this.label5.Text = "ETA";
			// 
			// dateTimePicker2
			// 
			this.dateTimePicker2.Location = new System.Drawing.Point(112, 92);
			this.dateTimePicker2.Name = "dateTimePicker2";
			this.dateTimePicker2.Size = new System.Drawing.Size(192, 20);
			this.dateTimePicker2.TabIndex = 6;
			// 
			// checkBoxView
			// 
			this.checkBoxView.Location = new System.Drawing.Point(8, 176);
			this.checkBoxView.Name = "checkBoxView";
			this.checkBoxView.Size = new System.Drawing.Size(92, 24);
			this.checkBoxView.TabIndex = 12;
			this.checkBoxView.Text = "View Report";
			// 
			// textFilename
			// 
			this.textFilename.Location = new System.Drawing.Point(112, 144);
			this.textFilename.Name = "textFilename";
			this.textFilename.Size = new System.Drawing.Size(176, 20);
			this.textFilename.TabIndex = 11;
			this.textFilename.Text = "";
			// 
			// label6
			// 
			this.label6.Location = new System.Drawing.Point(8, 144);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(100, 16);
			this.label6.TabIndex = 10;
			this.label6.Text = "Filename";
			// 
			// Purchasing
			// 
			this.AcceptButton = this.buttonOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(378, 223);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.label6,
																		  this.textFilename,
																		  this.checkBoxView,
																		  this.label5,
																		  this.dateTimePicker2,
																		  this.textBoxSaveDirectory,
																		  this.buttonBrowse,
																		  this.label4,
																		  this.dateTimePicker1,
																		  this.label3,
																		  this.label2,
																		  this.buttonCancel,
																		  this.buttonOK,
																		  this.comboBoxVendor,
																		  this.label1});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "Purchasing";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Purchasing";
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// The picked path always gets a trailing backslash so file names can be appended directly;
		/// typed paths are normalized again in ProcessParts.
		/// </summary>
		private void buttonBrowse_Click(object sender, System.EventArgs e)
		{
			TormeVex.SelectDirectoryDialog oDialog = new TormeVex.SelectDirectoryDialog();
			oDialog.Description = "Choose Save Directory";

			DialogResult result = oDialog.ShowDialog();

			
			if(result == DialogResult.OK)
			{
				textBoxSaveDirectory.Text = oDialog.ReturnPath;
				if(!textBoxSaveDirectory.Text.EndsWith("\\"))
				{
					textBoxSaveDirectory.Text += "\\";
				}
			}
		}

		/// <summary>
		/// Only emptiness is checked, and the filename is tested first, so at most one message is
		/// shown per press.
		/// </summary>
		private bool VerifyInput()
		{
			bool bResult = true;

			if(textFilename.Text.Length == 0)
			{
				ZALDETIABox.Show("You must enter a valid filename to continue.", "Error", MessageBoxButtons.OK);
				bResult = false;
			}
			else if(textBoxSaveDirectory.Text.Length == 0)
			{
				ZALDETIABox.Show("You must enter a valid directory to continue.", "Error", MessageBoxButtons.OK);
				bResult = false;
			}

			return bResult;
		}

		/// <summary>
		/// Returns false only when the user declines to overwrite the RTF, which leaves the dialog
		/// open. Otherwise it returns true after the report is exported, even if some items were
		/// skipped for BOM errors.
		/// </summary>
		private bool ProcessParts()
		{
			StreamWriter oWriter = null;

			Stream prime;

			ZALDETIA.Controls.RenderControl.DrawDXF.RenderDXF DrawDXF;
			string dxf;

			string sSONumber;
			string sOrder;
			string sQuantity;
			string sName;

			string sFilePath;
			string sFilePath2;
			string sFileName;
			string sBOM;

			string sSaveDirectory = textBoxSaveDirectory.Text;
			if(!sSaveDirectory.EndsWith("\\"))
			{
				sSaveDirectory += "\\";
			}

			// The save directory is created if missing so that the DXF, temporary XML and RTF
			// writes below can succeed.
			DirectoryInfo oInfo = new DirectoryInfo(sSaveDirectory);
			if(!oInfo.Exists)
				oInfo.Create();

			#region Report building
			// Backslashes are removed so the name cannot point into a subfolder, e.g. "a\b"
			// becomes "ab", giving "C:\ab.rtf".
			sFileName = textFilename.Text.Replace("\\","");
			sFilePath2 = sSaveDirectory + sFileName + ".rtf";
			// Declining here returns before any DXF is written or any item is saved.
			if(File.Exists(sFilePath2))
			{
				DialogResult result = ZALDETIABox.Show("The file " + sFilePath2 + " already exists.  Overwrite?", "Confirm overwrite", MessageBoxButtons.YesNo);
				if(result == DialogResult.Yes)
				{
					File.Delete(sFilePath2);
				}
				else
				{
					return false;
				}
			}

			StringBuilder sb = new StringBuilder();
			XmlWriter oXmlWriter = System.Xml.XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
			oXmlWriter.WriteStartElement("WorkOrders");
			// Counts only items whose BOM matched, so report IDs run 1, 2, 3 with no gaps even
			// when items fail.
			int iSuccessCount = 0;
			#endregion

			// For each item in the collection do...
			for(int i = 0;i < m_oItems.Count;i++)
			{
				// Grab the line item and order information
				PurchaseItem oItem = m_oItems[i];
				TormeVex.Scheduling.WorkOrder oOrder = m_oDA.GetOriginalOrder(oItem.LineItemID.ToString());

				sOrder = oOrder.WorkOrderNumber;
				sQuantity = oOrder.Quantity.ToString();
				sName = oOrder.ShippingName;

				// The stream is opened outside the try; the finally closes it unless the success
				// path already closed it and set it to null.
				prime = m_oDA.GetPrimeStreamForWorkOrder(oItem.LineItemID, ZALDETIA.View.ViewImagePullFrom.Parts);
				try
				{

				// Grab the prime container for storing the primes
				DrawDXF = new ZALDETIA.Controls.RenderControl.DrawDXF.RenderDXF();
                DrawDXF.PrimeContainers = new PrimeConverter().ConvertStreamToPrimes(prime);

				// Get the glass layers
				m_oGlassLayers.Clear();

				for(int iPrimeContainerIndex = 0;iPrimeContainerIndex < DrawDXF.PrimeContainers.Count;iPrimeContainerIndex++)
				{
					PrimeContainer ptr = (PrimeContainer)DrawDXF.PrimeContainers[iPrimeContainerIndex];
					for(int j = 0;j < ptr.oLayers.Count;j++)
					{
						LayerContainer lc = (LayerContainer)ptr.oLayers[j];
						// A layer is kept when "Glass" appears anywhere in its name
						// (case-sensitive) or when its name is exactly "Internal Grille".
						if(lc.sLayerName.IndexOf("Glass") >= 0 || lc.sLayerName == "Internal Grille")
						{
							m_oGlassLayers.Add(new LayerTag(lc.sLayerName, true));
						}
					}
				}

				// Generate the DXF
				dxf = DrawDXF.DrawPrimesDXF(m_oGlassLayers);

				// Save the DXF file for later use
				sFilePath = sSaveDirectory + sOrder + ".dxf";
				// The DXF is named by work order number and silently replaced, unlike the RTF,
				// which asks first.
				if(File.Exists(sFilePath))
					File.Delete(sFilePath);

				oWriter = new StreamWriter(sFilePath, false);
				oWriter.Write(dxf);
				oWriter.Close();

				oWriter = null;
				prime.Close();prime = null;
				}
				finally
				{
					if(oWriter != null) oWriter.Close();
					if(prime != null) prime.Close();
				}

				// Get the BOM for this line item
				sBOM = m_oDA.GetBOMForLineItem(oItem.LineItemID.ToString());
				// With an empty BOM the item is left out of the XML and is not saved, although its
				// DXF has already been written.
				if(sBOM.Length == 0)
				{
					ZALDETIABox.Show("Error getting BOM for WO " + sOrder + ".  The rest of the order will continue to process", "Error", MessageBoxButtons.OK);
				}
				else
				{
					// Create the BOM document
					XmlDocument xdoc = new XmlDocument();
					xdoc.LoadXml(sBOM);
					XmlNode docNode = xdoc.DocumentElement;

					// Find the LineItem node
					if(docNode != null)
					{
						// Make sure we found the right one
						bool bFound = false;
						// The first attribute of the BOM's root element must equal the line item
						// ID; otherwise the item is reported and skipped.
						string sNodeID = docNode.Attributes.Item(0).Value;
						if(sNodeID == oItem.LineItemID.ToString())
						{
							bFound = true;

							iSuccessCount++;

							oXmlWriter.WriteStartElement("WorkOrder");
							oXmlWriter.WriteStartElement("ID");
							oXmlWriter.WriteString(iSuccessCount.ToString());
							oXmlWriter.WriteEndElement();

							oXmlWriter.WriteStartElement("SalesOrderNumber");
							oXmlWriter.WriteString(oOrder.SalesOrderNumber);
							oXmlWriter.WriteEndElement();

							oXmlWriter.WriteStartElement("WorkOrderNumber");
							oXmlWriter.WriteString(sOrder);
							oXmlWriter.WriteEndElement();

							// The PO number is the work order number, as the dialog's label
							// states.
							oXmlWriter.WriteStartElement("PONumber");
							oXmlWriter.WriteString(sOrder);
							oXmlWriter.WriteEndElement();

							oXmlWriter.WriteStartElement("Quantity");
							oXmlWriter.WriteString(sQuantity);
							oXmlWriter.WriteEndElement();

							oXmlWriter.WriteStartElement("Customer");
							oXmlWriter.WriteString(sName);
							oXmlWriter.WriteEndElement();

							// Generate the purchasing information
							GeneratePurchasingInformation(docNode, oItem, oXmlWriter);

							oXmlWriter.WriteEndElement();

							// Update the database
							oItem.Status = OrderItemStatus.Submitted;
							oItem.OrderDate = dateTimePicker1.Value;
							oItem.EstReceiveDate = dateTimePicker2.Value;

							oItem.PONumber = sOrder;
							oItem.VendorName = comboBoxVendor.Text;

							m_oDA.SaveLineItemPart(oItem);
						}

						if(!bFound)
						{
							ZALDETIABox.Show("Error finding the BOM for LineItemID " + oItem.LineItemID.ToString() + ".  The remaining orders will still be processed.", "Error", MessageBoxButtons.OK);
						}
					}
				}
			}

			// Closes the WorkOrders root; Flush and Close must come before sb.ToString so that all
			// output reaches the builder.
			oXmlWriter.WriteEndElement();
			oXmlWriter.Flush();
			oXmlWriter.Close();

			string allReport = sb.ToString();

			// A GUID file name keeps the temporary XML from colliding with existing files in the
			// save directory.
			string sNewFile = sSaveDirectory + Guid.NewGuid() + ".xml";
			StreamWriter newFileWriter = new StreamWriter(sNewFile);
			newFileWriter.Write(allReport);
			newFileWriter.Close();

			try
			{

            // Generate the report
            PurchaseReportGrouped orgReport = new PurchaseReportGrouped();
            // The report reads its rows from the temporary XML file, so that file must exist until
            // Run and the export finish.
            orgReport.ds.FileURL = sNewFile;
            orgReport.Run();

			DataDynamics.ActiveReports.Export.Rtf.RtfExport oRTF = new DataDynamics.ActiveReports.Export.Rtf.RtfExport();

			oRTF.Export(orgReport.Document, sFilePath2);
				
			if(checkBoxView.Checked)
			{
				ReportViewer rv = new ReportViewer();
				rv.ViewReport(orgReport);
				rv.ShowDialog(this);
			}
			}
			finally
			{
			// The temporary XML is removed after the report has been run, exported and
			// viewed, or when any of those steps fails.
			if(File.Exists(sNewFile))
			{
				File.Delete(sNewFile);
			}
			}

			return true;
		}

		/// <summary>
		/// Windows are numbered by their position among the Windows node's children, starting at 1.
		/// The lite counter restarts at 1 for each window and is shared by reference across all of
		/// that window's BOMs. For example, two glass spaces in the third window become "Window #3
		/// Lite #1" and "Window #3 Lite #2".
		/// </summary>
		private void GeneratePurchasingInformation(XmlNode LineItemNode, PurchaseItem Item, XmlWriter Writer)
		{
			XmlNode oCommonBOMS = LineItemNode.SelectSingleNode("CommonBOMS");
			XmlNode oWindow;
			XmlNode oBOMS;
			int iWindowCount = 0;

			oWindow = LineItemNode.SelectSingleNode("Windows");
			foreach(XmlNode windowNode in oWindow.ChildNodes)
			{
				iWindowCount++;

				// Iterate through all the boms and call the recursive method
				int iLiteCount = 1;
				oBOMS = windowNode.SelectSingleNode("BOMS");
				foreach(XmlNode bomNode in oBOMS.ChildNodes)
				{
					MultilevelBom bom = new MultilevelBom();
					// Each BOM child's inner XML is deserialized into a MultilevelBom before the
					// tree is walked.
					bom.LoadSerialization(bomNode.InnerXml);
					GeneratePurchasingInformation(bom, Writer, iWindowCount, ref iLiteCount);
				}	
			}
		}

		/// <summary>
		/// Walks the BOM tree depth-first, writing a Lite element for a glass-space node before
		/// visiting its children; nodes of other types write nothing themselves but are still
		/// descended into.
		/// </summary>
		private void GeneratePurchasingInformation(MultilevelBom oBom, XmlWriter Writer, int WindowNumber, ref int LiteNumber)
		{
			#region Determine if grid
			bool bGrids;
			// The vendor choice selects which grille dimension is kept: on a match
			// GrilleDimensionW is dropped, otherwise GrilleDimensionH is dropped; all other
			// instruction types are always written.
			if(comboBoxVendor.Text == "Cardinal")
				bGrids = true;
			else
				bGrids = false;
			#endregion

			#region Determine if lite
			if(oBom.BomAssemblyType == BomAssemblyTypes.GlassSpace)
			{
				Writer.WriteStartElement("Lite");
				Writer.WriteStartElement("ID");
				Writer.WriteString("Window #" + WindowNumber.ToString() + " Lite #" + LiteNumber.ToString());
				Writer.WriteEndElement();

				int instructionCounter = 0;

				for(int i = 0;i < oBom.Instructions.Count;i++)
				{
					MultilevelBomInstruction oInstruction = oBom.Instructions[i];
					bool bValid = true;

					if(oInstruction.InstructionType == InstructionTypes.GrilleDimensionH && !bGrids)
						bValid = false;

					if(oInstruction.InstructionType == InstructionTypes.GrilleDimensionW)
					{
						if(bGrids)
							bValid = false;
					}
					
					if(bValid)
					{
						string sValue = oInstruction.Value;
						try
						{
							// 0.015625 is 1/64, passed with RoundDirection.Down. A value that does
							// not parse, e.g. "Clear", throws; the empty catch keeps the raw text
							// in sValue.
							float val = float.Parse(oInstruction.Value);
							sValue = GeneralMath.ConvertDecimalToFraction(val, .015625F, GeneralMath.RoundDirection.Down);
						}
						catch
						{
						}

						// Element names are Instruction0, Instruction1 and so on, counting only
						// written instructions, so skipped grille lines leave no gaps.
						Writer.WriteStartElement("Instruction" + instructionCounter.ToString());
						Writer.WriteString(oInstruction.Name + " - " + sValue);
						Writer.WriteEndElement();
						instructionCounter++;
					}
				}

				// The counter advances only on glass-space nodes and is passed by reference, so
				// numbering continues across sibling subtrees.
				LiteNumber++;
				Writer.WriteEndElement();
			}
			#endregion

			// Iterate through all the boms and call the recursive method
			for(int i = 0;i < oBom.Count;i++)
			{
				MultilevelBom bomChild = oBom[i];
				GeneratePurchasingInformation(bomChild, Writer, WindowNumber, ref LiteNumber);
			}
		}

		private void buttonOK_Click(object sender, System.EventArgs e)
		{
			// Each path out of this handler resets the cursor, including an exception in
			// ProcessParts.
			this.Cursor = Cursors.WaitCursor;
			try
			{
			if(!VerifyInput())
			{
				this.Cursor = Cursors.Default;
				return;
			}
			if(ProcessParts())
			{
				DialogResult = DialogResult.OK;
				Close();
			}
			}
			finally
			{
			this.Cursor = Cursors.Default;
			}
		}

		/// <summary>
		/// Closes with Cancel and writes no files.
		/// </summary>
		private void buttonCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
			Close();
		}
	}
}
