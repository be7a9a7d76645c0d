using System.Collections;
using System.Collections.Generic;
using System.Reflection;
using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
using ZALDETIA.EDMLCore.Elements.Model;
using ZALDETIA.EDMLCore.Elements.Scene;
using ZALDETIA.EDMLCore.Elements.Value;

namespace ZALDETIA.EDMLCore
{
    /// <summary>
    /// Carries a renamed ID to the elements that name it: a connection point's to the scene's
    /// model connections, a child model's to the property bindings of its complex model.
    /// </summary>
    public static class ElementsValidationHelper
    {
        /// <summary>
        /// The complex models of the scene that connect to the model's point of the old ID are
        /// pointed at the model's point of the new ID.
        /// </summary>
        public static void UpdateConnectionPointID(AScene ParentScene, AModel SourceModel, string OldID, string NewID)
        {
            if (ParentScene == null || SourceModel == null)
                return;
            AConnectionPoint oNewPoint = SourceModel.ConnectionPoints.Find(p => p.ID == NewID);
            if (oNewPoint == null)
                return;
            foreach (ComplexModel oComplex in ParentScene.ComplexModels)
            {
                foreach (ModelToModelDetail oConnection in oComplex.ModelConnections)
                {
                    if (IsModel(oConnection.ModelA, SourceModel) && oConnection.ModelAConnectionPoint != null && oConnection.ModelAConnectionPoint.ID == OldID)
                        oConnection.ModelAConnectionPoint = oNewPoint;
                    if (IsModel(oConnection.ModelB, SourceModel) && oConnection.ModelBConnectionPoint != null && oConnection.ModelBConnectionPoint.ID == OldID)
                        oConnection.ModelBConnectionPoint = oNewPoint;
                }
            }
        }

        /// <summary>
        /// The property bindings of the complex model that name the child of the old ID (the
        /// member that holds it) name the new ID.
        /// </summary>
        public static void UpdateChildID(AScene ParentScene, ComplexModel SourceModel, string OldID, string NewID)
        {
            if (SourceModel == null || OldID == NewID)
                return;
            foreach (PropertyBindingValue oBinding in FindBindings(SourceModel, new HashSet<object>()))
                if (oBinding.TargetElement == OldID)
                    oBinding.TargetElement = NewID;
        }

        private static bool IsModel(ComplexModelChildModelDetail Child, AModel SourceModel)
        {
            return Child != null && (Child.Model == SourceModel || (Child.Model == null && Child.ModelID == SourceModel.ID));
        }

        /// <summary>The property bindings under an element, through its element-valued members; scenes are not entered.</summary>
        private static IEnumerable<PropertyBindingValue> FindBindings(object Element, HashSet<object> Visited)
        {
            List<PropertyBindingValue> oFound = new List<PropertyBindingValue>();
            if (Element == null || Element is AScene || !Visited.Add(Element))
                return oFound;
            if (Element is PropertyBindingValue)
                oFound.Add((PropertyBindingValue)Element);
            foreach (PropertyInfo oMember in Element.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (oMember.GetIndexParameters().Length > 0 || !oMember.CanRead)
                    continue;
                if (typeof(AEDMLElement).IsAssignableFrom(oMember.PropertyType))
                    oFound.AddRange(FindBindings(oMember.GetValue(Element, null), Visited));
                else if (typeof(IEnumerable).IsAssignableFrom(oMember.PropertyType) && oMember.PropertyType != typeof(string))
                {
                    IEnumerable oItems = oMember.GetValue(Element, null) as IEnumerable;
                    if (oItems != null)
                        foreach (object oItem in oItems)
                            if (oItem is AEDMLElement)
                                oFound.AddRange(FindBindings(oItem, Visited));
                }
            }
            return oFound;
        }
    }
}
