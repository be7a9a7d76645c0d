/*
 * Tests the view setup form against a data stub. The ScreenData part records each view passed to
 * SaveView. It also answers the "SaveView" procedure in Scalar by keeping the definition and
 * returning an ID, and it answers the user-assignment procedures without reaching the base.
 * SavedViewReadBack feeds the last definition back through GetView. Each test answers the
 * field-list procedures, opens FormSetupView over m_oData and clicks OK, then checks the saved
 * views, the round-tripped choices, the assigned ID or the refusal message.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.SchedulerNET.ToUser;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The view setup's calls.</summary>
    public partial class ScreenData
    {
        /// <summary>
        /// Tests call Single() on this list, so a second save in one test makes the assertion fail.
        /// </summary>
        public List<IView> SavedViews = new List<IView>();

        /// <summary>The definitions SaveView stored; a new view (@ViewID 0) is given ID 41.</summary>
        public List<string> SavedDefinitions = new List<string>();

        public override bool SaveView(IView View, ItemsToUserList Users)
        {
            // The view is recorded before the base save runs, so it is in the list even if that
            // save throws.
            SavedViews.Add(View);
            return base.SaveView(View, Users);
        }

        protected override object Scalar(string procedure, params object[] parameters)
        {
            if (procedure != "SaveView")
                return base.Scalar(procedure, parameters);
            // Position 13 of the procedure's arguments holds the definition text that is later
            // read back.
            SavedDefinitions.Add((string)parameters[13]);
            // Position 1 holds the view ID; any non-zero ID comes back unchanged, so the opened
            // view 9 is returned as 9.
            return (int)parameters[1] == 0 ? 41 : parameters[1];
        }

        protected override int Execute(string procedure, params object[] parameters)
        {
            // Both user-assignment procedures are answered with 0 and never reach the base stub.
            return procedure == "DeleteItemsToUsers" || procedure == "SaveItemToUser" ? 0 : base.Execute(procedure, parameters);
        }

        /// <summary>The view read back as GetView reads it, from the definition saved last.</summary>
        public IView SavedViewReadBack()
        {
            // This replaces any earlier GetView answer with a one-column table; Last() throws if
            // nothing was saved, so call this only after a save.
            Procedures["GetView"] = Table("Definition");
            Procedures["GetView"].Rows.Add(SavedDefinitions.Last());
            return GetView("41");
        }
    }

    /// <summary>The view setup (FormSetupView).</summary>
    public partial class ScreenTests
    {
        /// <summary>
        /// The view has ID 9, so saving it takes Scalar's non-zero branch.
        /// </summary>
        private FormSetupView OpenSetupView(params ViewField[] fields)
        {
            AnswerFieldLists();
            BaseView view = new BaseView { ID = 9, Name = "Late orders", DataType = ViewDataType.View };
            view.Fields.AddRange(fields);
            FormSetupView setup = new FormSetupView(view, m_oData, null, false, ViewTypes.WorkOrder);
            // Show creates the controls, which lets Find reach them.
            setup.Show();
            return setup;
        }

        private void AnswerFieldLists()
        {
            // Each field list the form may request is answered with an empty table; this must run
            // before the form is constructed.
            foreach (string procedure in new[] { "GetAllUsersByItemID", "GetWorkOrderImageFields", "GetSchedulerViewFields", "GetAssemblyInstructionViewFields",
                "GetPartInstructionViewFields", "LoadPurchasedPartViewFields", "GetCustomQuoteHeaderViewFields", "GetCustomLineItemExtraDataViewFields" })
                m_oData.Procedures[procedure] = ScreenData.Table();
        }

        [Fact]
        public void TheViewSetupSavesTheViewWithItsGroupedFieldsFirstInTheirSortOrder()
        {
            ViewField number = new ViewField { Name = "Work Order", DBTable = ViewFieldDBTable.WorkOrders, FieldType = ViewFieldType.WorkOrder };
            ViewField client = new ViewField { Name = "Client", DBTable = ViewFieldDBTable.Clients, FieldType = ViewFieldType.WorkOrder, IsGroup = true, DefaultSortIndex = 1, DefaultSortOrder = SortOrder.Ascending };
            ViewField route = new ViewField { Name = "Route", DBTable = ViewFieldDBTable.Shipments, FieldType = ViewFieldType.WorkOrder, IsGroup = true, DefaultSortIndex = 0, DefaultSortOrder = SortOrder.Ascending };
            using (FormSetupView setup = OpenSetupView(number, client, route))
                Find<Button>(setup, "buttonOK").PerformClick();

            IView saved = m_oData.SavedViews.Single();
            // Route has DefaultSortIndex 0 and Client has 1, so the grouped fields come first in
            // that order, followed by the ungrouped Work Order.
            Assert.Equal(new[] { "Route", "Client", "Work Order" }, saved.Fields.Select(f => f.Name));
            // Field indexes are renumbered to follow the new order.
            Assert.Equal(new[] { 0, 1, 2 }, saved.Fields.Select(f => f.FieldIndexInView));
            Assert.Equal(WorkOrderViewFilterType.OuterJoin, saved.FilterType);
        }

        [Fact]
        public void AViewSavedInTheSetupIsReadBackWithItsOptimizationAndIndexedViewChoices()
        {
            using (FormSetupView setup = OpenSetupView(new ViewField { Name = "Work Order", DBTable = ViewFieldDBTable.WorkOrders, FieldType = ViewFieldType.WorkOrder }))
            {
                // The enum value is used as the combo index.
                Find<ComboBox>(setup, "ComboBoxOptimizationMethod").SelectedIndex = (int)ViewOptimizationMethod.SmallResultSet;
                Find<CheckBox>(setup, "chkUseIndexedView").Checked = false;
                Find<Button>(setup, "buttonOK").PerformClick();
            }

            // The second form is built from the definition that was read back, so its controls
            // show what survived saving.
            using (FormSetupView setup = new FormSetupView(m_oData.SavedViewReadBack(), m_oData, null, false, ViewTypes.WorkOrder))
            {
                setup.Show();
                Assert.Equal((int)ViewOptimizationMethod.SmallResultSet, Find<ComboBox>(setup, "ComboBoxOptimizationMethod").SelectedIndex);
                Assert.False(Find<CheckBox>(setup, "chkUseIndexedView").Checked);
            }
        }

        [Fact]
        public void ANewViewSavedInTheSetupIsReadBackUnderTheIDItWasGiven()
        {
            AnswerFieldLists();
            // A null view opens the form for a new view, which is saved with ID 0.
            using (FormSetupView setup = new FormSetupView(null, m_oData, null, false, ViewTypes.WorkOrder))
            {
                setup.Show();
                Find<TextBox>(setup, "textBoxName").Text = "Rush orders";
                Find<Button>(setup, "buttonOK").PerformClick();
            }

            // 41 is the ID that Scalar gives to a view saved with ID 0.
            Assert.Equal(41, m_oData.SavedViewReadBack().ID);
        }

        [Fact]
        public void TheViewSetupRefusesToSaveAViewThatIsNotADataViewWithAnImageField()
        {
            string said;
            using (FormSetupView setup = OpenSetupView(new ViewField { Name = "Elevation", DBTable = ViewFieldDBTable.LineItemsImage, FieldType = ViewFieldType.Image }))
                said = MessageBoxCloser.Run(() => Find<Button>(setup, "buttonOK").PerformClick());

            Assert.Equal("Image fields are only allowed on data views", said);
            // Refusing the save means SaveView was never reached.
            Assert.Empty(m_oData.SavedViews);
        }
    }
}
