using System;
using System.Collections.Generic;
using System.Xml;
using WeltaRiaEditor;
using WeltaRiaEditor.Data;
using ZALDETIA.EDMLCore.Elements.Model;

namespace ZALDETIA.EDMLCore
{
    public partial class CoreRoutines
    {
        /// <summary>
        /// Fills the list with the ID and name of each model of the type in the editor's library;
        /// false, the list left empty, when the library can't be read.
        /// </summary>
        public static bool LoadModelOverviewsFromDB(List<ModelOverview> ModelOverviews, EdmlModelTypes ModelType, bool UncompressedOnly, IEditorDataAccess DataAccess)
        {
            ModelOverviews.Clear();
            try
            {
                foreach (EDMLCoreModelDetails oModel in DataAccess.GetEDMLModels(ModelType, false, UncompressedOnly))
                    ModelOverviews.Add(new ModelOverview { ID = oModel.ID, Name = oModel.Name });
                return true;
            }
            catch (Exception)
            {
                ModelOverviews.Clear();
                return false;
            }
        }

        /// <summary>Loads the simple model of the backend ID through the editor's data access; false when it has no definition.</summary>
        public static bool LoadSimpleModelFromDB(SimpleModel SourceModel, int ID, IEditorDataAccess DataAccess)
        {
            EDMLCoreModelDetails oDetails = DataAccess.GetEDMLModel(ID);
            return LoadSimpleModel(SourceModel, oDetails);
        }

        /// <summary>Loads every simple model of the editor's library into the list.</summary>
        public static bool LoadSimpleModelsFromDB(ICollection<SimpleModel> SourceModels, IEditorDataAccess DataAccess)
        {
            SourceModels.Clear();
            foreach (EDMLCoreModelDetails oDetails in DataAccess.GetEDMLModels(EdmlModelTypes.SimpleModel, true, false))
            {
                SimpleModel oModel = new SimpleModel();
                if (LoadSimpleModel(oModel, oDetails))
                    SourceModels.Add(oModel);
            }
            return SourceModels.Count > 0;
        }

        /// <summary>Loads every complex model of the editor's library, their child models taken from SimpleModels, over the editor's connection.</summary>
        public static bool LoadComplexModelsFromDB(ICollection<ComplexModel> SourceModels, IEnumerable<SimpleModel> SimpleModels, IEditorDataAccess DataAccess)
        {
            using (System.Data.SqlClient.SqlConnection oConnection = new System.Data.SqlClient.SqlConnection(DataAccess.PPConnectionString))
                return LoadComplexModelsFromDB(SourceModels, oConnection, SimpleModels);
        }

        /// <summary>The model's SimpleModel node read from its definition, its backend ID and name set, as the connection's loader does.</summary>
        private static bool LoadSimpleModel(SimpleModel SourceModel, EDMLCoreModelDetails Details)
        {
            if (Details == null || string.IsNullOrEmpty(Details.Definition))
                return false;
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml(Details.Definition);
            XmlNodeList xnl = xmlDoc.GetElementsByTagName("SimpleModel");
            if (xnl.Count > 0)
                SourceModel.LoadFromEDML((XmlElement)xnl[0]);
            SourceModel.BackendID = Details.ID;
            SourceModel.ID = Details.Name;
            return true;
        }
    }
}
