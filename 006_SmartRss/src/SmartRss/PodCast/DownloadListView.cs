/*
 * Shows podcast episodes in an owner-drawn list, one row per show, with each row's Tag holding a
 * PodcastShow. AddShows gathers shows from a ShowManager or from feed files, sorts them newest
 * first and writes the count into the parent's caption. RemoveShowByUrl takes one row out and
 * updates that caption. DrawItem reads the Width and SubItemHeight values that MeasureItem stored
 * on each item, so a row must be measured before it is drawn. Each row carries its own Font,
 * created when the row is built and disposed in the finalizer.
 */
using System;
using Microsoft.WindowsCE.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.Collections;
using MilaRa.Windows.Forms;
using System.Windows.Forms;
using System.Reflection;

namespace SmartRss.PodCast
{
	public class DownloadListView:OwnerDrawnList
	{
		#region field
		/// <summary>
		/// Configuration handed to SmartRssFile.FileToChannel when findShows reads a feed file.
		/// </summary>
		private SmartRssConfig _config;
		#endregion

		#region ctor and dtor
		public DownloadListView(SmartRssConfig pConfig)
		{
			_config=pConfig;
		}

		/// <summary>
		/// Releases the per-row Font instances created by AddShows and findShows.
		/// </summary>
		~DownloadListView()
		{
			for(int i=0;i<this.items.Count;i++)
			{
				this.items[i].Font.Dispose();
			}
		}
		#endregion

		#region method
		/// <summary>
		/// Removes only the first row whose show URL matches, so later duplicates stay. If the
		/// selection now points past the end it moves to the last row: removing one of three rows
		/// while index 2 is selected leaves two rows and selects index 1.
		/// </summary>
		public void RemoveShowByUrl(string url)
		{
			Cursor.Current=Cursors.WaitCursor;
			for(int i=0;i<items.Count;i++)
			{
				PodcastShow show=(PodcastShow)items[i].Tag;
				if(show.Url==url)
				{
					Items.RemoveAt(i);
					if(SelectedIndex>items.Count-1)
					{
						SelectedIndex=items.Count-1;
					}
					string end=" podcast(s) found";
					string empty="No podcast found";
					if(items.Count>0)
					{
						Parent.Text=items.Count + end;
					}
					else
					{
						Parent.Text=empty;
					}
					Refresh();
					break;
				}
			}
			Cursor.Current=Cursors.Default;
		}

		/// <summary>
		/// pIndex picks the source. -2 takes every show pManager already holds; 0 or more reads
		/// that one feed; -1 reads every feed; -3 reads the feeds whose Category equals pCatName.
		/// Any other negative value adds nothing. The rows are then sorted and the first one is
		/// selected.
		/// </summary>
		public void AddShows(ChannelLinkCollection pFeeds,int pIndex,ShowManager pManager,string pCatName)
		{			
			Cursor.Current=Cursors.WaitCursor;
			OwnerDrawnListItemCollection ownerDrawnList=new OwnerDrawnListItemCollection();
			if(pIndex==-2)
			{
				for(int i=0;i<pManager.Shows.Count;i++)
				{
					OwnerDrawnListItem item=new OwnerDrawnListItem(pManager.Shows[i]);
					item.Font=new Font(this.Font.Name,this.Font.Size,FontStyle.Regular);
					ownerDrawnList.Add(item);
				}
			}
			else if(pIndex>=0)
			{
				ChannelLink feed=(ChannelLink)pFeeds.List[pIndex];
				findShows(ref ownerDrawnList,feed,pManager);
			}
			else if(pIndex==-1)
			{
				for(int j=0;j<pFeeds.List.Count;j++)
				{
					ChannelLink feed=(ChannelLink)pFeeds.List[j];
					findShows(ref ownerDrawnList,feed,pManager);
				}
			}
			else if(pIndex==-3)
			{
				for(int j=0;j<pFeeds.List.Count;j++)
				{
					ChannelLink feed=(ChannelLink)pFeeds.List[j];
					if(feed.Category==pCatName)
					{
						findShows(ref ownerDrawnList,feed,pManager);
					}
				}
			}

			
			// Sorting runs after the rows are added, so the screen order follows
			// PodcastListViewComparer.
			AddItems(ownerDrawnList);
			PodcastListViewComparer comparer=new PodcastListViewComparer();
			Items.Sort(comparer);

			string end=" podcast(s) found";
			string empty="No podcast found";
			if(Items.Count>0)
			{
				// An empty list gets -1, so no row is selected and the caption says none was
				// found.
				selectedIndex=0;
				Parent.Text=Items.Count + end;
			}
			else
			{
				selectedIndex=-1;
				Parent.Text=empty;
			}
			Cursor.Current=Cursors.Default;
		}

		/// <summary>
		/// Stores each row's total height and the heights of its two sub-rows for DrawItem. Only
		/// the selected row wraps its title to the text width, because DrawItem shortens the other
		/// titles to one line. The second sub-row uses a font one point smaller. It is as tall as
		/// one line of sample text or the wrapped Msg, whichever is taller, plus 3. Example: a 14
		/// px title gives Height 15; a 12 px sample line and a 24 px Msg add 27, so Height is 42
		/// and SubItemHeight is {14, 27}.
		/// </summary>
		protected override void MeasureItem(object sender, MilaRa.Windows.Forms.MeasureItemEventArgs e)
		{
			int index=e.Index;
			Font font=Items[index].Font;
			Items[index].SubItemHeight=new int[2];
			int width=this.ClientSize.Width-24-this.vs.Width;
			Items[index].Width=width;

			PodcastShow show=(PodcastShow)Items[index].Tag;
			if(index==SelectedIndex)
			{
				SizeF titleSize=Helper.MeasureStringExtend(e.Graphics,show.Title,font,width);
				Items[index].Height=(int)(titleSize.Height)+1;
				Items[index].SubItemHeight[0]=((int)titleSize.Height);
			}
			else
			{
				SizeF titleSize=e.Graphics.MeasureString(show.Title,font);
				Items[index].Height=(int)(titleSize.Height)+1;
				Items[index].SubItemHeight[0]=((int)titleSize.Height);
			}
			
			// Temporary smaller font for the status row, disposed at the end of this method; the
			// item's own Font stays untouched.
			font=new Font(font.Name,font.Size-1,FontStyle.Regular);
			SizeF statusSize=e.Graphics.MeasureString("AHWl98%",font);
			int heightSubSecond=(int)statusSize.Height;

			statusSize=Helper.MeasureStringExtend(e.Graphics,show.Msg,font,width);
			heightSubSecond=heightSubSecond > (int)statusSize.Height ?  heightSubSecond : (int)statusSize.Height;
			this.items[index].Height+=heightSubSecond+3;

			Items[index].SubItemHeight[1]=(heightSubSecond+3);
			font.Dispose();

		}
		/// <summary>
		/// Paints one row: the highlight when selected, a state icon, the title, then either the
		/// status text or, while downloading, a progress bar with centred text. Every x position
		/// subtracts the horizontal scroll value, so all parts of a row shift together.
		/// </summary>
		protected override void DrawItem(object sender, MilaRa.Windows.Forms.DrawItemEventArgs e)
		{
			Color contentColor;
			string ImagePath="";
			Rectangle rect=e.Bounds;
			Font font=Items[e.Index].Font;
			int width=Items[e.Index].Width;
			int height=Items[e.Index].Height;
			int heightSubFirst=Items[e.Index].SubItemHeight[0];
			int heightSubSecond=Items[e.Index].SubItemHeight[1];

			if(e.State==MilaRa.Windows.Forms.DrawItemState.Selected)
			{
				SolidBrush solidBrush=new SolidBrush(SystemColors.Highlight);
				e.Graphics.FillRectangle(solidBrush,new Rectangle(rect.X,rect.Y,this.ClientSize.Width,rect.Height));
				contentColor=this.CalcTextColor(SystemColors.Highlight);
				solidBrush.Dispose();
			}
			else
			{
				contentColor=this.ForeColor;
			}
			
			SolidBrush brush=new SolidBrush(contentColor);

			PodcastShow show=(PodcastShow)Items[e.Index].Tag;

			// Stopping and Deleting share the downloading icon, and Waiting shares the paused
			// icon. Any state not listed falls to unknown.bmp.
			if(show.State==PodcastShowState.Stopped)
			{
				ImagePath=Helper.GetImageResourcePath("Stopped.bmp");
			}
			else if(show.State==PodcastShowState.Downloading
				|| show.State==PodcastShowState.Stopping
				|| show.State==PodcastShowState.Deleting)
			{
				ImagePath=Helper.GetImageResourcePath("downloading.bmp");
			}
			else if(show.State==PodcastShowState.Completed)
			{
				ImagePath=Helper.GetImageResourcePath("audioSpeaker.bmp");
			}
			else if(show.State==PodcastShowState.Paused)
			{
				ImagePath=Helper.GetImageResourcePath("paused.bmp");
			}
			else if(show.State==PodcastShowState.Waiting)
			{
				ImagePath=Helper.GetImageResourcePath("paused.bmp");
			}
			else if(show.State==PodcastShowState.Failed)
			{
				ImagePath=Helper.GetImageResourcePath("failed.bmp");
			}
			else //UnKnown
			{
				ImagePath=Helper.GetImageResourcePath("unknown.bmp");
			}

			Bitmap typeBmp=new Bitmap(Assembly.GetExecutingAssembly().GetManifestResourceStream(ImagePath));


			ImageAttributes image=new ImageAttributes();
			// Magenta pixels in the bitmaps are drawn as transparent.
			image.SetColorKey(Color.Magenta,Color.Magenta);

			Rectangle rectImage=new Rectangle(rect.Left+3-this.HScrollBar.Value,rect.Top+3,typeBmp.Width,typeBmp.Height);

			e.Graphics.DrawImage(typeBmp,rectImage,0,0,typeBmp.Width,
				typeBmp.Height,GraphicsUnit.Pixel,image);

			string title=show.Title;
			// Unselected titles are cut to fit the one-line height MeasureItem gave them. The
			// selected title is drawn whole and wraps inside its measured rectangle.
			if(e.State != MilaRa.Windows.Forms.DrawItemState.Selected)
			{
				title=Helper.ShortString(show.Title,e.Graphics,font,width);
			}
			RectangleF rectFirst=new Rectangle(rect.X+typeBmp.Width+8-this.HScrollBar.Value,rect.Top,width,heightSubFirst);
			e.Graphics.DrawString(title,font,brush,rectFirst);

			rectFirst=new Rectangle(rect.X+typeBmp.Width+8-this.HScrollBar.Value,rect.Top+heightSubFirst,width,heightSubSecond);
			font=new Font(font.Name,font.Size-1,FontStyle.Regular);
			// Only Downloading shows a bar. The other states show Msg, which is an empty string
			// for Stopping and Deleting.
			if(show.State!=PodcastShowState.Downloading)
			{
				e.Graphics.DrawString(show.Msg,font,brush,rectFirst);
			}
			else
			{
				Rectangle barRect=new Rectangle(rect.X+typeBmp.Width+8-this.HScrollBar.Value,rect.Y+heightSubFirst+2,width-3,heightSubSecond-2);
				// Fraction done: 2,621,440 of 5,242,880 bytes gives 0.5, and the size label below
				// reads 2.5M/5.0M.
				float percent=(float)show.DownloadedLength/show.Length;
				string downloaded="";
				// Same unit thresholds as PodcastShow.Msg: above 1,048,576 bytes in M, above 1024
				// in K, otherwise in plain bytes.
				if(show.Length>1048576)
				{
					float length=show.Length/1048576.0F;
					float downloadedLength=show.DownloadedLength/1048576.0F;
					downloaded=downloadedLength.ToString("F1")+"M/"+length.ToString("F1")+"M";
				}
				else if(show.Length>1024)
				{
					float length=show.Length/1024.0F;
					float downloadedLength=show.DownloadedLength/1024.0F;
					downloaded=downloadedLength.ToString("F1")+"K/"+length.ToString("F1")+"K";
				}
				else
				{
					downloaded=((float)show.DownloadedLength).ToString("F")+"B/"+((float)show.Length).ToString("F")+"B";
				}
				ProgressBar loadingBar=new ProgressBar(e.Graphics,barRect,Color.Green,Color.Yellow,show.Length);
				loadingBar.PaintProgressBar(show.DownloadedLength);
				string progress=percent.ToString("P")+" - " + downloaded;
				SizeF progressSize=e.Graphics.MeasureString(progress,font);
				int topSpan=(int)((heightSubSecond-progressSize.Height)/2);
				int leftSpan=(int)((width-progressSize.Width)/2);
				RectangleF drawString=new Rectangle(rect.X+typeBmp.Width+8+leftSpan-this.HScrollBar.Value,rect.Top+heightSubFirst+topSpan+1,(int)progressSize.Width,(int)progressSize.Height);
				e.Graphics.DrawString(progress,font,brush,drawString);
			}

			Pen p=new Pen(Color.DarkGray);
			// Separator under the row, stopping short of the vertical scroll bar when it is
			// visible.
			e.Graphics.DrawLine(p,1,rect.Top+rect.Height,this.ClientSize.Width-(this.VScrollBar.Visible ?  this.VScrollBar.Width : 2),rect.Top+rect.Height);
			p.Dispose();
			brush.Dispose();
			typeBmp.Dispose();
			font.Dispose();
		}
		#endregion
		
		#region private method
		/// <summary>
		/// Reads the feed's channel file and skips items with no enclosure. An enclosure URL the
		/// manager already knows reuses that show, so its current state and progress appear. An
		/// unknown URL becomes a new show in the UnKnown state, but only when the enclosure type is
		/// audio/mpeg.
		/// </summary>
		private void findShows(ref OwnerDrawnListItemCollection pOwnerDrawnList,ChannelLink pLink,ShowManager pManager)
		{
			Rss20Channel channel=SmartRssFile.FileToChannel(pLink.ChannelFileName,_config);	
			for(int k=0;k<channel.Items.Count;k++)
			{
				Rss20Item item=channel.Items[k];	
				if(item.Enclosure!=null)
				{
					PodcastShow show=pManager.FindShowByUrl(item.Enclosure.Url);
					if(show!=null)
					{
						OwnerDrawnListItem ownerDrawnListItem=new OwnerDrawnListItem(show);
						ownerDrawnListItem.Font=new Font(this.Font.Name,this.Font.Size,FontStyle.Regular);
						pOwnerDrawnList.Add(ownerDrawnListItem);
					}
					else
					{
						if(item.Enclosure.Type=="audio/mpeg")
						{
							show=new PodcastShow();
							show.Title=item.Title;
							show.ShowDate=item.PubDate;
							show.Length=item.Enclosure.Length;
							show.Url=item.Enclosure.Url;
							OwnerDrawnListItem ownerDrawnListItem=new OwnerDrawnListItem(show);
							ownerDrawnListItem.Font=new Font(this.Font.Name,this.Font.Size,FontStyle.Regular);
							pOwnerDrawnList.Add(ownerDrawnListItem);
						}

					}
				}
			}
		}
		#endregion

		
		#region Comparer
		/// <summary>
		/// Orders rows by the PodcastShow in each Tag: later ShowDate first, and equal dates by
		/// Title.CompareTo. This is the same rule as PodcastShowComparer.
		/// </summary>
		public class PodcastListViewComparer : IComparer
		{
			#region IComparer Members
			int IComparer.Compare(object x, object y)
			{
				PodcastShow show1=(PodcastShow)((OwnerDrawnListItem)x).Tag;
				PodcastShow show2=(PodcastShow)((OwnerDrawnListItem)y).Tag;

				if(show1.ShowDate==show2.ShowDate)
				{
					return show1.Title.CompareTo(show2.Title);
				}
				else if(show1.ShowDate>show2.ShowDate)
				{
					return -1;
				}
				else
				{
					return 1;
				}
			}

			#endregion
		}
		#endregion
	}

}
