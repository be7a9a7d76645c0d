/*
 * Turns raw input into a ValdezoDataSet. Input can be an array, an ADO.NET DataSet or a named demo
 * request. Each path gets a builder from AbstractDataBuilder.GetInstance, calls one of its build
 * methods, then reads the result back with GetValdezoDataSet. The builder and dataset fields are
 * shared state that each successful parse overwrites, while a parse that throws or matches no case
 * leaves the earlier dataset in place. The constructors parse first and label afterwards, so
 * labels are always applied to the dataset the parse just stored.
 */
namespace Valdezo.Data.DataSet {
    using System;
    using System.Data;
    using System.Reflection;
    using Valdezo.Data.DataSet;
    using Valdezo.Utils.Debug;

    /// <summary>
    /// Picks a builder from the runtime type of the input (array or ADO.NET DataSet) and keeps the
    /// dataset that the builder produced.
    /// </summary>
    public class AutoDataSet : AbstractDataParser
    {
        /// <summary>
        /// Set by every parse that reaches a known source name. If the build then throws, it may
        /// already point to the new builder while dataset still holds the earlier result.
        /// </summary>
        AbstractDataBuilder builder;
        /// <summary>
        /// Handed out by GetValdezoDataSet and the demo getters. It stays null until a parse
        /// succeeds, and no failed or unmatched parse clears it.
        /// </summary>
        ValdezoDataSet dataset;

        internal AutoDataSet()
        {
        }

        public AutoDataSet(Object data)
        {
            // The return value is ignored, and later code reads the dataset field instead. That
            // field stays null when the input is neither an array of rank 1 or 2 nor a DataSet, or
            // when the build throws.
            ParseDataSet(data);
        }

        /// <summary>
        /// Row labels are set in order, one per name. The number of names is not checked against
        /// the number of series.
        /// </summary>
        public AutoDataSet(String[] SeriesName, Object data)
        {
            ParseDataSet(data);
            // Labels go onto whatever ParseDataSet stored. Any dataset that is not a
            // ValdezoSingleArray, null included, takes the ValdezoMultiArray branch.
            if (dataset is ValdezoSingleArray)
            {
                // Name i labels row i, so three names on a 3 x 5 input set rows 0, 1 and 2, and no
                // column label is set here.
                for (int i = 0; i < SeriesName.Length; i++)
                {
                    ((ValdezoSingleArray)dataset).setRowLabel(i, SeriesName[i]);
                }
            }
            else
            {
                for (int i = 0; i < SeriesName.Length; i++)
                {
                    ((ValdezoMultiArray)dataset).setRowLabel(i, SeriesName[i]);
                }
            }
        }

        public AutoDataSet(String[] SeriesName,String[] CategoriesName, Object data)
        {
            ParseDataSet(data);
            // Column (category) labels are applied before row (series) labels. This order matters
            // only if the two setters interact.
            if (dataset is ValdezoSingleArray)
            {
                // Category names label columns, which lines up with ArrayBuilder taking the
                // category count from dimension 1 of a two-dimensional input.
                for (int i = 0; i < CategoriesName.Length; i++)
                {
                    ((ValdezoSingleArray)dataset).setColumnLabel(i, CategoriesName[i]);
                }
                for (int i = 0; i < SeriesName.Length; i++)
                {
                    ((ValdezoSingleArray)dataset).setRowLabel(i, SeriesName[i]);
                }
            }
            else
            {
                for (int i = 0; i < CategoriesName.Length; i++)
                {
                    ((ValdezoMultiArray)dataset).setColumnLabel(i, CategoriesName[i]);
                }
                // Series names label rows, the input's dimension 0.
                for (int i = 0; i < SeriesName.Length; i++)
                {
                    ((ValdezoMultiArray)dataset).setRowLabel(i, SeriesName[i]);
                }
            }

        }

        internal ValdezoDataSet GetValdezoDemoDataSet(String ChartType)
        {
            // The string overload has no "DateTime" case, so a "DateTime" type name falls through
            // to the "Normal" sample data. Use the DemoDataType overload to get the date-time
            // sample.
            ParseAutoDataSet("DemoArray", ChartType,null);
            // This returns the field, so if the demo build threw, the earlier dataset or null
            // comes back after the debug line is printed.
            return dataset;
        }
        internal ValdezoDataSet GetValdezoDemoDataSet(DemoDataType dataType)
        {
            // Each enum member maps onto its demo name, DateTime included. Exceptions inside are
            // swallowed without any log line, so the returned field may be stale.
            ParseAutoDataSet("DemoArray", dataType, null);
            return dataset;
        }


        /// <summary>
        /// Null when no parse has succeeded yet.
        /// </summary>
        public ValdezoDataSet GetValdezoDataSet() {
            return dataset;        
        }

        /// <summary>
        /// Both SetColumnName overloads cast the stored dataset to ValdezoMultiArray and label
        /// columns 0 to n-1 in array order. The ref form never reassigns ColName, so the two behave
        /// the same.
        /// </summary>
        private void SetColumnName(String[] ColName) 
        {
            for (int i = 0; i < ColName.Length; i++)
                 ((ValdezoMultiArray)dataset).setColumnLabel(i, ColName[i]);

        }

        private void SetColumnName(ref String[] ColName)
        {
            for (int i = 0; i < ColName.Length; i++)
                ((ValdezoMultiArray)dataset).setColumnLabel(i, ColName[i]);

        }
        
        /// <summary>
        /// Same pattern as SetColumnName, applied to row labels.
        /// </summary>
        private void SetRowName(String[] RowName) 
        {
            for (int i = 0; i < RowName.Length; i++)
                ((ValdezoMultiArray)dataset).setRowLabel(i, RowName[i]);
        }

        private void SetRowName(ref String[] RowName)
        {
            for (int i = 0; i < RowName.Length; i++)
                ((ValdezoMultiArray)dataset).setRowLabel(i, RowName[i]);
        }

        private String[] GetColumnNameList() {
            // A fresh array of ten null entries; nothing is read from the dataset.
            String[] data = new String[10];
            return data;
                
        }

        private String[] GetRowNameList() {
            String[] data = new String[10];
            return data;
        }

        /// <summary>
        /// The enum's ToString() gives names such as "Single" and "Multi". Builders that compare
        /// against lower-case "single" therefore take their multi branch.
        /// </summary>
        internal void ParseAutoDataSet(String sName, DemoDataType cType, Object iob) {
            // The catch block below is empty, so any failure ends the method silently with dataset
            // unchanged.
            try {
                if (sName == "Array") {
                    // Only Single and Multi reach a builder on the Array and DataSet paths. Any
                    // other member does nothing there.
                    if (cType == DemoDataType.Single || cType == DemoDataType.Multi) {
                        builder = AbstractDataBuilder.GetInstance(sName);
                        builder.BuildValdezoDataSet(cType.ToString(), ref iob);
                        this.dataset = builder.GetValdezoDataSet();
                    }

                } else if (sName == "DataSet") {
                    if (cType == DemoDataType.Single || cType == DemoDataType.Multi) {
                        builder = AbstractDataBuilder.GetInstance(sName);
                        builder.BuildValdezoDataSet(cType.ToString(), ref iob);
                        this.dataset = builder.GetValdezoDataSet();
                    }
                } else if (sName == "DemoArray") {
                    builder = AbstractDataBuilder.GetInstance(sName);
                    // The switch only turns the enum into a demo name. Members with no case of
                    // their own, such as Multi, get the Normal sample.
                    switch (cType) {
                        case DemoDataType.XYZ:
                            builder.BuildDemoDataSet("XYZ");
                            break;
                        case DemoDataType.XY:
                            builder.BuildDemoDataSet("XY");
                            break;
                        case DemoDataType.StackedBar:
                            builder.BuildDemoDataSet("StackedBar");
                            break;
                        case DemoDataType.DateTime:
                            builder.BuildDemoDataSet("DateTime");
                            break;
                        case DemoDataType.Single:
                            builder.BuildDemoDataSet("Single");
                            break;
                        case DemoDataType.Financial:
                            builder.BuildDemoDataSet("Financial");
                            break;
                        case DemoDataType.Scatter:
                            builder.BuildDemoDataSet("Scatter");
                            break;
                        default:
                            builder.BuildDemoDataSet("Normal");
                            break;
                    }
                    this.dataset = builder.GetValdezoDataSet();

                } else if (sName == "DemoDataSet") {
                    if (cType == DemoDataType.Single || cType == DemoDataType.Multi) {
                        builder = AbstractDataBuilder.GetInstance(sName);
                    }
                }
            }
            catch
            {
            }
        }

        //overload methods
        internal void ParseAutoDataSet(String sName, String cType,Object iob) {
            // Unlike the enum overload, a failure here prints a debug line before returning with
            // dataset unchanged.
            try {
                if (sName == "Array") {
                    // The compare is case-sensitive, so "single" and "multi" pass but "Single" or
                    // "Multi" do nothing on this path.
                    if(cType=="single" || cType=="multi")  {
                        builder = AbstractDataBuilder.GetInstance(sName);
                        builder.BuildValdezoDataSet(cType, ref iob);
                        this.dataset = builder.GetValdezoDataSet();
                    }
                    
                } else if (sName == "DataSet") {
                    if(cType=="single" || cType=="multi")  {
                        builder = AbstractDataBuilder.GetInstance(sName);
                        builder.BuildValdezoDataSet(cType, ref iob);
                        this.dataset = builder.GetValdezoDataSet();
                    }
                } else if (sName == "DemoArray") {
                    builder = AbstractDataBuilder.GetInstance(sName);
                    // Case matters the other way here: "Single" selects the one-row sample, while
                    // "single" falls to default and yields Normal.
                    switch(cType) {
                         case "XYZ" :
                            builder.BuildDemoDataSet("XYZ");
                            break;
                         case "XY"  :
                             builder.BuildDemoDataSet("XY");
                             break;
                         case "Single" :
                             builder.BuildDemoDataSet("Single");
                             break;
                         case "StackedBar" :
                             builder.BuildDemoDataSet("StackedBar");
                             break;
                         case "Financial" :
                             builder.BuildDemoDataSet("Financial");
                             break;
                         case "Scatter" :
                             builder.BuildDemoDataSet("Scatter");
                             break;
                            default :
                            builder.BuildDemoDataSet("Normal");
                            break;
                    }
                     this.dataset = builder.GetValdezoDataSet();

               } else if (sName == "DemoDataSet") {
                    if(cType=="single" || cType=="multi") {
                        builder = AbstractDataBuilder.GetInstance(sName);
                    }
                }
            } catch {
                Console.WriteLine("Debug: Can't Create ValdezoDataSet");
            }
        }

        /// <summary>
        /// Handles only the XYZ and StackedBar demo cases by name. Every other type name gets the
        /// "Normal" sample. Returns null if any exception is thrown.
        /// </summary>
        internal override ValdezoDataSet ParseDataSet(String sName, String cType, Object iob) {
            try {
                if (sName == "Array") {
                    if(cType=="single" || cType=="multi")  {
                        builder = AbstractDataBuilder.GetInstance(sName);
                        builder.BuildValdezoDataSet(cType, ref iob);
                        this.dataset = builder.GetValdezoDataSet();
					}
                } else if (sName == "DataSet") {
					if(cType=="single" || cType=="multi")  {
                        builder = AbstractDataBuilder.GetInstance(sName);
                        builder.BuildValdezoDataSet(cType, ref iob);
                        this.dataset = builder.GetValdezoDataSet();
					}
                } else if (sName == "DemoArray") {
                    builder = AbstractDataBuilder.GetInstance(sName);
                    switch(cType) {
                        case "XYZ" :
                            builder.BuildDemoDataSet("XYZ");
                            break;
                        case "StackedBar" :
                            builder.BuildDemoDataSet("StackedBar");
                            break;
                        default :
                            builder.BuildDemoDataSet("Normal");
                            break;
                    }
                    this.dataset = builder.GetValdezoDataSet();

                } else if (sName == "DemoDataSet") {
                    if(cType=="single" || cType=="multi") {
                        builder = AbstractDataBuilder.GetInstance(sName);
                    }
				}
                // Also reached when nothing matched, in which case this returns whatever the field
                // held before the call.
                return dataset;
            }
            catch {
              // The field is not cleared, so GetValdezoDataSet can still return the earlier
              // dataset after this call returns null.
              return null;
            }
        }

        /// <summary>
        /// Dispatches on the runtime type. An array of rank 1 or 2 goes to the array builder, and a
        /// System.Data.DataSet is always built as multi. Other input leaves the earlier dataset
        /// unchanged. A null argument throws before the try block.
        /// </summary>
        override public ValdezoDataSet ParseDataSet(Object dataSetObject)
        {
            int dimension = 0;
            Type type = dataSetObject.GetType();
            try {
                if (type.IsArray)
                {
                    Array ary = (Array)dataSetObject;
                    dimension = DetectArrayDimensions(ary);
                    // A jagged array such as double[][] has rank 1, so it also takes this path.
                    if (dimension == 1 || dimension == 2)
                    {
                        builder = AbstractDataBuilder.GetInstance("Array");
                        // The Array itself is passed with no type name. In ArrayBuilder, both the
                        // Object and Array overloads build a single array for rank 1 and a multi
                        // array for rank 2.
                        builder.BuildValdezoDataSet(ary);
                        dataset = builder.GetValdezoDataSet();

                    }
                    // Rank above 2 skips building and returns whatever dataset was already held.
                    return dataset;
                }
                else if (typeof(DataSet).IsInstanceOfType(dataSetObject))
                {
                    // IsInstanceOfType also accepts classes derived from System.Data.DataSet, such
                    // as typed datasets.
                    builder = AbstractDataBuilder.GetInstance("DataSet");
                    // Passed by ref because the builder signature takes ref Object, with the type
                    // name fixed to multi.
                    builder.BuildValdezoDataSet("multi", ref dataSetObject);
                    dataset = builder.GetValdezoDataSet();
                }
                
            } catch (Exception ex) {
                // The dimension message is logged only when an exception was raised after the rank
                // was read.
                if (dimension > 2)
                    MDebug.Log("More than two dimensions are not supported");
                // The stack trace, not the message, is logged. The caller gets null while the
                // field keeps its earlier value.
                MDebug.Log("Data Exception:" + ex.StackTrace);
                return null;
            }
            
            // Reached only by the DataSet path and by unmatched input, because arrays return
            // inside the try.
            return dataset;
            
        }

        private Type DetectType(Object o) {
            Type type = o.GetType();
            return type;
        }

        /// <summary>
        /// Rank counts dimensions, so an int[2,3] gives 2 and a jagged int[][] gives 1.
        /// </summary>
        private int DetectArrayDimensions(Array array) {
            int dimension = array.Rank;
            return dimension;
        }


    }
}
