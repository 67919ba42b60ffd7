/*
 * A DataGrid table style that gives one 40-pixel text column to each entry of a column list with a
 * non-empty visible caption, and adds itself to the given grid. resize then sets each column's
 * width from the bold header text and the longest of a sample of cell texts, using the grid's own
 * font. Both loops stop one short of the full count, so the last column entry and the last column
 * style are never handled.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Drawing;

namespace SPExcel
{
	public class TableStyle:System.Windows.Forms.DataGridTableStyle
	{
        int i;
        int n;
        DataGrid Dgrid;

        /// <summary>
        /// visible is read by the same index as columns, and an empty caption means that column
        /// gets no style at all.
        /// </summary>
        public TableStyle(int RowCount, DataGrid dg, ArrayList columns, string[] visible)
        {
            for (int k = 0; k < columns.Count - 1; k++)
            {
                System.Windows.Forms.DataGridTextBoxColumn csCol = new System.Windows.Forms.DataGridTextBoxColumn();
                if (visible[k].Length > 0)
                {
                    csCol.HeaderText = visible[k];
                    csCol.Width = 40;
                    csCol.MappingName = columns[k].ToString();
                    csCol.NullText = String.Empty;
                    GridColumnStyles.Add(csCol);
                }
            }
            dg.TableStyles.Add(this);
            Dgrid = dg;
        }

        protected override void Dispose(bool disposing)
        {
  			Dgrid = null;
            base.Dispose (disposing);
        }
	
        /// <summary>
        /// Hides the grid while measuring and shows it again once all widths are set.
        /// </summary>
        public void resize(int RowCount)
        {
            Dgrid.Hide();
            int maximum = 0;
            // At most this many non-empty cells are measured per column.
            int tempmax = 20;
            Font Chiffres = Dgrid.Font;
            Font Titres = new Font(Chiffres.Name, Chiffres.Size, FontStyle.Bold);
            Graphics g = Dgrid.CreateGraphics();

            int valeur = 0;
            for (int j = 0; j < GridColumnStyles.Count - 1; j++)
            {
                if (GridColumnStyles[j].Width != 0)
                {
                    // The header width, measured in bold, is the starting minimum for the column.
                    maximum = Convert.ToInt32(g.MeasureString(GridColumnStyles[j].HeaderText, Titres).Width);
                    if (GridColumnStyles[j].MappingName == "VisitDate")
                    {
                        int tempdate = Convert.ToInt32(g.MeasureString("01/01/2003", Chiffres).Width);
                        GridColumnStyles[j].Width = maximum + 5;
                        if (tempdate > maximum)
                        {
                            maximum = tempdate;
                        }
                    }
                    else
                    {
                        valeur = 0;
                        i = 0;
                        // Scanning ends at RowCount, once the width reaches 235, or after 20 cells
                        // that had a non-zero width.
                        while ((i < RowCount) && (maximum < 235) && (valeur < tempmax))
                        {
                            try
                            {
                                // Reads the grid cell at row i, column j, and an exception there
                                // just skips that cell.
                                int temp = Convert.ToInt32(g.MeasureString(Dgrid[i, j].ToString(), Chiffres).Width);
                                if (temp > maximum)
                                {
                                    maximum = temp;
                                }
                                if (temp > 0)
                                {
                                    valeur += 1;
                                }
                            }
                            catch
                            {
                            }
                            i += 1;
                        }

                        // Clamps the width to the range 15 to 235 before the 5-pixel margin is
                        // added. For example, a 30-pixel header with a longest cell of 60 gives a
                        // width of 65.
                        if (maximum < 15)
                        {
                            maximum = 15;
                        }
                        else if (maximum > 235)
                        {
                            maximum = 235;
                        }
                    }
                    // For the VisitDate column this replaces the width set above with the header
                    // or sample-date width plus 5.
                    GridColumnStyles[j].Width = maximum + 5;
                }
            }
        
            Dgrid.Show();
        }
    }
}
