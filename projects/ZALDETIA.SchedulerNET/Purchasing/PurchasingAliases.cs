// The purchase order screens (the editor, PurchasingClassLibrary, frmPurchasedPart, FormEditPurchaseOrder)
// import both TormeVex.Purchasing and ZALDETIA.InventoryManager, whose PurchaseOrder (the inventory screen's
// summary of one) is another class; they mean the purchasing model's.
global using PurchaseOrder = TormeVex.Purchasing.PurchaseOrder;
// Their lot and lot list, likewise, is the purchasing model's, not the inventory PurchaseLot and PurchaseLotList.
global using PurchaseLotList = TormeVex.Purchasing.PurchaseLotList;
global using PurchaseLot = TormeVex.Purchasing.PurchaseLot;
// The variance dialog names the purchase order's part records without importing the model's namespace.
global using PurchasedPart = TormeVex.Purchasing.PurchasedPart;
