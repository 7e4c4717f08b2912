/*
 * Stores chart points as PointObject entries in an ArrayList; each Add records its insertion
 * position, and sorting by that index restores insertion order.
 */
using System;
using System.Collections;
using System.Windows.Forms;

namespace ChartControl
{
	public class PointObject : IComparable 
	{
		public string name;
		public float param;
		public int index;

		int IComparable.CompareTo(object obj) 
		{
			return index.CompareTo(((PointObject)obj).index);
		}
	}
	
	public class DataPointDictionary : ArrayList 
	{
		private PointObject p;

		internal DataPointDictionary()
		{
		}

		public void Add(object oKey, object oValue )
		{
			p =  new PointObject();
			p.index = this.Count;
			// The value must be a boxed float; a boxed int or double throws InvalidCastException.
			p.param = (float)oValue;
			p.name = (string)oKey;
			base.Add(p);
		}
	}
}
