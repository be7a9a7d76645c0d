/*
 * Supplies demo chart data. BuildDemoDataSet picks an Init method by name, and that method fills
 * the data, seriesNames and categoriesNames fields. The data array then goes through this class's
 * own ref build, which sizes a ValdezoMultiArray from the array's dimensions and copies the values
 * in, and InitLabel attaches the names last. Those three fields carry state from one step to the
 * next, so the order Init, then build, then label must hold. A name with no match gets the default
 * sample from InitData.
 */
namespace Valdezo.Data.DataSet {
    using System;
    using System.Data;
    using System.Collections;
    using Valdezo.Data.DataSet;

    /// <summary>
    /// Supplies fixed sample tables for demo charts. Each Init method sets data, seriesNames and
    /// categoriesNames together, and the result is always built as multi.
    /// </summary>
    public class DemoArrayBuilder : AbstractDataBuilder {
        /// <summary>
        /// Holds the last built result for GetValdezoDataSet. It is null until a build runs, and
        /// each build replaces it.
        /// </summary>
        private ValdezoDataSet arraydata = null; 
        /// <summary>
        /// Written only by the Init methods and read only by BuildDemoDataSet, so it holds the most
        /// recent sample until the next Init call.
        /// </summary>
        private double[,] data;
        /// <summary>
        /// Every Init method supplies exactly one name per row of data.
        /// </summary>
        private String[] seriesNames;
        /// <summary>
        /// Every Init method supplies one name per column of data, e.g. 31 for the financial sample
        /// and 13 for XYZ.
        /// </summary>
        private String[] categoriesNames;

        override public void BuildDemoDataSet(string cType) {
            // Names are matched exactly and with case, so "xyz" or "single" falls to InitData and
            // gives the 4 x 8 default sample.
            if (cType == "XYZ")
                InitXYZData();
            else if (cType == "XY")
                InitXYData();
            else if (cType == "Single")
                InitSingleData();
            else if (cType == "StackedBar")
                InitStackedBarData();
            else if (cType == "DateTime")
                InitDateTimeData();
            else if (cType == "Financial")
                InitFinancialData();
            else if (cType == "Scatter")
                InitScatterData();
            else
                InitData();
            // Every sample is a two-dimensional array, so it is forced onto the multi path. The
            // single path would copy into a one-row bucket.
            cType = "multi";
            // The array is assigned to an Object local because the build takes ref Object. The
            // build reads that same array, the sample just set.
            Object arrayData = data;
            BuildValdezoDataSet(cType, ref arrayData);
            // Labels are applied after the build, because InitLabel casts the new arraydata to
            // ValdezoMultiArray.
            InitLabel(seriesNames, categoriesNames);
        }

        /// <summary>
        /// Does nothing. In this class, only the ref overload, called directly or from
        /// BuildDemoDataSet, produces a dataset.
        /// </summary>
        override public void  BuildValdezoDataSet(Object typedObject) {
        }

        override public void BuildValdezoDataSet(String cType,ref Object iob) {
            int count = 1;
            int series = 1;

            if (CheckType(iob) == 1) {
                Array array = (Array)iob;
                // Sizes come from GetLength(1) and GetLength(0), so an array of rank 1 throws here
                // instead of being read as one series.
                count = array.GetLength(1);
                series = array.GetLength(0);
            } else if (CheckType(iob) == 2) {
                ArrayList list = (ArrayList)iob;
                // An ArrayList leaves series at 1, so its values fill a 1 x Count bucket.
                count = list.Count;
            } else 
                Console.WriteLine("Error");
            
            // For any other input, the sizes stay 1 x 1 and the copy below returns false, which
            // becomes the exception.
            if (cType == "single") {
                arraydata = new ValdezoSingleArray(count);
                if (!CopySingleDArray(ref iob, arraydata.ArrayBucket,count))
                    throw new Exception(" Can't Copy Array ");
            }
            else {
                arraydata = new ValdezoMultiArray(series, count);
                // For the default sample, series 4 and count 8 give len 32, which fills the whole
                // 4 x 8 bucket.
                if (!CopySingleDArray(ref iob, arraydata.ArrayBucket,series * count))
                    throw new Exception(" Can't Copy Array ");
            }

        }

        override public ValdezoDataSet GetValdezoDataSet() {
            return arraydata;
        }

        /// <summary>
        /// The default sample has 4 series x 8 categories. The number of names must match the array
        /// dimensions.
        /// </summary>
        private void  InitData() {
            data = new double[,] {
		 {1.0 ,4.0,3.0,5.0,5.0,7.0,7.0,8.0}
		,{5.0 ,7.0,6.0,8.0,4.0,4.0,2.0,1.0}
		,{4.0 ,3.0,2.0,3.0,6.0,3.0,4.0,3.0}
		,{3.0 ,1.0,2.0,4.0,6.0,8.0,2.0,1.0}
            };
            seriesNames = new string[]{"First","Second","Third","Fourth"};
            categoriesNames = new string[] {"Type 1","Type 2","Type 3","Type 4","Type 5","Type 6","Type 7","Type 8"};
    }

    private void InitScatterData() {
		// 4 rows x 10 columns, matched by ten category names.
		data =  new double[,] {
		 {50.0 ,55.0,37.0,24.0,42.0,49.0,63.0,72.0,83.0,59.0}
		,{3.6,2.8,2.5,2.3,3.8,3.0,3.8,5.0,6.4,3.3}
		,{50.0 ,55.0,37.0,24.0,42.0,49.0,63.0,72.0,83.0,59.0}
		,{1.6,1.8,0.8,0.5,1.3,1.5,2.3,2.4,2.9,1.5}
        };
		seriesNames = new String[]{"First","Second","Third","Fourth"};
        categoriesNames = new String[] {"Type 1","Type 2","Type 3","Type 4","Type 5","Type 6","Type 7","Type 8","Type 9","Type 10"};
    }

    private void InitSingleData(){
        // Kept two-dimensional with one row, so it works on the forced multi path and becomes a 1
        // x 4 multi array.
        data = new double[,] {
		{40.0 ,23.0,24.0,13.0}
	    };
        seriesNames = new string[]{"Column #1"};
        categoriesNames = new string[]{"Milk","Honey","Wheat","Butter"};
    }

    /// <summary>
    /// Categories are date-time text. Trailing zeros are plain values in the data.
    /// </summary>
    private void InitDateTimeData() { 
        // 3 x 8. The integer literals in the last two rows are converted to double by the
        // initializer.
        data = new double[,]{
	    {1.0,2.0,3.0,4.0,-1.0,-2.0,0.0,0.0},
        {5,7,5,1,0,2,0,0},
        {3,2,1,-1,-4,0,0,0}
        };
        seriesNames = new string[]{"Line","Pie","Bar"};
        categoriesNames = new string[]{"01/01/2002 15:00","02/01/2002  08:00","03/01/2002 22:00","04/01/2002 16:00","05/01/2002 07:00","06/01/2002 10:00","07/01/2002 12:00",
          "08/01/2002 00:00"};
    }

    /// <summary>
    /// The rows are high, low, open and close, across 31 days. The 0.00 columns fall on the Sat/Sun
    /// categories.
    /// </summary>
    private void InitFinancialData() {
			// 4 rows x 31 columns, one column per category name below.
			data = new double[,] {
				{2043.00,2039.00,2076.00,2064.00,2048.00,0.00,0.00,2058.00,2070.00,2033.00,2027.00,2029.00,0.00,0.00,2071.00,2085.00,2034.00,2031.00,2056.00,0.00,0.00,2128.00,2180.00,2183.00,2192.00,2213.00,0.00,0.00,2230.00,2281.00,2272.00},
				{1931.00,1921.00,1985.00,2028.00,1986.00,0.00,0.00,1994.00,1999.00,1958.00,1943.00,1944.00,0.00,0.00,1962.00,2011.00,1975.00,1962.00,1928.00,0.00,0.00,2059.00,2112.00,2103.00,2151.00,2127.00,0.00,0.00,2123.00,2152.00,2212.00},
				{2000.00,1957.00,1993.00,2037.00,2018.00,0.00,0.00,2021.00,2045.00,2009.00,1959.00,1985.00,0.00,0.00,2008.00,2048.00,2006.00,2010.00,1971.00,0.00,0.00,2080.00,2116.00,2137.00,2170.00,2172.00,0.00,0.00,2171.00,2191.00,2240.00},
				{1950.00,1991.00,2026.00,2029.00,2004.00,0.00,0.00,2053.00,2011.00,1962.00,1987.00,2019.00,0.00,0.00,2040.00,2016.00,1996.00,1985.00,2006.00,0.00,0.00,2113.00,2142.00,2167.00,2158.00,2201.00,0.00,0.00,2188.00,2231.00,2242.00}
			};

        seriesNames = new string[]{"HightData","LowData","OpenData","CloseData"};

        categoriesNames = new string[] { "Mon 1", "Tue 2", "Wed 3", "Thu 4", "Fri 5","Sat 6","Sun 7","Mon 8",
                "Tue 9","Wed 10","Thu 11","Fri 12","Sat 13","Sun 14","Mon 15","Tue 16","Wed 17","Thu 18","Fri 19",
                "Sat 20","Sun 21","Mon 22","Tue 23","Wed 24","Thu 25","Fri 26","Sat 27","Sun 28","Mon 29","Tue 30","Wed 31" };
    }

    
    /// <summary>
    /// The XYZ sample has 3 rows x 13 columns. The XY sample drops the first column, giving 3 x 12.
    /// </summary>
    private void InitXYZData(){
       data= new double[,] {{10, 120, -25, -80,63, 156, -129,-175, 96, 35,-75,-99,29},
                    {100,25,100,-100,-12,75,166,-86,-177,111,69,-50,-143},
                    {2.36,6.69,3.65,5.36,8.56,5.36,7.29,1.23,4.69,2.354,5.58,4.36,6.24}};
       seriesNames = new String[]{"Latitude","Longitute","Crimerate"};
       categoriesNames = new String[]{"1","2","3","4","5","6","7","8","9","10","11","12","13"};
        }
    
    private void InitXYData(){
        data= new double[,]{
                    {120, -25, -80,63, 156, -129,-175, 96, 35,-75,-99,29},
                    {25,100,-100,-12,75,166,-86,-177,111,69,-50,-143},
                    {6.69,3.65,5.36,8.56,5.36,7.29,1.23,4.69,2.354,5.58,4.36,6.24}};
       seriesNames = new String[]{"Latitude","Longitute","Crimerate"};
       categoriesNames = new String[]{"#1","#2","#3","#4","#5","#6","#7","#8","#9","#10","#11","#12"};
        }
     
    private void InitStackedBarData(){
		// 4 series x 8 categories, the same shape as the default sample.
		data = new double[,]{
        {28.86,37.40,41.48,35.33,35.45,35.98,27.86, 19.42},
        {26.76,17.22,26.48,24.59,25.71,35.10,39.55,37.76},
        {47.77,54.97,63.20,69.71,68.48,73.46,77.58,69.81},
        {65.58,72.90,74.02,76.89,77.20,76.61, 69.30,74.15}
		};
        seriesNames = new string[]{"Series 1","Series 2","Series 3","Series 4"};
        categoriesNames = new String[] {"#1","#2","#3","#4","#5","#6","#7","#8"}; 
      }
    

    /// <summary>
    /// The colName parameter receives seriesNames and goes to setColumnLabel. The rowName parameter
    /// receives categoriesNames and goes to setRowLabel. This is the reverse of AutoDataSet, which
    /// sets series names as row labels.
    /// </summary>
    private void InitLabel(string[] colName,string[] rowName) {
        // Each loop runs to the length of its own name array, so the label count follows the
        // names, not the data. The cast needs arraydata to be a ValdezoMultiArray, which the
        // forced multi build provides.
        for (int i = 0; i < colName.Length; i++)
             ((ValdezoMultiArray)arraydata).setColumnLabel(i, colName[i]);
        for (int i = 0; i < rowName.Length; i++)
             ((ValdezoMultiArray)arraydata).setRowLabel(i, rowName[i]);
    }

    private bool CopySingleDArray(ref Object source,double[,] des,int len) {
            Array arry = des;
            if (CheckType(source) == 1) {
                    try {
                        // Array.Copy walks both rank-2 arrays in row-major order. A source of
                        // another rank throws RankException, which is caught and reported as
                        // false.
                        Array.Copy((Array)source, arry, len);
                        return true;
                    } catch (Exception ex) {
                        Console.WriteLine("Debug " + ex.Message);
                        return false;
                    }
            } else if (CheckType(source) == 2) {
                    try {
                        ArrayList list = (ArrayList)source;
                        for (int i = 0; i < len; i++)
                            des[i / des.GetLength(1), i % des.GetLength(1)] = Convert.ToDouble(list[i]);
                        return true;
                    } catch{
                        return false;
                    }                
                } else { 
                return false;
            }
        }

        /// <summary>
        /// A double[,] has element type double, so it gives 1. A class derived from ArrayList fails
        /// the exact type test and gives 0. A null argument throws at GetType.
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
