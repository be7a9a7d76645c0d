/*
 * Data only: an ID with a code, name and description, collected in TouchTimeDataList.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TouchTimeData
    {
        public int ID { get; set; }
        public string Code { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }

    }
}
