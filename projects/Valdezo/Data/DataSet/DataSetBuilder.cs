/*
 * Wraps a copy of a System.Data.DataSet in a single or multi Valdezo data set, chosen by cType,
 * and keeps the latest one for GetValdezoDataSet.
 */
namespace Valdezo.Data.DataSet {
    using System;
    using System.Data;
    using Valdezo.Data.DataSet;

    public class DataSetBuilder : AbstractDataBuilder {
        private ValdezoDataSet valdezoDataSet = null;
        public DataSetBuilder() {
        }

        /// <summary>
        /// DataSet.Copy duplicates schema and rows, so later changes to the caller's DataSet do not
        /// reach the bucket; a non-DataSet iob throws InvalidCastException.
        /// </summary>
        override public void BuildValdezoDataSet(String cType, ref Object iob) {
            if (cType == "single") {
                valdezoDataSet = new ValdezoSingleDataSet();
                ((ValdezoSingleDataSet)valdezoDataSet).DataSetBucket = ((DataSet)iob).Copy();
            } else {
                valdezoDataSet = new ValdezoMultiDataSet();
                valdezoDataSet.DataSetBucket = ((DataSet)iob).Copy();
            }
        }

        /// <summary>
        /// Always builds the multi form, whatever the DataSet holds.
        /// </summary>
        override public void BuildValdezoDataSet(Object typedObject) {
            valdezoDataSet = new ValdezoMultiDataSet();
            ((ValdezoMultiDataSet)valdezoDataSet).DataSetBucket = ((DataSet)typedObject).Copy();

        }


        override public ValdezoDataSet GetValdezoDataSet() {
            return valdezoDataSet;
        }
 
    }
}
