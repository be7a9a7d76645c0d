using System.Xml;
using WeltaRiaEditor;
using WeltaRiaEditor.Data;
using ZALDETIA.EDMLCore.Elements.Model;

namespace ZALDETIA.EDMLCore
{
    public partial class CoreRoutines
    {
        // The model loaders and saver over the editor's data access that the editor's
        // CompressEDMLDefinitionsForm calls, as the connection's loaders and saver above work.

        /// <summary>The simple model of the backend ID, read through the editor's data access.</summary>
        public static SimpleModel LoadSimpleModelFromDB(int ModelID, IEditorDataAccess DataAccess)
        {
            SimpleModel oModel = new SimpleModel();
            LoadSimpleModelFromDB(oModel, ModelID, DataAccess);
            return oModel;
        }

        /// <summary>The complex model of the backend ID and each of its child models, read through the editor's
        /// data access; a child that can't be read is left null.</summary>
        public static ComplexModel LoadComplexModelFromDB(int ModelID, IEditorDataAccess DataAccess)
        {
            ComplexModel oModel = new ComplexModel();
            EDMLCoreModelDetails oDetails = DataAccess.GetEDMLModel(ModelID);
            if (oDetails != null && !string.IsNullOrEmpty(oDetails.Definition))
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.LoadXml(oDetails.Definition);
                XmlNodeList xnl = xmlDoc.GetElementsByTagName("ComplexModel");
                if (xnl.Count > 0)
                    oModel.LoadFromEDML((XmlElement)xnl[0]);
                oModel.BackendID = oDetails.ID;
                oModel.ID = oDetails.Name;
            }
            foreach (ComplexModelChildModelDetail child in oModel.Models)
            {
                SimpleModel oChild = new SimpleModel();
                child.Model = LoadSimpleModelFromDB(oChild, child.ModelBackendID, DataAccess) ? oChild : null;
            }
            return oModel;
        }

        /// <summary>Saves the model's definition through the editor's data access, which stores it compressed;
        /// a new model takes the ID it is given.</summary>
        public static bool SaveModelToDB(AModel SourceModel, IEditorDataAccess DataAccess)
        {
            EDMLCoreModelDetails oDetails = new EDMLCoreModelDetails
            {
                ID = SourceModel.BackendID,
                Name = SourceModel.ID,
                ModelType = (EdmlModelTypes)(int)SourceModel.Type,
                Definition = GetModelEDMLDefinition(SourceModel)
            };
            DataAccess.SaveEDMLModel(oDetails);
            SourceModel.BackendID = oDetails.ID;
            return true;
        }
    }
}
