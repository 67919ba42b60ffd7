using System;
using System.Data;
using System.IO;
using System.Text;

namespace SPExcel
{
	/// <summary>
	/// Lit et écrit une feuille au format csv séparé par des ';'. Toutes les colonnes sont des chaînes.
	/// </summary>
	public class CSVDataAdapter
	{
		private string path;
		private bool headers;
		private string[] lines;

		/// <summary>
		/// Lit le fichier tout de suite : lève une exception si le fichier ne peut pas être lu.
		/// </summary>
		public CSVDataAdapter(string path, bool headers)
		{
			this.path = path;
			this.headers = headers;
			this.lines = File.ReadAllLines(path);
		}

		/// <summary>
		/// Crée la table tableName dans ds avec les lignes du fichier ; les lignes restent à l'état Added.
		/// </summary>
		public int Fill(DataSet ds, string tableName)
		{
			DataTable table = new DataTable(tableName);
			int cols = 0;
			foreach(string line in lines)
				cols = Math.Max(cols, line.Split(';').Length);
			string[] names = (headers && lines.Length > 0) ? lines[0].Split(';') : new string[0];
			for(int i = 0; i < cols; i++)
			{
				string name = i < names.Length ? names[i].Trim() : "";
				// Un nom vide ou en double prend un nom fabriqué, comme sans entête.
				if(name.Length == 0 || table.Columns.Contains(name))
					name = "Column" + (i + 1);
				table.Columns.Add(name, typeof(string));
			}
			for(int l = (headers ? 1 : 0); l < lines.Length; l++)
			{
				string[] cells = new string[cols];
				string[] read = lines[l].Split(';');
				for(int i = 0; i < cols; i++)
					cells[i] = i < read.Length ? read[i] : "";
				table.Rows.Add(cells);
			}
			ds.Tables.Add(table);
			return table.Rows.Count;
		}

		/// <summary>
		/// Réécrit tout le fichier depuis la table tableName (entête d'abord si le fichier en a une).
		/// </summary>
		public int Update(DataSet ds, string tableName)
		{
			DataTable table = ds.Tables[tableName];
			StringBuilder sb = new StringBuilder();
			string[] cells = new string[table.Columns.Count];
			if(headers)
			{
				for(int i = 0; i < cells.Length; i++)
					cells[i] = table.Columns[i].ColumnName;
				sb.Append(String.Join(";", cells)).Append("\r\n");
			}
			int count = 0;
			foreach(DataRow row in table.Rows)
			{
				if(row.RowState == DataRowState.Deleted) continue;
				for(int i = 0; i < cells.Length; i++)
					cells[i] = Convert.ToString(row[i]);
				sb.Append(String.Join(";", cells)).Append("\r\n");
				count++;
			}
			File.WriteAllText(path, sb.ToString());
			return count;
		}
	}
}
