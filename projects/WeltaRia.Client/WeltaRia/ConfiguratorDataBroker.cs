using ApplicationQuery.Broker;
using WeltaRia.Data;
using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRia
{
    /// <summary>
    /// Data Broker for Window and Door Configurator.  This handles all
    /// queries for window and door products and properties.
    /// </summary>
    class ConfiguratorDataBroker : AQueryBroker
    {
        #region Attributes
        /// <summary>
        /// AssuranceSWDataBroker.  This class inherits from AQueryBroker this databroker
        /// only retrieves data when queries are passed it via BraberenBroker.
        /// </summary>
        private IQueryBroker m_oBraberenBroker;
        #endregion Attributes

        #region Attributes
        /// <summary>
        /// Both are set only by UpdateContext. Until then, queries to the two Catalog domains
        /// return NoResult.
        /// </summary>
        private IProductDefinition m_oCurrentWindow;
        private IProductDefinition m_oCurrentWindowset;
        #endregion Attributes

        #region Public

        /// <summary>
        /// Constructor for ConfiguratorDataBroker
        /// </summary>
        public ConfiguratorDataBroker()
        {

        }


        /// <summary>
        /// Constructor for ConfiguratorDataBroker
        /// </summary>
        /// <param name="braberenBroker">
        /// Broker to handle queries that this class will not handle.
        /// </param>
        public ConfiguratorDataBroker(IQueryBroker braberenBroker)
        {
            this.m_oBraberenBroker = braberenBroker;
        }

        /// <summary>
        /// Domain names are matched exactly, with case. Unknown domains go to the braberen
        /// broker, and return NoResult when none was given.
        /// </summary>
        public override QueryFieldValue RequestData(SingleValueQuery request, ContextQueryResultTree contextTree)
        {
            //Default result
            QueryFieldValue result = QueryFieldValue.NoResult;

            //Process Query
            switch (request.Domain)
            {
                case "Catalog Current Window":

                    result = this.GetProductProperty(request, this.m_oCurrentWindow, contextTree);

                    break;
                case "Catalog Current Windowset":

                    result = this.GetProductProperty(request, this.m_oCurrentWindowset, contextTree);

                    break;
                default:
                    //If the query is not recognized, pass off to AssuranceSW Broker
                    if (this.m_oBraberenBroker != null)
                    {
                        result = this.m_oBraberenBroker.RequestData(request, contextTree);
                    }

                    break;

            }

            return result;

        }

        public override ContextQueryResultTree RequestData(ContextQuery request, ContextQueryResultTree contextTree)
        {
            switch (request.Context.Domain)
            {
                case "Windowset":
                case "Window":
                    ContextQueryResultTree result = null;
                    // With no incoming tree, a new tree rooted at "Base" is built. For the
                    // Windowset domain one node at index 0 is added, and each Windowset query is
                    // answered there from the current windowset. Queries in other domains get no
                    // value on this path.
                    if (contextTree == null)
                    {
                        var resultPath = new List<KeyValuePair<string, int>>();
                        result = new ContextQueryResultTree("Base", 0);
                        if (request.Context.Domain == "Windowset")
                        {
                            resultPath.Add(new KeyValuePair<string, int>("Windowset", 0));
                            result.AddNode(resultPath.ToArray());
                        }

                        foreach (var singleQuery in request.Queries)
                        {
                            if (singleQuery.Domain == "Windowset" ||
                                singleQuery.Domain == "Window")
                            {
                                if (singleQuery.Domain == "Windowset")
                                {
                                    result.AddQueryResultAtNode(new QueryResults(singleQuery, GetPropertyValue(m_oCurrentWindowset, singleQuery.Property)), resultPath.ToArray());
                                }
                            }

                        }
                    }
                    else
                    {
                        // With an existing tree, the nodes already at the requested domain are
                        // grafted under a new base. The queries themselves are not evaluated on
                        // this path.
                        var contextTreeArray = contextTree.GetTreeNodeClustersAtDomain(request.Context.Domain)
                                                                .SelectMany(x => x.Select(y => y.Node)).ToList();

                        result = new ContextQueryResultTree();

                        foreach (var item in contextTreeArray)
                        {
                            result.GraftTreeNodeToBaseNode(item);
                        }
                    }
                    return result;
                default:
                    //If the query is not recognized, pass off to AssuranceSW Broker
                    if (m_oBraberenBroker != null)
                    {
                        return m_oBraberenBroker.RequestData(request, contextTree);
                    }

                    // With no broker to forward to, the incoming tree is returned unchanged, and
                    // that may be null.
                    return contextTree;
            }
        }

        /// <summary>
        /// Note the argument order: windowset first, then window, the reverse of the field order.
        /// </summary>
        public void UpdateContext(IProductDefinition windowset, IProductDefinition window)
        {
            m_oCurrentWindow = window;
            m_oCurrentWindowset = windowset;
        }

        #endregion Public

        #region Private
        /// <summary>
        /// This method will pull the value for the property specified by the query for the product.
        /// </summary>
        /// <param name="request">Single request bearing information about the requested property</param>
        /// <param name="product">Window or Windowset product to pull the property from</param>
        /// <param name="contextTree"></param>
        /// <returns>Value of the requested property for the specified product as a QueryFieldValue</returns> 
        private QueryFieldValue GetProductProperty(SingleValueQuery request, IProductDefinition product, ContextQueryResultTree contextTree)
        {
            QueryFieldValue result = QueryFieldValue.NoResult;

            // A null product returns NoResult without asking the braberen broker. Only unknown
            // properties of a set product are forwarded.
            if (product != null)
            {

                switch (request.Property)
                {
                    case "Series":

                        result = new QueryFieldValue(product.SeriesName);

                        break;
                    case "SeriesID":

                        result = new QueryFieldValue(product.SeriesID);

                        break;
                    // Enum-valued properties are returned by name through ToString. The matching
                    // ...ID properties return the raw ID.
                    case "ProductType":

                        result = new QueryFieldValue(product.ProductType.ToString());

                        break;
                    case "ProductTypeID":

                        result = new QueryFieldValue(product.ProductTypeID);
                        break;
                    case "Shape":

                        result = new QueryFieldValue(product.Shape.ToString());

                        break;
                    case "ShapeID":

                        result = new QueryFieldValue(product.ShapeID);

                        break;
                    case "BaseProductType":

                        result = new QueryFieldValue(product.BaseProductType.ToString());

                        break;
                    case "BaseProductTypeID":

                        result = new QueryFieldValue(product.BaseProductTypeID);

                        break;
                    case "ProductConfiguration":

                        result = new QueryFieldValue(product.ProductConfiguration.ToString());

                        break;
                    case "ProductConfigurationID":

                        result = new QueryFieldValue(product.ProductConfigurationID);

                        break;
                    default:

                        if (this.m_oBraberenBroker != null)
                        {
                            result = this.m_oBraberenBroker.RequestData(request, contextTree);
                        }

                        break;

                }
            }
            return result;
        }
        #endregion
    }
}
