/*
 * An ArrayList of Job objects that offers itself to data binding as an IBindingList. Adding a Job
 * through the typed Add subscribes to its JobCountChanged, and each such notification is re-raised
 * as ListChanged, so bound views refresh. Sorting, indexing, searching and creating items through
 * the binding interface do nothing or report no support.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace CYVETO.CodeAuditor.Business
{
	/// <summary>
	/// Job Collection class.
	/// </summary>
	public class JobCollection : ArrayList, IBindingList
	{
        #region IBindingList Members

        public void AddIndex(System.ComponentModel.PropertyDescriptor property)
        {
            
        }

        public bool AllowNew
        {
            get { return false; }
        }

        public void ApplySort(System.ComponentModel.PropertyDescriptor property, System.ComponentModel.ListSortDirection direction)
        {
            
        }

        public System.ComponentModel.PropertyDescriptor SortProperty
        {
            get { return null; }
        }

        public int Find(System.ComponentModel.PropertyDescriptor property, object key)
        {
            return 0;
        }

        public bool SupportsSorting
        {
            get { return false; }
        }

        public bool IsSorted
        {
            get { return false; }
        }

        public bool AllowRemove
        {
            get { return false; }
        }

        public bool SupportsSearching
        {
            get { return false; }
        }

        public ListSortDirection SortDirection
        {
            get { return ListSortDirection.Ascending ; }
        }

        public event ListChangedEventHandler ListChanged;
        public bool SupportsChangeNotification
        {
            get { return false; }
        }

        public void RemoveSort()
        {
            
        }

        public object AddNew()
        {
            return null;
        }

        public bool AllowEdit
        {
            get { return false; }
        }

        public void RemoveIndex(System.ComponentModel.PropertyDescriptor property)
        {
            
        }

        #endregion

		/// <summary>
		/// Only this typed overload subscribes to the job's notifications; objects added through
		/// ArrayList's other members are stored without a subscription.
		/// </summary>
		public int Add(Job value)
		{
			value.JobCountChanged+=new EventHandler(value_JobCountChanged);
			return base.Add(value);
		}

		private void value_JobCountChanged(object sender, EventArgs e)
		{
			// A Job renaming itself passes itself as sender, so it is found and reported as
			// ItemChanged at its index. A JobRule row change passes the rule table, giving -1 and
			// a Reset.
			int i = this.IndexOf(sender);
			ListChangedEventArgs ev;
			if (i == -1)
				ev = new ListChangedEventArgs(ListChangedType.Reset, i);
			else
				ev =new ListChangedEventArgs(ListChangedType.ItemChanged, i);
			if (ListChanged != null)
				ListChanged(sender, ev);
		}

		public int Length { 
			get { return Count; }
		}

		/// <summary>
		/// Hides ArrayList's indexer with a read-only typed one; the cast throws if a non-Job was
		/// stored.
		/// </summary>
		public new Job this[int i] {
			get { return (Job) base[i]; }
		}
	}
}
