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
        public List<IView> SavedViews = new List<IView>();

        public override bool SaveView(IView View, ItemsToUserList Users)
        {
            SavedViews.Add(View);
            return true;
        }
    }

    /// <summary>The view setup (082's FormSetupView).</summary>
    public partial class ScreenTests
    {
        private FormSetupView OpenSetupView(params ViewField[] fields)
        {
            foreach (string procedure in new[] { "GetAllUsersByItemID", "GetWorkOrderImageFields", "GetSchedulerViewFields", "GetAssemblyInstructionViewFields",
                "GetPartInstructionViewFields", "LoadPurchasedPartViewFields", "GetCustomQuoteHeaderViewFields", "GetCustomLineItemExtraDataViewFields" })
                m_oData.Procedures[procedure] = ScreenData.Table();
            BaseView view = new BaseView { ID = 9, Name = "Late orders", DataType = ViewDataType.View };
            view.Fields.AddRange(fields);
            FormSetupView setup = new FormSetupView(view, m_oData, null, false, ViewTypes.WorkOrder);
            setup.Show();
            return setup;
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
            Assert.Equal(new[] { "Route", "Client", "Work Order" }, saved.Fields.Select(f => f.Name));
            Assert.Equal(new[] { 0, 1, 2 }, saved.Fields.Select(f => f.FieldIndexInView));
            Assert.Equal(WorkOrderViewFilterType.OuterJoin, saved.FilterType);
        }

        [Fact]
        public void TheViewSetupRefusesToSaveAViewThatIsNotADataViewWithAnImageField()
        {
            string said;
            using (FormSetupView setup = OpenSetupView(new ViewField { Name = "Elevation", DBTable = ViewFieldDBTable.LineItemsImage, FieldType = ViewFieldType.Image }))
                said = MessageBoxCloser.Run(() => Find<Button>(setup, "buttonOK").PerformClick());

            Assert.Equal("Image fields are only allowed on data views", said);
            Assert.Empty(m_oData.SavedViews);
        }
    }
}
