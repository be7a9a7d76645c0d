/*
 * Builds a Valdezo array data set from either an array or an ArrayList and keeps the latest result
 * for GetValdezoDataSet. ReadSize first works out numSeries and count, using CheckType to tell the
 * two source kinds apart. The build then allocates a single or multi bucket from those sizes, and
 * CopyOneDimensionalArray fills it, using Array.Copy for rank-2 sources and CopyFlat for the rest.
 * Copy failures are only printed, so the stored result may not hold the source values.
 */
namespace Valdezo.Data.DataSet {
    using System;
    using System.Data;
    using System.Diagnostics;
    using System.Collections;
    using Valdezo.Data.DataSet;

    public class CollectionBuilder : AbstractDataBuilder{
        private ValdezoDataSet arraydata = null; 

        public CollectionBuilder() {
        }

        /// <summary>
        /// cType must equal "single" exactly, with no case folding, or the multi path runs.
        /// ReadSize throws for an unsupported or null source before anything is allocated, so the
        /// earlier result stays; a failed copy instead leaves the newly allocated bucket stored.
        /// </summary>
        override public void BuildValdezoDataSet(String cType,ref Object builderObject) {
            int count;
            int numSeries;
            ReadSize(builderObject, out count, out numSeries);

            Console.WriteLine("Debug Length = {0},{1}", numSeries, (count).ToString());
            if (cType == "single") {
                arraydata = new ValdezoSingleArray(count);
                if (!CopyOneDimensionalArray(ref builderObject, arraydata.ArrayBucket,count))
                    Console.WriteLine("Can't Copy Array");
            }
            else {
                arraydata = new ValdezoMultiArray(numSeries, count);
                // A 3 x 4 array source copies 3 * 4 = 12 values; an ArrayList of 5 items has
                // numSeries 1, so 5 values are copied.
                if (!CopyOneDimensionalArray(ref builderObject, arraydata.ArrayBucket, numSeries * count))
                    Console.WriteLine("Can't Copy Array");
            }
        }

        override public void BuildValdezoDataSet(Object typedObject) {
        }

        /// <summary>
        /// Like the ref overload, this one accepts rank-1 arrays. For those, numSeries is 1,
        /// so the multi path allocates a 1 x count bucket.
        /// </summary>
        public void BuildValdezoDataSet(String cType, Object builderObject) {
            int count;
            int numSeries;
            ReadSize(builderObject, out count, out numSeries);
            
            // Same branch logic as the ref overload without the debug print; builderObject is a
            // by-value parameter here, so passing it by ref to the copy helper does not touch the
            // caller's variable.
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

        /// <summary>
        /// A one-dimensional array is read as a single series. An ArrayList leaves numSeries at 1,
        /// so its bucket is 1 x Count.
        /// </summary>
        private void ReadSize(Object builderObject, out int count, out int numSeries) {
            count = 1;
            numSeries = 1;

            if (CheckType(builderObject) == 1) {
                Array array = (Array)builderObject;
                if (array.Rank == 1) {
                    count = array.GetLength(0);
                } else {
                    count = array.GetLength(1);
                    numSeries = array.GetLength(0);
                }
            } else if (CheckType(builderObject) == 2) {
                ArrayList list = (ArrayList)builderObject;
                count = list.Count;
            } else {
                Console.WriteLine("Error");
                // Any type that CheckType scores 0 ends the build here, before a bucket is
                // allocated.
                throw new ArgumentException("Unsupported data source type.", "builderObject");
            }
        }

        override public ValdezoDataSet GetValdezoDataSet() {
            return arraydata;
        }
 
 
         /// <summary>
         /// Returns true once the values are in place and false on any failure. An array source
         /// whose rank equals the bucket's rank of 2 goes through Array.Copy in flat row-major
         /// order; any other rank is enumerated element by element through CopyFlat.
         /// </summary>
         private bool CopyOneDimensionalArray(ref Object sourceArray, double[,] destinationArray,int len) {
            Array arry = destinationArray;
            
            if (CheckType(sourceArray) == 1) {
                    try {
                        if (((Array)sourceArray).Rank == arry.Rank)
                            Array.Copy((Array)sourceArray, arry, len);
                        else
                            CopyFlat((Array)sourceArray, destinationArray, len);
                        return true;
                    } catch (Exception ex) {
                        // Array failures print their message, while the ArrayList branch below
                        // returns false without printing.
                        Console.WriteLine("Debug " + ex.Message);
                        return false;
                    }
            } else if (CheckType(sourceArray) == 2) {
                    try {
                        // The list values are written into the destination bucket in row order.
                        CopyFlat((ArrayList)sourceArray, destinationArray, len);
                        return true;
                    } catch{
                        return false;
                    }                
                } else {
                    return false;
            }
        }

        private static void CopyFlat(IEnumerable source, double[,] destination, int len) {
            int cols = destination.GetLength(1);
            int i = 0;
            foreach (Object value in source) {
                if (i >= len)
                    break;
                destination[i / cols, i % cols] = Convert.ToDouble(value);
                i++;
            }
        }

        /// <summary>
        /// Returns 1 for any array, since array types have an element type, 2 only for exactly
        /// ArrayList and not its subclasses, and 0 otherwise; a null argument throws on GetType.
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
