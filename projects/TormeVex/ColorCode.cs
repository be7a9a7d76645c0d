/*
 * A color code entry: an int ID plus code, description and color type text.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ColorCode
    {
        public int ID { get; set; }
        public string Code { get; set; }
        public string Description { get; set; }
        public string ColorType { get; set; }

    }
}
