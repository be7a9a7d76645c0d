/*
 * Orders DiscountInfo objects by Name for non-generic sorts, optionally in reverse.
 */
using System;
using System.Collections;


namespace TormeVex
{
	public class DiscountInfoComparer:IComparer
	{
		private bool m_bSortDesc;

		public bool SortDescending
		{
			get
			{
				return this.m_bSortDesc;
			}
			set
			{
				this.m_bSortDesc = value;
			}
		}

		/// <summary>
		/// Throws ArgumentException unless both arguments are DiscountInfo. Descending negates the
		/// result, so "Alpha" against "Beta" gives a negative number ascending and a positive one
		/// descending.
		/// </summary>
		public int Compare(object x, object y) 
		{
			int theRet = 0;
			DiscountInfo discX, discY;
			if(x is DiscountInfo && y is DiscountInfo)
			{
				discX = (DiscountInfo)x;
				discY = (DiscountInfo)y;
			}
			else
			{
				throw new ArgumentException("Object is not of type DiscountInfo");
			}
			
			if(discX==null)
			{
				if (discY==null)
				{
					theRet = 0;
				}
				else
				{
					theRet = -1;
				}
			}
			else
			{
				if (discY==null)
				{
					theRet=1;
				}
				else
				{
					theRet = discX.Name.CompareTo(discY.Name);
				}
			}
			
			if(this.m_bSortDesc == false)
			{
				return theRet;
			}
			else
			{
				return theRet * -1;
			}
		}
	}
}
