namespace Valdezo.Data.DataSet {
    using System;
    using System.Data;
    using System.Diagnostics;
    using System.Collections;
    using Valdezo.Data.DataSet;

    /// <summary>
    /// Builds chart data from a rectangular array or an ArrayList. Sizes are taken from the array's
    /// dimensions or from the list's Count.
    /// </summary>
    public class CollectionBuilder : AbstractDataBuilder{
        private ValdezoDataSet arraydata = null; 

        public CollectionBuilder() {
        }

        override public void BuildValdezoDataSet(String cType,ref Object builderObject) {
            int count = 1;
            int numSeries=1;

            // This overload reads GetLength(1) without checking the rank, so a one-dimensional
            // array throws here. An ArrayList leaves numSeries at 1, so its bucket is 1 x Count.
            if (CheckType(builderObject) == 1) {
                Array array = (Array)builderObject;
                count = array.GetLength(1);
                numSeries = array.GetLength(0);
            } else if (CheckType(builderObject) == 2) {
                ArrayList list = (ArrayList)builderObject;
                count = list.Count;
            } else 
                Console.WriteLine("Error");

            Console.WriteLine("Debug Length = {0},{1}", numSeries, (count).ToString());
            if (cType == "single") {
                arraydata = new ValdezoSingleArray(count);
                if (!CopyOneDimensionalArray(ref builderObject, arraydata.ArrayBucket,count))
                    Console.WriteLine("Can't Copy Array");
            }
            else {
                arraydata = new ValdezoMultiArray(numSeries, count);
                if (!CopyOneDimensionalArray(ref builderObject, arraydata.ArrayBucket, numSeries * count))
                    Console.WriteLine("Can't Copy Array");
            }
        }

        override public void BuildValdezoDataSet(Object typedObject) {
        }

        /// <summary>
        /// Unlike the ref overload, this one accepts rank-1 arrays. For those, numSeries equals
        /// count, so the multi path allocates a count x count bucket.
        /// </summary>
        public void BuildValdezoDataSet(String cType, Object builderObject) {
            int count = 1;
            int numSeries = 1;

            if (CheckType(builderObject)== 1) {
                Array array = (Array)builderObject;
                if (array.Rank == 1) {
                    count = array.GetLength(0);
                    numSeries = count;
                } else {
                    count = array.GetLength(1);
                    numSeries = array.GetLength(0);
                }
            } else if (CheckType(builderObject) == 2) {
                ArrayList list = (ArrayList)builderObject;
                count = list.Count;
            } else 
                Console.WriteLine("Error");
            
            if (cType == "single") {
                arraydata = new ValdezoSingleArray(count);
                if (!CopyOneDimensionalArray(ref builderObject, arraydata.ArrayBucket, count))
                    Console.WriteLine("Can't Copy Array");
            }
            else {
                arraydata = new ValdezoMultiArray(numSeries, count);
                if (!CopyOneDimensionalArray(ref builderObject, arraydata.ArrayBucket, numSeries * count))
                    Console.WriteLine("Can't Copy Array");
            }

       }

        override public ValdezoDataSet GetValdezoDataSet() {
            return arraydata;
        }
 
 
         private bool CopyOneDimensionalArray(ref Object sourceArray, double[,] destinationArray,int len) {
            Array arry = destinationArray;
            
            if (CheckType(sourceArray) == 1) {
                    try {
                        Array.Copy((Array)sourceArray, arry, len);
                        return true;
                    } catch (Exception ex) {
                        Console.WriteLine("Debug " + ex.Message);
                        return false;
                    }
            } else if (CheckType(sourceArray) == 2) {
                    try {
                        // ToArray produces a new object[] and assigns it to the local variable
                        // only. The destination bucket is not written, yet the method still
                        // returns true.
                        arry = ((ArrayList)sourceArray).ToArray();
                        return true;
                    } catch{
                        return false;
                    }                
                } else {
                    return false;
            }
        }

        /// <summary>
        /// Returns 1 for any type with an element type (arrays), 2 for exactly ArrayList, and 0
        /// otherwise. Because HasElementType is checked first, arrays never reach the ArrayList
        /// test.
        /// </summary>
        private int CheckType(Object ob) {
            Type type =ob.GetType();
            int i = 0;
            if (ob.GetType().HasElementType)
                i = 1;
            else if(type == typeof(ArrayList))
                i = 2;
            return i;
        }
    }
}
