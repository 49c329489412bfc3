using System;
using System.Collections.Generic;
using Quatezo.Data;

namespace Quatezo.CreditCardProcess
{
    /// <summary>
    /// Contains a list of objects to be saved as a record
    /// </summary>
    public class GatewayRecord<T> : IGatewayRecord<T> where T : ICacheData
    {
        private List<T> _dataList = new List<T>();
        private int _selectedItem = -1;
        
        /// <summary>
        /// Create a new GatewayRecord object
        /// </summary>
        public GatewayRecord()
        {
        }

        /// <summary>
        /// Create a GatewayRecord object with a list of ICacheData object
        /// </summary>
        /// <param name="list">List of ICacheData objects as source</param>
        /// <param name="select">Index of default selected item</param>
        public GatewayRecord(List<T> list, int select)
        {
            DataSource = list;
            SelectedIndex = select;
        }

        public List<T> DataSource
        {
            get { return _dataList; }
            set { _dataList = value; }
        }

        public int SelectedIndex
        {
            get { return _selectedItem; }
            set
            {
                // Any value below Count is accepted, including -1 and other negative numbers. Set
                // DataSource before SelectedIndex, because the check runs against the current
                // list.
                if (value < _dataList.Count)
                {
                    _selectedItem = value;
                }
                else
                {
                    throw new ArgumentOutOfRangeException("SeletedIndex");
                }
            }
        }

        public bool SelectObject(T obj)
        {
            if (obj != null)
            {
                // The list keeps its load order and is not sorted, so each item is compared in turn.
                int index = _dataList.FindIndex(delegate(T item) { return Comparer<T>.Default.Compare(item, obj) == 0; });
                if (index >= 0)
                {
                    _selectedItem = index;
                    return true;
                }
            }
            return false;
        }
    }
}
