/*
 * Shows the items of one feed channel as an owner-drawn list with two lines per item, author above
 * title. Each row has a read or unread icon and, when the item has a podcast show or an audio/mpeg
 * enclosure, a status icon below it. AddChannel builds one list entry per Rss20Item, keeping the
 * item in Tag with its own bold or regular font. MeasureItem computes each entry's width and line
 * heights once and caches them; DrawItem then paints from those cached values. The ShowManager
 * passed in is asked for the podcast state of an item on every paint.
 */
using System;
using System.Drawing; 
using System.Drawing.Imaging; 
using System.Windows.Forms;  
using MilaRa.Windows.Forms;
using SmartRss.PodCast;
using System.Reflection;
namespace SmartRss
{
    public class RssChannelView: OwnerDrawnList
	{
		private Rss20Channel _theChannel;
        private bool _wrapText = false;
        private ShowManager _showManager;
        /// <summary>
        /// The read and unread icons are loaded once from embedded resources and freed in Dispose;
        /// the status icons in DrawItem are loaded and disposed on each paint instead.
        /// </summary>
        private Bitmap bmpNew = new Bitmap(Assembly.GetExecutingAssembly().GetManifestResourceStream(Helper.GetImageResourcePath("unread.bmp")));
        private Bitmap bmpRead = new Bitmap(Assembly.GetExecutingAssembly().GetManifestResourceStream(Helper.GetImageResourcePath("read.bmp")));
        private System.Drawing.Imaging.ImageAttributes ia = new System.Drawing.Imaging.ImageAttributes(); 

        public RssChannelView(ShowManager pManager){
            // Makes magenta pixels transparent in every bitmap drawn with ia.
            this.ia.SetColorKey(Color.Magenta,Color.Magenta);
            this._showManager = pManager;
        }
		
        /// <summary>
        /// The per-entry fonts created in AddChannel are disposed only here, when the view is
        /// finalized.
        /// </summary>
        ~RssChannelView() {
            for(int i = 0; i < this.items.Count; i++){
                items[i].Font.Dispose();
            }
        }
        protected override void Dispose(bool disposing) {
            base.Dispose (disposing);
            this.bmpNew.Dispose();
            this.bmpRead.Dispose();
        }
		public Rss20Channel TheChannel {
			get{ 
				return _theChannel;
			}
			set{
				_theChannel = value;
			}
		}

        public bool WrapText {
            get { 
                return _wrapText; 
            }
            set { 
                _wrapText = value; 
            }
        }
		/// <summary>
		/// Appends the channel contents to this view.
		/// </summary>
		/// <param name="channel">The new contents to be appended.</param>
        public void AddChannel( Rss20Channel channel ,bool newItemsOnly) {
			// Store this channel's contents
			_theChannel = channel;

			// for each item, create a list item and load it with the pertinent information
            OwnerDrawnListItemCollection itemList = new OwnerDrawnListItemCollection();
			for(int i=0;i<channel.Items.Count;i++)
			{
				Rss20Item currentItem = channel.Items[i];
                // if selected, only display new items, otherwise get all
                if (newItemsOnly && currentItem.IsRead==true)
                    continue;
				// The fallback is written into the Rss20Item itself, so the channel object the
				// caller holds also sees the changed Author.
				if(currentItem.Author =="") {
					// if we don't have an item-specific author, check the web master for 
					// a channel-specific one, and use that, otherwise, use the channel title
					if(channel.WebMaster != "") {
						currentItem.Author = channel.WebMaster;
					} else {
						currentItem.Author = channel.Title;						
					}
				}
                Font theFont;
                if(currentItem.IsRead==false) {
                    // Unread items get a bold copy of the view's font. Each entry owns a separate
                    // Font object.
                    theFont = new Font(Font.Name,Font.Size,FontStyle.Bold);
                }else{
                    theFont = new Font(Font.Name,Font.Size,FontStyle.Regular);
                }
                OwnerDrawnListItem titleItem = new OwnerDrawnListItem(currentItem);
                // Index holds the item's position in channel.Items, not its place in the list.
                // With newItemsOnly set and items 0 and 1 already read, the first entry carries
                // Index 2.
                titleItem.Index = i;
                titleItem.Font = theFont;
                itemList.Add(titleItem);
            }

            this.AddItems(itemList);
            
        }
        protected override void MeasureItem(object sender, MilaRa.Windows.Forms.MeasureItemEventArgs e) {
            int Index = e.Index;
            // A zero Width marks an entry as not yet measured. Once set, the sizes are kept, so
            // changing WrapText or resizing the view does not remeasure existing entries unless
            // Width is reset to 0.
            if(Items[Index].Width==0) {
                Items[Index].Width = this.ClientSize.Width-24-vs.Width;
                Rss20Item item = (Rss20Item)Items[Index].Tag;

                if(_wrapText == true) {
                    SizeF authorSize = Helper.MeasureStringExtend(e.Graphics,item.DisplayAuthor,Items[Index].Font,Items[Index].Width);
                    SizeF titleSize = Helper.MeasureStringExtend(e.Graphics,item.Title,Items[Index].Font,Items[Index].Width);
                    Items[Index].SubItemHeight = new int[2];
                    Items[Index].SubItemHeight[0] = (int)authorSize.Height;
                    // Wrapped mode: the title line is at least 20 px and the two heights are
                    // added, so author 14 and title 14 give 14 + 20 = 34.
                    Items[Index].SubItemHeight[1] = (int)((titleSize.Height)>20?(titleSize.Height):20);
                    Items[Index].Height = (Items[Index].SubItemHeight[0] + Items[Index].SubItemHeight[1]);

                } else {
                    // calc the height needed to display the title, favicon, and moddate
                    SizeF titleSize = e.Graphics.MeasureString(item.DisplayAuthor,Items[Index].Font);
                    int authorHeight = (int)titleSize.Height;
                    titleSize = e.Graphics.MeasureString(item.Title,Items[Index].Font);
                    int titleHeight = (int)titleSize.Height;
                    Items[Index].SubItemHeight = new int[2];
                    Items[Index].SubItemHeight[0] = authorHeight;
                    Items[Index].SubItemHeight[1] = (titleHeight>16?titleHeight:16) ;
                    // Unwrapped mode: twice the taller line plus 4, so author 13 and title 15 give
                    // 15 * 2 + 4 = 34. The stored title height is at least 16 even when the row
                    // height uses the measured value.
                    Items[Index].Height = ((authorHeight>titleHeight?authorHeight:titleHeight)*2)+4 ; // 2 px for top + bottom margins
                }
            }

        }
        protected override void DrawItem(object sender, MilaRa.Windows.Forms.DrawItemEventArgs e) {
            Rectangle r = e.Bounds;
            Font theFont = Items[e.Index].Font;
            int theWidth = Items[e.Index].Width;
            // These are the line heights cached by MeasureItem, so an entry must be measured
            // before it is drawn.
            int authorHeight = Items[e.Index].SubItemHeight[0];
            int titleHeight = Items[e.Index].SubItemHeight[1];
            Color theColor;
            Rectangle newRect;
            
            // A selected row is filled across the full client width, and CalcTextColor derives its
            // text color from the highlight color.
            if(e.State == MilaRa.Windows.Forms.DrawItemState.Selected){
                SolidBrush hlBrush = new SolidBrush(SystemColors.Highlight);
                e.Graphics.FillRectangle(hlBrush,new Rectangle(r.X,r.Y,ClientSize.Width,r.Height));
                theColor = CalcTextColor(SystemColors.Highlight);
                hlBrush.Dispose();
            }else{
                theColor = ForeColor;
            }

            Brush b = new SolidBrush(theColor);
            Rss20Item item = (Rss20Item) Items[e.Index].Tag;
			
            Bitmap drawImage;
            //new rss icon
            if (item.IsRead==false) {
                drawImage = bmpNew;
            }else{
                drawImage = bmpRead;
            }
            
            // Every x position subtracts the horizontal scroll value so that icons and text move
            // with horizontal scrolling.
            newRect = new Rectangle( r.Left+3-HScrollBar.Value,
                r.Top+3,
                drawImage.Width,
                drawImage.Height);

            e.Graphics.DrawImage(drawImage,newRect, 0,0,drawImage.Width,drawImage.Height, System.Drawing.GraphicsUnit.Pixel,ia);
            int iconWidth = drawImage.Width;

            // A show known to the ShowManager takes precedence; an audio/mpeg enclosure without a
            // show gets the unknown icon.
            PodcastShow show = _showManager.FindShowByRssItem(item);
            string imageName;
            if(show!=null) {
                // The status icon sits under the read icon, level with the title line.
                newRect = new Rectangle( r.Left+3-HScrollBar.Value,
                    r.Top+3+authorHeight,
                    16,16);

                // Downloading, Stopping and Deleting share one icon, as do Paused and Waiting; any
                // other state uses unknown.bmp.
                switch(show.State) {
                    case PodcastShowState.Stopped: {
                        imageName = Helper.GetImageResourcePath("Stopped.bmp");
                        break;
                    }
                    case PodcastShowState.Downloading: 
                    case PodcastShowState.Stopping:
                    case PodcastShowState.Deleting:{
                        imageName = Helper.GetImageResourcePath("downloading.bmp");
                        break;
                    }
                    case PodcastShowState.Completed: {
                        imageName = Helper.GetImageResourcePath("audioSpeaker.bmp");
                        break;
                    }
                    case PodcastShowState.Paused: {
                        imageName = Helper.GetImageResourcePath("paused.bmp");
                        break;
                    }
                    case PodcastShowState.Waiting: {
                        imageName = Helper.GetImageResourcePath("paused.bmp");
                        break;
                    }
                    case PodcastShowState.Failed: {
                        imageName = Helper.GetImageResourcePath("failed.bmp");
                        break;
                    }
                    default: {
                        imageName = Helper.GetImageResourcePath("unknown.bmp");
                        break;
                    }
                }
                drawImage = new Bitmap(Assembly.GetExecutingAssembly().GetManifestResourceStream(imageName));
                e.Graphics.DrawImage(drawImage,newRect, 0,0,16,16, System.Drawing.GraphicsUnit.Pixel,ia);
                drawImage.Dispose();
            }else if(item.Enclosure!= null && item.Enclosure.Type == "audio/mpeg"){
                newRect = new Rectangle( r.Left+3-HScrollBar.Value,
                    r.Top+3+authorHeight,
                    16,16);
                drawImage = new Bitmap(Assembly.GetExecutingAssembly().GetManifestResourceStream(Helper.GetImageResourcePath("unknown.bmp")));
                e.Graphics.DrawImage(drawImage,newRect, 0,0,16,16, System.Drawing.GraphicsUnit.Pixel,ia);
                drawImage.Dispose();
            }
            string displayText = item.DisplayAuthor;
            // Without wrapping, Helper.ShortString shortens the text to fit theWidth; with
            // wrapping, DrawString wraps it inside the rectangle of the height measured earlier.
            if(this._wrapText == false) {
                displayText = Helper.ShortString(displayText,e.Graphics,theFont, theWidth);
            }
            // Text starts 8 px right of the read icon.
            RectangleF drawTextRect = new Rectangle(r.X+iconWidth+8-HScrollBar.Value,r.Top,theWidth,authorHeight);
            e.Graphics.DrawString(displayText,theFont,b,drawTextRect);
            displayText = item.Title;
            if(this._wrapText == false) {
                displayText = Helper.ShortString(displayText,e.Graphics,theFont, theWidth);
            }
            drawTextRect = new Rectangle(r.X+iconWidth+8-HScrollBar.Value,r.Top+authorHeight,theWidth,titleHeight);
            e.Graphics.DrawString(displayText,theFont,b,drawTextRect);

            Pen p = new Pen(Color.DarkGray);
            // A separator line runs along the row's bottom edge. It ends the vertical scrollbar's
            // width short of the right edge when the scrollbar shows, or at 2 px otherwise.
            e.Graphics.DrawLine(p,1,r.Top+r.Height,ClientSize.Width-(VScrollBar.Visible?VScrollBar.Width:2),r.Top+r.Height);

            p.Dispose();

            b.Dispose();

        }
        
    }
}
