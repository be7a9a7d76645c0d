/*
 * Design-time designer for ValdezoChart. It offers a "Design Wizard" verb, plus a "BuyNow" verb
 * when the Windows configuration's showBuyNow value is "True". The wizard verb loads a wizard
 * assembly from the Wizards folder under the Windows install directory, or from a file the user
 * picks when that directory is blank. It then creates the wizard form by reflection and hands it
 * the chart serialized as an XmlDocument. On OK it applies the returned document back to the chart
 * and reports the change to the host. Initialize must run first so the target chart is set. Every
 * toolbox item is accepted.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Design;
using System.Web;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms.Design;
using System.Drawing.Design;
using System.Collections;
using System.Windows.Forms;
using Valdezo.Utils.Serialization;
using Valdezo.Utils.Debug;
using System.Reflection;
using Microsoft.Win32;
using Valdezo.Glib.Design.Configuration;
using System.Xml;

namespace Valdezo.Glib.Design.Designers
{
    public class ChartDesigner : ControlDesigner, IToolboxUser
    {
        private ValdezoChart target;
        private ConfigurationManager cm;
        /// <summary>
        /// Empty when no install directory is registered, which makes the wizard verb ask the user
        /// for the assembly file.
        /// </summary>
        private string wizardFolder ;
        private Assembly testAssembly;

        public ChartDesigner() {
            StringBuilder sb = new StringBuilder();

            sb.Append(ConfigurationManager.WinInstallDirectory);
            // "Wizards\" is appended directly, so the directory must end with a separator; for
            // example, C:\App\ gives C:\App\Wizards\.
            if (sb.ToString().Trim().Length > 0) sb.Append("Wizards\\");

            wizardFolder = sb.ToString();
        }
        public override DesignerVerbCollection Verbs {
            get {
                int count = 1;
                // The verbs are rebuilt on each read, and the match is exact and case-sensitive;
                // an empty value from a missing file leaves only the wizard verb.
                if (this.ConfigManager.GetChartConfiguration(false, "showBuyNow").Equals("True")) count = 2;
                DesignerVerb[] verbs = new DesignerVerb[count];
                verbs[0] = new DesignerVerb("Design Wizard", new EventHandler(OnDesignWizard));
                if (count > 1) verbs[1] = new DesignerVerb("BuyNow", new EventHandler(OnBuyNow));
                return new DesignerVerbCollection(verbs);
            }
        }

        /// <summary>
        /// Created lazily on first use and then reused.
        /// </summary>
        private ConfigurationManager ConfigManager {

            get {
                if (cm == null) cm = new ConfigurationManager();
                return cm;
            }
        }

        #region IToolboxUser Members
        // the filter that will be used
        bool IToolboxUser.GetToolSupported(ToolboxItem item) { return true; }

        // what to do when a tool is picked
        void IToolboxUser.ToolPicked(ToolboxItem item) {
        }
        
        #endregion
        
        private void OnBuyNow(object sender, EventArgs e) {
            // Opens the purchase page with whatever handler the system has registered for web
            // addresses.
            System.Diagnostics.Process.Start("http://www.chartvendor.example/products/purchase");
        }

        public override void Initialize(IComponent component) {
            base.Initialize(component);
            // The as-cast leaves target null when the component is not a ValdezoChart.
            target = component as ValdezoChart;
        }

        // this is the event handler when the Design Wizard verb is selected...
        private void OnDesignWizard(Object sender, EventArgs e) {
            MDebug.Log(" (ValdezoChartDesigner) OnDesignWizard");
            string path = wizardFolder + "Valdezo.WizardWinForm.dll";
            Form f = null;
            try {


                // The finally block clears testAssembly, so this branch runs on every invocation
                // of the verb.
                if (testAssembly == null) {
                    try {
                        if (wizardFolder.Trim().Length == 0) {
                            OpenFileDialog dlg = new OpenFileDialog();
                            dlg.FileName = "Valdezo.WizardWinForm.dll";
                            if (dlg.ShowDialog() == DialogResult.OK) testAssembly = Assembly.LoadFrom(dlg.FileName);
                            dlg.Dispose();
                        }
                        else testAssembly = Assembly.LoadFrom(path);
                    } catch (Exception exp) {
                        System.Diagnostics.Debug.Fail(exp.Message);
                        MessageBox.Show(" Load wizard assembly " + path + " not successed." + exp.Message);
                        // Returning here still runs the outer finally block.
                        return;
                    }
                }

                // The wizard assembly must contain this exact type name, and the instance must
                // derive from Form.
                f = (Form)testAssembly.CreateInstance("Valdezo.Wizard.ValdezoWizard");
                Type type = f.GetType();
                // The wizard is reached by reflection; it needs a public
                // SetValdezoChart(XmlDocument) and a type named Valdezo.Wizard.ValdezoWizard.
                MethodInfo methodInfo = type.GetMethod("SetValdezoChart", new Type[] { typeof(XmlDocument) });
                SerializeUtils sUtils = new SerializeUtils();
                // The wizard receives the chart's current state as an XmlDocument.
                methodInfo.Invoke(f, new object[] { sUtils.GetDocument(target) });
                sUtils.Dispose();

                if (f.ShowDialog() == DialogResult.OK) {
                    // Apply the changes..

                    PropertyInfo propertyInfo = type.GetProperty("ChartStyleDocument");
                    // The result property is optional; without a readable ChartStyleDocument,
                    // pressing OK changes nothing.
                    if (propertyInfo != null && propertyInfo.CanRead) {
                        IComponentChangeService cs = (IComponentChangeService)GetService(typeof(IComponentChangeService));
                        SerializeUtils sutil = new SerializeUtils();
                        sutil.SetDocument((XmlDocument)propertyInfo.GetValue(f, null), target);
                        // Reporting the change lets the design host treat the chart as modified,
                        // so the new property values are persisted.
                        cs.OnComponentChanged(Component, null, target, target);
                        sutil.Dispose();
                    }

                }
            } catch (Exception exp) {
                MessageBox.Show(" Load wizard assembly " + path + " not successed." + exp.Message + exp.StackTrace.ToString());
            } finally {
                // The form is disposed and the assembly reference dropped on every path, whether
                // the wizard succeeded, failed or returned early.
                testAssembly = null;
                if (f != null) f.Dispose();
                f = null;
                GC.Collect();
            }
        }

        private void OnDataBindingWizard(Object sender, EventArgs e) {
        }

        private void OnExportImageWizard(Object sender, EventArgs e) {
        }

        private void OnSaveChartConfiguration(Object sender, EventArgs e) {

        }

        private void OnLoadChartConfiguration(Object sender, EventArgs e) {

        }

        protected override void PreFilterProperties(IDictionary properties) {
            // The base filter runs first; the loop below only inspects entries and leaves the
            // dictionary unchanged.
            base.PreFilterProperties(properties);
            
            foreach (DictionaryEntry entry in properties) {
                if (entry.Key.ToString().Equals("SomeDullString"))
                    System.Windows.Forms.MessageBox.Show("SomeDullString Found with Value : " + entry.Value);
            }

        }

        protected override void PostFilterProperties(IDictionary properties) {
            base.PostFilterProperties(properties);
        }

    }
}
