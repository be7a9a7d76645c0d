namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
   partial class BOMTargetControl
   {
      /// <summary> 
      /// Required designer variable.
      /// </summary>
      private System.ComponentModel.IContainer components = null;

      /// <summary> 
      /// Clean up any resources being used.
      /// </summary>
      /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      #region Component Designer generated code

      /// <summary> 
      /// Required method for Designer support - do not modify 
      /// the contents of this method with the code editor.
      /// </summary>
      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BOMTargetControl));
         this.pnlBaseUnit = new System.Windows.Forms.Panel();
         this.cbxBaseUnits = new System.Windows.Forms.ComboBox();
         this.label1 = new System.Windows.Forms.Label();
         this.pnlAssembly = new System.Windows.Forms.Panel();
         this.cbxAssembly = new System.Windows.Forms.ComboBox();
         this.label2 = new System.Windows.Forms.Label();
         this.pnlPart = new System.Windows.Forms.Panel();
         this.cbxPart = new System.Windows.Forms.ComboBox();
         this.label3 = new System.Windows.Forms.Label();
         this.pnlAssemblyInstruction = new System.Windows.Forms.Panel();
         this.cbxAssemblyInstruction = new System.Windows.Forms.ComboBox();
         this.label4 = new System.Windows.Forms.Label();
         this.pnlPartInstruction = new System.Windows.Forms.Panel();
         this.cbxPartInstruction = new System.Windows.Forms.ComboBox();
         this.label5 = new System.Windows.Forms.Label();
         this.pnlRoutingCodes = new System.Windows.Forms.Panel();
         this.cbxRoutingCodes = new System.Windows.Forms.ComboBox();
         this.label6 = new System.Windows.Forms.Label();
         this.pnlBaseUnit.SuspendLayout();
         this.pnlAssembly.SuspendLayout();
         this.pnlPart.SuspendLayout();
         this.pnlAssemblyInstruction.SuspendLayout();
         this.pnlPartInstruction.SuspendLayout();
         this.pnlRoutingCodes.SuspendLayout();
         this.SuspendLayout();
         // 
         // pnlBaseUnit
         // 
         resources.ApplyResources(this.pnlBaseUnit, "pnlBaseUnit");
         this.pnlBaseUnit.Controls.Add(this.cbxBaseUnits);
         this.pnlBaseUnit.Controls.Add(this.label1);
         this.pnlBaseUnit.Name = "pnlBaseUnit";
         // 
         // cbxBaseUnits
         // 
         this.cbxBaseUnits.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
         this.cbxBaseUnits.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
         resources.ApplyResources(this.cbxBaseUnits, "cbxBaseUnits");
         this.cbxBaseUnits.FormattingEnabled = true;
         this.cbxBaseUnits.Name = "cbxBaseUnits";
         // 
         // label1
         // 
         resources.ApplyResources(this.label1, "label1");
         this.label1.Name = "label1";
         // 
         // pnlAssembly
         // 
         resources.ApplyResources(this.pnlAssembly, "pnlAssembly");
         this.pnlAssembly.Controls.Add(this.cbxAssembly);
         this.pnlAssembly.Controls.Add(this.label2);
         this.pnlAssembly.Name = "pnlAssembly";
         // 
         // cbxAssembly
         // 
         this.cbxAssembly.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
         this.cbxAssembly.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
         resources.ApplyResources(this.cbxAssembly, "cbxAssembly");
         this.cbxAssembly.FormattingEnabled = true;
         this.cbxAssembly.Name = "cbxAssembly";
         // 
         // label2
         // 
         resources.ApplyResources(this.label2, "label2");
         this.label2.Name = "label2";
         // 
         // pnlPart
         // 
         resources.ApplyResources(this.pnlPart, "pnlPart");
         this.pnlPart.Controls.Add(this.cbxPart);
         this.pnlPart.Controls.Add(this.label3);
         this.pnlPart.Name = "pnlPart";
         // 
         // cbxPart
         // 
         this.cbxPart.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
         this.cbxPart.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
         resources.ApplyResources(this.cbxPart, "cbxPart");
         this.cbxPart.FormattingEnabled = true;
         this.cbxPart.Name = "cbxPart";
         // 
         // label3
         // 
         resources.ApplyResources(this.label3, "label3");
         this.label3.Name = "label3";
         // 
         // pnlAssemblyInstruction
         // 
         resources.ApplyResources(this.pnlAssemblyInstruction, "pnlAssemblyInstruction");
         this.pnlAssemblyInstruction.Controls.Add(this.cbxAssemblyInstruction);
         this.pnlAssemblyInstruction.Controls.Add(this.label4);
         this.pnlAssemblyInstruction.Name = "pnlAssemblyInstruction";
         // 
         // cbxAssemblyInstruction
         // 
         this.cbxAssemblyInstruction.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
         this.cbxAssemblyInstruction.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
         resources.ApplyResources(this.cbxAssemblyInstruction, "cbxAssemblyInstruction");
         this.cbxAssemblyInstruction.FormattingEnabled = true;
         this.cbxAssemblyInstruction.Name = "cbxAssemblyInstruction";
         // 
         // label4
         // 
         resources.ApplyResources(this.label4, "label4");
         this.label4.Name = "label4";
         // 
         // pnlPartInstruction
         // 
         resources.ApplyResources(this.pnlPartInstruction, "pnlPartInstruction");
         this.pnlPartInstruction.Controls.Add(this.cbxPartInstruction);
         this.pnlPartInstruction.Controls.Add(this.label5);
         this.pnlPartInstruction.Name = "pnlPartInstruction";
         // 
         // cbxPartInstruction
         // 
         this.cbxPartInstruction.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
         this.cbxPartInstruction.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
         resources.ApplyResources(this.cbxPartInstruction, "cbxPartInstruction");
         this.cbxPartInstruction.FormattingEnabled = true;
         this.cbxPartInstruction.Name = "cbxPartInstruction";
         // 
         // label5
         // 
         resources.ApplyResources(this.label5, "label5");
         this.label5.Name = "label5";
         // 
         // pnlRoutingCodes
         // 
         resources.ApplyResources(this.pnlRoutingCodes, "pnlRoutingCodes");
         this.pnlRoutingCodes.Controls.Add(this.cbxRoutingCodes);
         this.pnlRoutingCodes.Controls.Add(this.label6);
         this.pnlRoutingCodes.Name = "pnlRoutingCodes";
         // 
         // cbxRoutingCodes
         // 
         this.cbxRoutingCodes.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
         this.cbxRoutingCodes.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
         resources.ApplyResources(this.cbxRoutingCodes, "cbxRoutingCodes");
         this.cbxRoutingCodes.FormattingEnabled = true;
         this.cbxRoutingCodes.Name = "cbxRoutingCodes";
         // 
         // label6
         // 
         resources.ApplyResources(this.label6, "label6");
         this.label6.Name = "label6";
         // 
         // BOMTargetControl
         // 
         resources.ApplyResources(this, "$this");
         this.Controls.Add(this.pnlBaseUnit);
         this.Controls.Add(this.pnlAssembly);
         this.Controls.Add(this.pnlAssemblyInstruction);
         this.Controls.Add(this.pnlRoutingCodes);
         this.Controls.Add(this.pnlPart);
         this.Controls.Add(this.pnlPartInstruction);
         this.Name = "BOMTargetControl";
         this.pnlBaseUnit.ResumeLayout(false);
         this.pnlAssembly.ResumeLayout(false);
         this.pnlPart.ResumeLayout(false);
         this.pnlAssemblyInstruction.ResumeLayout(false);
         this.pnlPartInstruction.ResumeLayout(false);
         this.pnlRoutingCodes.ResumeLayout(false);
         this.ResumeLayout(false);
         this.PerformLayout();

      }

      #endregion

      private System.Windows.Forms.Panel pnlBaseUnit;
      private System.Windows.Forms.Label label1;
      private System.Windows.Forms.Panel pnlAssembly;
      private System.Windows.Forms.ComboBox cbxAssembly;
      private System.Windows.Forms.Label label2;
      private System.Windows.Forms.Panel pnlPart;
      private System.Windows.Forms.ComboBox cbxPart;
      private System.Windows.Forms.Label label3;
      private System.Windows.Forms.Panel pnlAssemblyInstruction;
      private System.Windows.Forms.ComboBox cbxAssemblyInstruction;
      private System.Windows.Forms.Label label4;
      private System.Windows.Forms.Panel pnlPartInstruction;
      private System.Windows.Forms.ComboBox cbxPartInstruction;
      private System.Windows.Forms.Label label5;
      private System.Windows.Forms.ComboBox cbxBaseUnits;
      private System.Windows.Forms.Panel pnlRoutingCodes;
      private System.Windows.Forms.ComboBox cbxRoutingCodes;
      private System.Windows.Forms.Label label6;
   }
}
