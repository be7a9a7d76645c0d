/*
 * Builds the property list that a chart style object shows in the grid, depending on the chart
 * kind of the control being edited. It takes the object's plain properties first. It then appends,
 * when present, the one property for the chart kind (such as BarProperties) and, for the two
 * multiple kinds, three extra properties, all drawn from the set marked as chart properties. Any
 * failure while building the array is logged, and the grid falls back to the object's ordinary
 * properties.
 */
using System;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;
using Valdezo.Utils.Debug;
using Valdezo.Glib.Container;
using Valdezo.Glib.Design.Attributes;


namespace Valdezo.Glib.Design.TypeConverters
{
	public class ChartStyleWebTypeConverter : ExpandableObjectConverter

	{


    public override PropertyDescriptorCollection GetProperties( ITypeDescriptorContext context, 
      Object value, Attribute[] attributes)
    {


      // The context instance must implement IValdezoChart. Chart kinds not listed below leave the
      // node name empty, so only the plain properties are shown.
      ChartTypes chart = ((IValdezoChart) context.Instance).Chart;
      // Name of the property for the chart kind that gets appended; an empty string means none.
      string mychartchartstylenode = "";
      string [] removedPropertyNames = null;
      bool AddSpecialProperties = false;
    
      // Extra properties, appended only for the two multiple-series kinds.
      string [] multiPropNames = null;

      switch (chart)
      {
        case ChartTypes.Area :
        case ChartTypes.StackedArea100 :
          mychartchartstylenode = "AreaProperties";
          break;
        case ChartTypes.Bubble :
        case ChartTypes.BubbleWithX :
          mychartchartstylenode = "BubbleProperties";
          break;
        case ChartTypes.HorizontalBar :
        case ChartTypes.HorizontalStackedBar100 :
        case ChartTypes.VerticalBar :
        case ChartTypes.VerticalStackedBar100 :
          mychartchartstylenode = "BarProperties";
          break;
        case ChartTypes.Line :
          mychartchartstylenode = "LineProperties";
          break;
        case ChartTypes.Doughnut :
          mychartchartstylenode = "DoughnutProperties";
          break;
        case ChartTypes.CandleStick :
          mychartchartstylenode = "CandleStickProperties";
          break;
        case ChartTypes.HighLowOpenClose :
          mychartchartstylenode = "HightLowOpenCloseProperties";
          break;
        case ChartTypes.Pie :
          mychartchartstylenode = "PieProperties";
          break;
        case ChartTypes.Multiple :
        case ChartTypes.HorizontalMultiple :
          mychartchartstylenode = "Series";				
          multiPropNames = new string[] {"Cluster", "MultiDataBinding",
                                          "Stacked"};
          break;
        case ChartTypes.Scatter : 
          mychartchartstylenode = "ScatterProperties";
          break;
      }


      // Two views of the same object. Properties whose ChartBrowsableProperties attribute matches
      // false form the base list, and those matching true are the pool the extra entries are
      // looked up in. The grid's own attributes argument is used only in the fallback.
      PropertyDescriptorCollection myPropCollection = TypeDescriptor.GetProperties(value, 
                                                                                   new Attribute[] 
                                                                                   {new Valdezo.Glib.Design.Attributes.ChartBrowsablePropertiesAttribute(false)});
      PropertyDescriptorCollection myChartPropCollection = TypeDescriptor.GetProperties(value, 
                                                                                        new Attribute[] 
                                                                                        {new Valdezo.Glib.Design.Attributes.ChartBrowsablePropertiesAttribute(true)});


      // Remove the the ones that exist in the chart as they are not needed
      if (removedPropertyNames != null)
      {
        for (int i = 0; i < removedPropertyNames.Length; i++)
        {
          System.ComponentModel.PropertyDescriptor item = myPropCollection.Find( removedPropertyNames[i], true );
          if (item != null)
            myPropCollection.Remove( item );
        }
      }

      int myPropCount = myPropCollection.Count;
      int added =0;
      // No slot is added when the kind has no node name or the chart pool lacks that property.
      // added records whether the last slot is taken by the node.
      if (mychartchartstylenode.Equals(string.Empty) || myChartPropCollection.Find(mychartchartstylenode, true) == null)
      {
      }
      else
      {
        // Add 1 for the Chart Properties
        myPropCount++;
        AddSpecialProperties = true;
        added = 1;
      }

      if (multiPropNames != null)
      {
        // Counted whether or not the node property was found.
        myPropCount += multiPropNames.Length;
        AddSpecialProperties = true;
      }

      MDebug.Log(" (ChartStyleTypeConverter) Property Count : " + myPropCount.ToString());

      // An extra slot for the Chart Properties
      PropertyDescriptor[] newProps  = new PropertyDescriptor[myPropCount];
      try
      {
        // Base properties fill slots 0 to base count minus 1, leaving the tail of the array for
        // the extras.
        myPropCollection.CopyTo(newProps, 0);

        if (AddSpecialProperties)
        {
          // This branch runs only when the node was counted above, so the multi names fill the
          // slots from the end when the node is absent.
          if (added == 1)
          {
            newProps[myPropCount-1] = myChartPropCollection[mychartchartstylenode];
          }
          if (multiPropNames != null && multiPropNames.Length > 0)
          {
            // Multi names fill backwards from just before the node slot. Example: 5 base
            // properties, Series found and three names give 9 slots; Series goes to 8, Cluster to
            // 7, MultiDataBinding to 6 and Stacked to 5. Without Series, added is 0 and Cluster
            // lands in slot 7 of 8.
            for (int i=0; i < multiPropNames.Length; i++)
              newProps[myPropCount-added-i-1] = myChartPropCollection[multiPropNames[i]];
          }
        }

        // Add the parent's
        return new PropertyDescriptorCollection ( newProps );
      }
      catch (Exception ex)
      {
        // The fallback uses the attributes the grid passed in, so no chart-property filtering
        // happens on this path.
        MDebug.Log(" (TypeConverter) Error ??? " + ex.Message.ToString() + ex.StackTrace.ToString());
        // Normal ones
        return TypeDescriptor.GetProperties (value, attributes);
      }
       
    }

		/// <summary>
		/// True, so the grid calls GetProperties and shows the object as expandable.
		/// </summary>
		public override bool GetPropertiesSupported (ITypeDescriptorContext context)
		{
			return true;
		}


	}
}
