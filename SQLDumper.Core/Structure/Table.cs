/*
 * Describes a table or view with its owner, name, ID and column list, plus dump options such as
 * Checked, Top and NumberOfRowsToDump. Owner and Name are stored in the form produced by
 * Filter.SetBrackets, and BigName joins them as the key that Find.Table compares. Columns are
 * added through AddColumn, which also raises the table-level identity flag.
 */
using System;
using System.Collections.Generic;
using Bririvo.Utilities;
using SQLDumper.Core.Helpers;
using SQLDumper.Core.Commons;
namespace SQLDumper.Core.Structure
{
	public class Table
	{
		private string owner, name;

		/// <summary>
		/// Leaves Columns null, so AddColumn and FindColumn throw on this instance. Find.Table
		/// returns a Table like this when nothing matches.
		/// </summary>
		public Table() { }

		public Table(long id, string name, bool useBrackets)
		{
			// UseBrackets is assigned first because the Name and Owner setters read it.
			UseBrackets = useBrackets;
			ID = id;
			Name = name;
			Columns = new List<Column>();
		}

		public Table(long id, string owner, string name, bool useBrackets)
		{
			UseBrackets = useBrackets;
			ID = id;
			Name = name;
			Owner = owner;
			Columns = new List<Column>();
		}

		public bool UseBrackets { get; set; }

		public List<Column> Columns { get; set; }

		public bool IsIdentity { get; set; }

		public long ID { get; set; }

		/// <summary>
		/// With the three-argument constructor, Owner stays null, so BigName becomes "." followed
		/// by the name, for example ".[Users]".
		/// </summary>
		public string BigName {
			get { return Owner + "." + Name; }
		}

		public string Owner {
			get {
				return owner;
			}
			set {
				owner = Filter.SetBrackets(value, UseBrackets);
			}
		}

		public string Name {
			get {
				return name;
			}
			set {
				name = Filter.SetBrackets(value, UseBrackets);
			}
		}

		public bool Checked { get; set; }

		public int Top { get; set; }

		public Types.TableType Type { get; set; }

		public long NumberOfRowsToDump { get; set; }

		/// <summary>
		/// Place of the table in the dependency order (referenced tables first).
		/// </summary>
		public long OrderId { get; set; }

		public void AddColumn(string columnName, int orderId, string type, string constraintType, bool isIdentity, string collation)
		{
			Column c = null;

			//If IsIdentity value = false and also 1 or 'true' at Database, then true.
			IsIdentity = isIdentity | IsIdentity;

			// Each column gets its own isIdentity value, not the combined table flag, and inherits
			// the table's UseBrackets.
			c = new Column(orderId, columnName, type, constraintType, isIdentity, UseBrackets, collation);
			Columns.Add(c);
		}

		public Column FindColumn(string columnName)
		{
			int i = 0;
			Column f = null;

			for (i = 1; i <= Columns.Count; i++) {
				f = Columns[i - 1];
				// The search name is bracketed the same way as the stored names. With UseBrackets
				// true, "Id" becomes "[Id]" and matches the stored "[Id]". The first match wins,
				// and no match returns an empty Column.
				if (f.Name == Filter.SetBrackets(columnName, UseBrackets)) {
					return f;
				}
			}
			return new Column();
		}
	}
}
