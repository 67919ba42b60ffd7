/*
 * Holds static references to the forms, the log paging state and the text drawer. It also fills
 * the log panel from SH.LogNode, ten entries per page, newest first.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;

namespace Sanktrum.Shared
{
	public class ShGui
	{
		public static String    Tmp_String;
		public static loginFrm  pLoginFrm;
		public static buildFrm  pBuildFrm;
		public static msgForm   pMsgFrm;
		public static minimapFrm pMinimapFrm;
		public static drawFrm   pDrawFrm;
		public static BtnUnitBuild[] BuildInfo;
		public static int PageIndex;
		public static int PageItemIndex;

		public static TextDrawerHolder TextHolder = new TextDrawerHolder();
        
		static ShGui()
		{
			ShGui.BuildInfo = new BtnUnitBuild[16];
		}

		/// <summary>
		/// Recursive flood fill over the eight neighbours of each pixel, replacing the pixel's
		/// original colour with c. The c1 != c check stops the recursion when the new colour equals
		/// the old one.
		/// </summary>
		public static void Fill(Bitmap b, int x, int y, Color c)
		{
			Color oldcolor = b.GetPixel(x, y);
			
			b.SetPixel(x, y, c);
			for(int i = x-1; i <= x+1; i++)
				for(int j = y-1; j <= y+1; j++)
				{
					Color c1 = b.GetPixel(i, j);
					if(c1 == oldcolor && c1 != c)
						Fill(b, i, j, c);
				}

		}


		public static void FillLog()
		{
			if(pDrawFrm.btnMsg.Down)
			{
				XmlNodeList nl = SH.LogNode.ChildNodes;
		
				pDrawFrm.log_details.Text = "";
                // Page count rounds up: with 25 entries, pagescount is 2 and the remainder j is 5,
                // so the label reads "1/3". j is reused afterwards as the row counter.
                int pagescount = nl.Count/10;
                int j = nl.Count - (pagescount)*10;

                pDrawFrm.lblPages.Text = (PageIndex+1).ToString()+"/"+(pagescount + (j>0 ? 1 : 0));

				
				// Page 0 starts at the newest entry. With 25 entries, page 0 shows indexes 24 to
				// 15, page 1 shows 14 to 5, and page 2 shows 4 to 0 with its last five rows
				// hidden.
				int i = nl.Count - (PageIndex)*10 - 1;
		
				int n = 0;
				if(i-10 > 0)
					n = i-10;
				else
					n = 0;

				for(j = 0; j < 10; j++)
				{
					LogLine l = new LogLine();
					if(i >= n)
					{
						XmlElement xe = (XmlElement)nl.Item(i--);
						l.mt = xe.GetAttribute("type");
						l.msg = xe.GetAttribute("msg");
						l.dt = xe.GetAttribute("dt");
						l.x = Convert.ToUInt16(xe.GetAttribute("x"));
						l.y = Convert.ToUInt16(xe.GetAttribute("y"));
						l.id = Convert.ToUInt32(xe.GetAttribute("id"));
					
						// Letters are blue-violet. Notices with both coordinates above zero get
						// the combat icon. Other types without both coordinates show as black
						// notices, and with them, attacks are green and everything else is red.
						if(l.mt == MessageType.MSG_MESSAGE.ToString())
						{
							pDrawFrm.log_btns[j].Image = pDrawFrm.log_btn_letter;
							pDrawFrm.log_lbls[j].ForeColor = Color.BlueViolet;
						}
						else if(l.mt == MessageType.MSG_NOTICE.ToString() || l.mt == MessageType.MSG_NONE.ToString())
						{
							if(l.x > 0 && l.y > 0)
								pDrawFrm.log_btns[j].Image = pDrawFrm.log_btn_combat;
							else
								pDrawFrm.log_btns[j].Image = pDrawFrm.log_btn_notice;

							pDrawFrm.log_lbls[j].ForeColor = Color.Black;
						}
						else
						{
							if(l.x == 0 || l.y == 0)
							{
								pDrawFrm.log_btns[j].Image = pDrawFrm.log_btn_notice;
								pDrawFrm.log_lbls[j].ForeColor = Color.Black;
							}
							else
							{
								if(l.mt == MessageType.MSG_COMBAT_ATTACK.ToString())
									pDrawFrm.log_lbls[j].ForeColor = Color.Green;
								else
									pDrawFrm.log_lbls[j].ForeColor = Color.Red;
								pDrawFrm.log_btns[j].Image = pDrawFrm.log_btn_combat;
							}
						}
						pDrawFrm.log_lbls[j].Visible = true;
						pDrawFrm.log_btns[j].Visible = true;
						pDrawFrm.log_lbls[j].Text = l.dt + " " + l.msg;
						pDrawFrm.log_lbls[j].Invalidate();

						if(ShGui.PageItemIndex == j)
						{
							pDrawFrm.log_lbls[j].Selected = true;
							pDrawFrm.log_details.Text = pDrawFrm.log_lbls[j].Text;
						}
						else if(pDrawFrm.log_lbls[j].Selected)
							pDrawFrm.log_lbls[j].Selected = false;
					}
					else //No data
					{
						pDrawFrm.log_lbls[j].Text = "";
						pDrawFrm.log_lbls[j].Visible = false;
						pDrawFrm.log_btns[j].Visible = false;
						l = null;
					}
					pDrawFrm.log_lines[j] = l;
				}
			}
		}
	}
}
