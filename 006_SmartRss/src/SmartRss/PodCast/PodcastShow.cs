/*
 * Holds one podcast episode's URL, title, date, sizes and download state. It also builds the
 * status text that DownloadListView draws under each title. State starts as UnKnown, and the State
 * setter locks on the instance while assigning.
 */
using System;

namespace SmartRss.PodCast
{
	public class PodcastShow
	{
		#region field
		protected string _url;
		protected string _title;
		protected long _length;
		protected long _downloadedLength;
		protected DateTime _showDate;
		protected PodcastShowState _state;
		protected string _msg;
		protected string _errMsg;
		protected bool _reTry;
		protected int _reTryCount;
		/// <summary>
		/// Stays at MinValue until a failure time is assigned.
		/// </summary>
		protected DateTime _failedTime=DateTime.MinValue;
		#endregion
		
		#region property
		public string Url
		{
			get
			{
				return this._url;
			}
			set
			{
				this._url=value;
			}
		}
		/// <summary>
		/// Returns the text after the last slash of Url, so a URL ending in /ep1.mp3 gives ep1.mp3.
		/// With no slash after position 0, or a trailing slash, a name is built from the current
		/// time, so calls a second apart return different names.
		/// </summary>
		public string FileName
		{
			get
			{
				int lastSlash=this._url.LastIndexOf("/");
				if(lastSlash>0)
				{
					string name=this._url.Substring(lastSlash+1);
					if(name!="")
					{
						return this._url.Substring(lastSlash+1);
					}
					else
					{
						return "NoNamePodcast_" + DateTime.Now.ToString("yyyy_MM_dd_HH_mm_ss") + ".mp3";
					}
				}
				else
				{
					return "NoNamePodcast_" + DateTime.Now.ToString("yyyy_MM_dd_HH_mm_ss") + ".mp3";
				}
			}
		}
		public string Title
		{
			get
			{
				return this._title;
			}
			set
			{
				this._title=value;
			}
		}
		public long Length
		{
			get
			{
				return this._length;
			}
			set
			{
				this._length=value;
			}
		}
		public long DownloadedLength
		{
			get
			{
				return this._downloadedLength;
			}
			set
			{
				this._downloadedLength=value;
			}
		}
		public DateTime ShowDate
		{
			get
			{
				return this._showDate;
			}
			set
			{
				this._showDate=value;
			}
		}
		public PodcastShowState State
		{
			get
			{
				return this._state;
			}
			set
			{
				lock(this)
				{
					this._state=value;
				}
			}
		}
		/// <summary>
		/// Builds the size text first: a length of 1536 with 512 downloaded falls in the K branch
		/// and reads 0.5K/1.5K. Stopped, Waiting, Paused and Failed append ErrMsg to their word,
		/// but Completed does not. UnKnown shows the show date in place of a state word.
		/// Downloading, Stopping and Deleting return an empty string.
		/// </summary>
		public string Msg
		{
			get
			{
				string downloaded="";
				if(this._length>1048576)
				{
					float length=this._length/1048576.0F;
					float downloadedLength=this._downloadedLength/1048576.0F;
					downloaded=downloadedLength.ToString("F1")+"M/"+length.ToString("F1")+"M";
				}
				else if(_length>1024)
				{
					float length=this._length/1024.0F;
					float downloadedLength=this._downloadedLength/1024.0F;
					downloaded=downloadedLength.ToString("F1")+"K/"+length.ToString("F1")+"K";
				}
				else
				{
					downloaded=((float)this._downloadedLength).ToString("F")+"B/"+((float)this._length).ToString("F")+"B";
				}
				if(this._state==PodcastShowState.Stopped)
				{
					return "Stopped" + _errMsg + " "+ downloaded;
				}
				else if(this._state==PodcastShowState.Waiting)
				{
					return "Waiting" + _errMsg + " " + downloaded;
				}
				else if(this._state==PodcastShowState.Paused)
				{
					return "Paused" + _errMsg + " " + downloaded;
				}
				else if(this._state==PodcastShowState.Completed)
				{
					return "Completed "+downloaded;
				}
				else if(this._state==PodcastShowState.Failed)
				{
					return "Failed" + _errMsg + " " + downloaded;
				}
				else if(this._state==PodcastShowState.UnKnown)
				{
					return this._showDate.ToString("MMM dd, yyyy HH:mm") + " - " + downloaded;
				}
				
				return "";
			}
		}
		public string ErrMsg
		{
			get
			{
				return this._errMsg;
			}				
			set
			{
				this._errMsg=value;
			}
		}
		public bool ReTry
		{
			get
			{
				return this._reTry;
			}
			set
			{
				this._reTry=value;
			}
		}
		public int ReTryCount
		{
			get
			{
				return this._reTryCount;
			}
			set
			{
				this._reTryCount=value;
			}
		}

		public DateTime FailedTime
		{
			get
			{
				return this._failedTime;
			}
			set
			{
				this._failedTime=value;
			}
		}
		#endregion
		
		#region ctor
		public PodcastShow()
		{
			this._state=PodcastShowState.UnKnown;
		}
		#endregion
	}
	
}
