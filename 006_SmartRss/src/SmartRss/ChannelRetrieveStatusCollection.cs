/*
 * Tracks retrieval progress per channel: each status starts Queued with the message "Queued.", not
 * succeeded and with zero new items, and the collection keeps statuses newest first.
 */
using System.Collections;

namespace SmartRss
{
	public class ChannelRetrieveStatus
	{
		private RetrieveState state = RetrieveState.Queued;
		private bool _succeed = false;
		private int _newItemCount = 0;
		private string _title;
		private string _message = "Queued.";

		public RetrieveState State
		{
			get { return state; }
			set { state = value; }
		}
	
		public bool Succeed
		{
			get{ return _succeed;}
			set{ _succeed = value;}
		}

		public int NewItemCount
		{
			get{ return _newItemCount;}
			set{ _newItemCount = value;}
		}

		public string Title
		{
			get{ return _title;}
			set{ _title = value;}
		}

		public string Message
		{
			get{ return _message;}
			set{ _message = value;}
		}
	}

	public class ChannelRetrieveStatusCollection
	{
		
		private ArrayList _list;
		public ArrayList List
		{
			get { return _list; }
			set { _list = value; }
		}

		public ChannelRetrieveStatusCollection()
		{
			List = new ArrayList();
		}

		#region RetrieveList Members

		public ChannelRetrieveStatus this[int index]
		{
			get
			{
				return (ChannelRetrieveStatus)List[index];
			}
			set
			{
				List[index] = value;
			}
		}

			/// <summary>
			/// Inserts at the front, so index 0 always holds the latest status; the return value is
			/// 1 whatever the list size.
			/// </summary>
			public int Add(ChannelRetrieveStatus value)
			{
				List.Insert(0, value);
				return 1;
			}
		
		public void Clear()
		{
			List.Clear();
		}

		/// <summary>
		/// Passes straight to ArrayList.RemoveRange; because the newest entries sit at the front,
		/// removing from a high index drops the oldest ones, and out-of-range arguments throw.
		/// </summary>
		public void RemoveRange(int index, int count)
		{
			List.RemoveRange(index, count);
		}
		public int Count
		{
			get { return List.Count; }
		}

		#endregion
	}

}
