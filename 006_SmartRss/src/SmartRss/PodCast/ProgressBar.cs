/*
 * Paints a bevelled horizontal progress bar directly onto a supplied Graphics. A full-width track
 * is drawn in the background colour, and a filled part in the value colour goes over it, with
 * width proportional to the value. Each half is a vertical gradient drawn one pixel row at a time.
 * The top half runs darker to lighter, and the bottom half runs lighter back to darker.
 */
using System;
using System.Drawing;

namespace SmartRss.PodCast
{
	public class ProgressBar
	{
		#region field
		private Color _backColor;
		private Color _valueColor;
		/// <summary>
		/// The bar draws on this Graphics but never disposes it, so PaintProgressBar must run while
		/// the caller's Graphics is still valid.
		/// </summary>
		private Graphics _graphics;
		private Rectangle _bar;
		private long _maxValue;
		#endregion
		
		#region ctor
		public ProgressBar(Graphics pGraphics,Rectangle pBar,Color pBackColor,Color pValueColor,long pMaxValue)
		{
			this._graphics=pGraphics;
			this._bar=pBar;
			this._backColor=pBackColor;
			this._valueColor=pValueColor;
			this._maxValue=pMaxValue;
		}
		#endregion
		
		#region method
		/// <summary>
		/// The filled width is the value's share of _maxValue. For example, bar width 100, value 30
		/// and maximum 120 give 0.25, so 25 pixels are filled.
		/// </summary>
		public void PaintProgressBar(long pValue)
		{
			float spanPer=(float)pValue/this._maxValue;
			int valueSpan=(int)(this._bar.Width*spanPer);
			
			HLSColor tmpBackColor=new HLSColor(this._backColor);
			Color backColor1=tmpBackColor.Darker(0.4F);
			Color backColor2=tmpBackColor.Lighter(0.4F);
			
			Color startColor=backColor1;
			Color endColor=backColor2;
			
			tmpBackColor=new HLSColor(_valueColor);		
			Color valueColor1=tmpBackColor.Darker(0.4F);
			Color valueColor2=tmpBackColor.Lighter(0.4F);
			
			Color startValueColor=valueColor1;
			Color endValueColor=valueColor2;
			
			// The integer division happens before Ceiling, so a 13 pixel bar gives 6. Rows Top to
			// Top+5 form the top gradient and the remaining 7 rows form the bottom one.
			int height=(int)Math.Ceiling((double)(this._bar.Height/2));
			
			int add=1;
			float red=backColor1.R;
			// Sets the colour step per row. The checks inside the loop stop stepping a channel
			// once it has reached its end colour.
			float redAdd=((float)backColor2.R-backColor1.R)/height;
			float green=backColor1.G;
			float greenAdd=((float)backColor2.G-backColor1.G)/height;
			float blue=backColor1.B;
			float blueAdd=((float)backColor2.B-backColor1.B)/height;

			float valuered=valueColor1.R;
			float valueredAdd=((float)valueColor2.R-valueColor1.R)/height;
			float valuegreen=valueColor1.G;
			float valuegreenAdd=((float)valueColor2.G-valueColor1.G)/height;
			float valueblue=valueColor1.B;
			float valueblueAdd=((float)valueColor2.B-valueColor1.B)/height;
			
			for(int i=this._bar.Top;i<height+this._bar.Top;i=i+add)
			{
				SolidBrush brush=new SolidBrush(Color.FromArgb((int)red,(int)green,(int)blue));
				this._graphics.FillRectangle(brush,this._bar.Left,i,this._bar.Width,1);

				if(redAdd>0 && red<backColor2.R || redAdd<0 && red>backColor2.R)
				{
					red=red+redAdd;
				}
				if(greenAdd>0 && green<backColor2.G || greenAdd<0 && green>backColor2.G)
				{
					green=green+greenAdd;
				}
				if(blueAdd>0 && blue<backColor2.B || blueAdd<0 && blue>backColor2.B)
				{
					blue=blue+blueAdd;
				}
				brush.Dispose();

				// Draws the value part over the track on the same row, using its own gradient.
				brush=new SolidBrush(Color.FromArgb((int)valuered,(int)valuegreen,(int)valueblue));
				this._graphics.FillRectangle(brush,this._bar.Left,i,valueSpan,1);
				if(valueredAdd>0 && valuered<valueColor2.R || valueredAdd<0 && valuered>valueColor2.R)
				{
					valuered=valuered+valueredAdd;
				}
				if(valuegreenAdd>0 && valuegreen<valueColor2.G || valuegreenAdd<0 && valuegreen>valueColor2.G)
				{
					valuegreen=valuegreen+valuegreenAdd;
				}
				if(valueblueAdd>0 && valueblue<valueColor2.B || valueblueAdd<0 && valueblue>valueColor2.B)
				{
					valueblue=valueblue+valueblueAdd;
				}
				brush.Dispose();
			}
			
			// Swaps the endpoints so the bottom half runs from the lighter colours back to the
			// darker ones.
			backColor1=endColor;
			backColor2=startColor;
			valueColor1=endValueColor;
			valueColor2=startValueColor;

			red=backColor1.R;
			redAdd=((float)backColor2.R-backColor1.R)/height;
			green=backColor1.G;
			greenAdd=((float)backColor2.G-backColor1.G)/height;
			blue=backColor1.B;
			blueAdd=((float)backColor2.B-backColor1.B)/height;

			valuered=valueColor1.R;
			valueredAdd=((float)valueColor2.R-valueColor1.R)/height;
			valuegreen=valueColor1.G;
			valuegreenAdd=((float)valueColor2.G-valueColor1.G)/height;
			valueblue=valueColor1.B;
			valueblueAdd=((float)valueColor2.B-valueColor1.B)/height;

			for(int i=this._bar.Top+height;i<this._bar.Bottom;i=i+add)
			{			
				SolidBrush brush=new SolidBrush(Color.FromArgb((int)red,(int)green,(int)blue));
				this._graphics.FillRectangle(brush,this._bar.Left,i,this._bar.Width,1);
				if(redAdd>0 && red<backColor2.R || redAdd<0 && red>backColor2.R)
				{
					red=red+redAdd;
				}
				if(greenAdd>0 && green<backColor2.G || greenAdd<0 && green>backColor2.G)
				{
					green=green+greenAdd;
				}
				if(blueAdd>0 && blue<backColor2.B || blueAdd<0 && blue>backColor2.B)
				{
					blue=blue+blueAdd;
				}

				brush.Dispose();

				brush=new SolidBrush(Color.FromArgb((int)valuered,(int)valuegreen,(int)valueblue));
				this._graphics.FillRectangle(brush,this._bar.Left,i,valueSpan,1);
				if(valueredAdd>0 && valuered<valueColor2.R || valueredAdd<0 && valuered>valueColor2.R)
				{
					valuered=valuered+valueredAdd;
				}
				if(valuegreenAdd>0 && valuegreen<valueColor2.G || valuegreenAdd<0 && valuegreen>valueColor2.G)
				{
					valuegreen=valuegreen+valuegreenAdd;
				}
				if(valueblueAdd>0 && valueblue<valueColor2.B || valueblueAdd<0 && valueblue>valueColor2.B)
				{
					valueblue=valueblue+valueblueAdd;
				}
				brush.Dispose();

			}
			
		}
		#endregion
	}
}
