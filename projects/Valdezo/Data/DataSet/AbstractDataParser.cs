using System.Data;

using Valdezo.Utils.Debug;
using Valdezo.Utils.TxtFormat;

namespace Valdezo.Data.DataSet
{
	/// <summary>
	/// A Facade for Parser
	/// </summary>
	public abstract class AbstractDataParser{

		#region public methods
		/// <summary>
		/// Parse the ValdezoDataSet from DataObject
		/// </summary>
		internal abstract ValdezoDataSet ParseDataSet(string sName,string cType,object iob);
		/// <summary>
		/// Parse the ValdezoDataSet from DataObject
		/// </summary>
		public abstract ValdezoDataSet ParseDataSet(object dataObject);
  
		#endregion
	}
}
