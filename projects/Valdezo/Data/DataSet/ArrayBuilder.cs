/*
 * Turns a one- or two-dimensional System.Array into a Valdezo array data set whose bucket is a
 * double[,], and returns the latest result through GetValdezoDataSet. Each build overload reads
 * the array's rank to get its sizes. A rank-1 array gives count equal to its length, while a
 * rank-2 array gives numSeries from its rows and count from its columns. The new bucket is then
 * filled through a private copy helper, and a failed two-dimensional copy surfaces as an
 * exception.
 */
namespace Valdezo.Data.DataSet {
    using System;
    using System.Data;
    using System.Diagnostics;
    /// <summary>
    /// Builds a ValdezoSingleArray or ValdezoMultiArray from a one- or two-dimensional
    /// System.Array. The result is held until GetValdezoDataSet is called, and each build replaces
    /// it.
    /// </summary>
    public class ArrayBuilder : AbstractDataBuilder {
        /// <summary>
        /// Null until a build overload has run; each build assigns a newly allocated instance here
        /// rather than refilling the old one.
        /// </summary>
        private ValdezoDataSet arraydata = null;

        public ArrayBuilder() {
        }

        /// <summary>
        /// cType is lowered before the test, so "Single" or "SINGLE" also take the single path, and
        /// any other value builds a multi array; a null cType throws on ToLower, and a non-array
        /// builderObject fails the cast to Array.
        /// </summary>
        override public void BuildValdezoDataSet(String cType, ref Object builderObject) {
            int count = 1;
            int numSeries = 1;
            Array array = (Array)builderObject;
            if (array.Rank == 1) {
                count = array.GetLength(0);
                numSeries = count;
            } else {
                // For a rank-2 array, dimension 0 gives the series and dimension 1 the points, so
                // a 3 x 4 array gives numSeries = 3 and count = 4.
                count = array.GetLength(1);
                numSeries = array.GetLength(0);
            }
                       
            if (cType.ToLower() == "single") {
                arraydata = new ValdezoSingleArray(count);
                arraydata.ArrayBucket = CopyOneDimensionalArray(ref array, arraydata.ArrayBucket,count);
            }
            else {
                // The copy length is numSeries * count, e.g. 3 * 4 = 12 for a 3 x 4 source, and
                // passing builderObject by ref as Object selects the Object overload of
                // CopyTwoDimensionalArray.
                arraydata = new ValdezoMultiArray(numSeries, count);
                // A failed copy here throws, as it does in the other overloads.
                if (!CopyTwoDimensionalArray(ref builderObject, arraydata.ArrayBucket, numSeries * count))
                    throw new Exception("Unable to copy the array");
                
            }

       }

        /// <summary>
        /// Unlike the cType overloads, the path here is chosen by rank alone: rank 1 builds a
        /// single array and any higher rank a multi array, and null or non-array input is rejected
        /// before the cast.
        /// </summary>
        override public void BuildValdezoDataSet(Object typedObject) {
            if (typedObject == null || !typedObject.GetType().IsArray)
                throw new Exception("Unable to build a ValdezoDataSet of this type");
            Array array = (Array)typedObject;
            int count = 1;
            int numSeries =1 ;
            if (array.Rank == 1) {
                count = array.GetLength(0);
                numSeries = count;
                arraydata = new ValdezoSingleArray(count);
                arraydata.ArrayBucket = CopyOneDimensionalArray(ref array, arraydata.ArrayBucket,count);
            }
            else {
                count = array.GetLength(1);
                numSeries = array.GetLength(0);
                arraydata = new ValdezoMultiArray(numSeries, count);
                if (!CopyTwoDimensionalArray(ref array, arraydata.ArrayBucket, numSeries * count))
                    throw new Exception("Unable to copy the array");
            }
            
        }

        /// <summary>
        /// cType is not read here; the rank decides the result as in the Object overload, and a
        /// null sourceArray throws on the Rank access.
        /// </summary>
        public void BuildValdezoDataSet(String cType, Array sourceArray) {
            int count = 1;
            int numSeries = 1;
            if (sourceArray.Rank == 1) {
                count = sourceArray.GetLength(0);
                numSeries = count;
                arraydata = new ValdezoSingleArray(count);
                arraydata.ArrayBucket = CopyOneDimensionalArray(ref sourceArray, arraydata.ArrayBucket, count);
            }
            else {
                count = sourceArray.GetLength(1);
                numSeries = sourceArray.GetLength(0);
                arraydata = new ValdezoMultiArray(numSeries, count);
                if (!CopyTwoDimensionalArray(ref sourceArray, arraydata.ArrayBucket, numSeries * count))
                    throw new Exception("Unable to copy the array");
            }
        }
        /// <summary>
        /// Same steps as the overload taking cType, for callers that have no type string.
        /// </summary>
        public void BuildValdezoDataSet(Array sourceArray)
        {
            int count = 1;
            int numSeries = 1;
            if (sourceArray.Rank == 1)
            {
                count = sourceArray.GetLength(0);
                numSeries = count;
                arraydata = new ValdezoSingleArray(count);
                arraydata.ArrayBucket = CopyOneDimensionalArray(ref sourceArray, arraydata.ArrayBucket, count);
            }
            else
            {
                count = sourceArray.GetLength(1);
                numSeries = sourceArray.GetLength(0);
                arraydata = new ValdezoMultiArray(numSeries, count);
                if (!CopyTwoDimensionalArray(ref sourceArray, arraydata.ArrayBucket, numSeries * count))
                    throw new Exception("Unable to copy the array");
            }
        }

        /// <summary>
        /// Returns the instance from the latest build, or null if none has run; the caller receives
        /// the builder's own reference.
        /// </summary>
        override public ValdezoDataSet GetValdezoDataSet() {
            return arraydata;
        }

        /// <summary>
        /// Copies through a temporary double[len], which lets Array.Copy widen primitive sources
        /// such as int[] to double, then writes item i to destinationArray[0, i]. The loop runs to
        /// the destination's total length, so the destination must have one row and len must be at
        /// least that length. The source must be rank 1 with at least len items, or Array.Copy
        /// throws here without being caught.
        /// </summary>
        private double[,] CopyOneDimensionalArray(ref Array sourceArray, double[,] destinationArray,int len) {
            double[] narry = new double[len];
            Array.Copy(sourceArray, narry, len);
            for (int i = 0; i < destinationArray.Length; i++)
                destinationArray[0, i] = narry[i];
            return destinationArray;
        }
        /// <summary>
        /// Array.Copy walks both multidimensional arrays as flat row-major sequences, so the len
        /// values land in row order; it needs equal ranks and at least len elements on each side.
        /// Any exception is printed and turned into false, which the callers rethrow as a plain
        /// Exception.
        /// </summary>
        private bool CopyTwoDimensionalArray(ref Object sourceArray, double[,] destinationArray,int len) {
            Array arry = destinationArray;
            try {
                Array.Copy((Array)sourceArray, arry,len);
                return true;
            } catch (Exception ex) {
                Console.WriteLine("Debug " + ex.Message);
                return false;
            }

        }
        /// <summary>
        /// Same copy as the Object overload; this one is chosen when the caller passes a ref Array
        /// variable.
        /// </summary>
        private bool CopyTwoDimensionalArray(ref Array sourceArray, double[,] destinationArray, int len)
        {
            try
            {
                Array.Copy( sourceArray,destinationArray, len);
                return true;
            }
            catch (Exception ex)
            {
                Console.WriteLine("Debug " + ex.Message);
                return false;
            }

        }


    }
}
