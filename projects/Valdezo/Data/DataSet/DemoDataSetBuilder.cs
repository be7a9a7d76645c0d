/*
 * Performs the same copy as DataSetBuilder's ref overload, storing a ValdezoSingleDataSet for an
 * exact "single" and a ValdezoMultiDataSet for any other cType.
 */
namespace Valdezo.Data.DataSet {
    using System;
    using System.Data;
    using Valdezo.Data.DataSet;

    public class DemoDataSetBuilder : AbstractDataBuilder {
        ValdezoDataSet bcD = null;
        public DemoDataSetBuilder() {
        }

        override public void BuildValdezoDataSet(String cType, ref Object iob) {
            if (cType == "single") {
                bcD = new ValdezoSingleDataSet();
                bcD.DataSetBucket = ((DataSet)iob).Copy();
            } else {
                bcD = new ValdezoMultiDataSet();
                bcD.DataSetBucket = ((DataSet)iob).Copy();
            }
        }

        override public void BuildValdezoDataSet(Object typedObject) {
        }

        /// <summary>
        /// Returns null until the ref overload has run, since the Object overload stores nothing.
        /// </summary>
        override public ValdezoDataSet GetValdezoDataSet() {
            return bcD;
        }

    }
}
