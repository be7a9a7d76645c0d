/*
 * Saves and loads a ValdezoChart's properties to and from a file through SerializeUtils, and can
 * first let the user choose which styles to leave out in a selection dialog. Each public operation
 * rereads the "filter-nexttime-show" flag from the web-mode chart configuration, shows the dialog
 * only when that flag is true, and afterwards writes the flag back only if the dialog changed it.
 * When the dialog is skipped, IgnoreNode is cleared so the whole chart is written or read. When
 * the dialog is cancelled, nothing is saved or loaded.
 */
using System;
using Valdezo.Utils.Serialization;
using Valdezo.Utils;
using Valdezo.Glib.Design.Configuration;

namespace Valdezo.Glib.Design.Configuration
{
    public class ChartManager
    {
        SerializeUtils sUtil;

        StyleSelectionlDialog selectorDialog;

        ConfigurationManager configManager;

        public ChartManager() {
            sUtil = new SerializeUtils();
            selectorDialog = new StyleSelectionlDialog();
            configManager = new ConfigurationManager();
            // bool.Parse requires the stored value to read "True" or "False" in any letter case.
            selectorDialog.NextTimeShow = bool.Parse(configManager.GetChartConfiguration(true, "filter-nexttime-show"));
         }

        public void SaveChartProperties(string filename, ValdezoChart mChart) {
            // A null or empty file name returns before any configuration read or dialog.
            if (filename == null || filename.Equals(string.Empty)) return;
            bool NextTimeShow = InitFilterSetting();
            if (NextTimeShow) {
                selectorDialog.SetSelectableItem(sUtil.GetXmlStyles(mChart));
                if (selectorDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
                    // The styles the user left unchecked reach the serializer through IgnoreNode.
                    mChart.IgnoreNode = selectorDialog.UnSelectedItem;
                    sUtil.Save(filename, mChart);
                }
            }
            else {
                mChart.IgnoreNode = null;
                sUtil.Save(filename, mChart);
            }
            // This runs even after a cancelled dialog, so a changed "show next time" choice is
            // still stored.
            CheckFilterSetting(NextTimeShow);
        }

        public void LoadChartProperties(string filename, ValdezoChart mChart) {

            if (filename == null || filename.Equals(string.Empty)) return;

            bool NextTimeShow = InitFilterSetting();

            if (NextTimeShow) {
                // Unlike saving, the styles offered here come from the file being loaded as well
                // as the chart.
                selectorDialog.SetSelectableItem(sUtil.GetXmlStyles(filename, mChart));
                if (selectorDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK) {
                    mChart.IgnoreNode = selectorDialog.UnSelectedItem;
                    sUtil.Load(filename, mChart);
                }
            }
            else {
                mChart.IgnoreNode = null;
                sUtil.Load(filename, mChart);
            }

            CheckFilterSetting(NextTimeShow);
        }

        public void ShowStyleFilter() {
            bool NextTimeShow = InitFilterSetting();
            // The dialog result is ignored; only a change to the NextTimeShow flag has any effect.
            selectorDialog.ShowDialog();
            CheckFilterSetting(NextTimeShow);
        }

        /// <summary>
        /// Read the configuration the NextTimeShow
        /// </summary>
        private bool InitFilterSetting() {
            // The flag is read again on every call, so a value written by another instance is
            // picked up.
            selectorDialog.NextTimeShow = bool.Parse(configManager.GetChartConfiguration(true, "filter-nexttime-show"));
            return selectorDialog.NextTimeShow;
        }

        /// <summary>
        /// Save or not the change of the NextTimeShow according to the selectorDialog's value
        /// </summary>
        private void CheckFilterSetting(bool NextTimeShow) {
            // The configuration file is rewritten only when the dialog's flag differs from the
            // value read at the start, and only under the design-time section.
            if( selectorDialog.NextTimeShow != NextTimeShow )
                configManager.SetChartConfiguration(true, ConfigutionMode.DesignTime, "filter-nexttime-show", selectorDialog.NextTimeShow);
        }


        internal void SynchronizeChartToXml()
        {
            
        }

    }


}
