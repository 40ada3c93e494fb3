// Stand-in for the SQL Server that CustomComboBox reads its list from (see README): a small server on
// 127.0.0.1:1433 that speaks the part of the TDS protocol System.Data.SqlClient uses for the
// control's calls. Its databases are the XML files of a folder (the file's name is the database),
// read at start with DataSet.ReadXml and kept in memory while it runs. It accepts any login and
// carries out SELECT <column> FROM <table>, INSERT INTO <table> (<column>) VALUES (@p) and
// DELETE FROM <table> WHERE <column> = @p; anything else is answered with an error.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

namespace SqlServer
{
	/// <summary>Accepts connections and serves each on its own background thread.</summary>
	public class Listener
	{
		const byte Batch = 1, Rpc = 3, Reply = 4, Attention = 6, Login = 0x10, PreLogin = 0x12;
		const int PacketSize = 4096;
		// SQL_Latin1_General_CP1_CI_AS: code page 1252, case-insensitive
		static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
		static readonly Encoding Ansi = Encoding.GetEncoding(1252), Unicode = Encoding.Unicode;
		const RegexOptions Sql = RegexOptions.IgnoreCase;

		public readonly Dictionary<string, DataSet> Databases = new Dictionary<string, DataSet>(StringComparer.OrdinalIgnoreCase);
		readonly TcpListener listener;
		readonly List<TcpClient> clients = new List<TcpClient>();

		/// <summary>Usage: SqlServer.exe [folder of database XML files; default: Databases beside the program]</summary>
		public static void Main(string[] args)
		{
			var server = new Listener(args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Databases"), 1433);
			server.Start();
			Console.WriteLine("Serving " + string.Join(", ", server.Databases.Keys) + " on 127.0.0.1:1433; Ctrl+C stops it.");
			Thread.Sleep(Timeout.Infinite);
		}

		public Listener(string folder, int port)
		{
			foreach (string file in Directory.GetFiles(folder, "*.xml"))
			{
				var database = new DataSet();
				database.ReadXml(file);
				Databases[Path.GetFileNameWithoutExtension(file)] = database;
			}
			listener = new TcpListener(IPAddress.Loopback, port);
		}

		public void Start()
		{
			listener.Start();
			new Thread(Accept) { IsBackground = true }.Start();
		}

		public void Stop()
		{
			listener.Stop();
			lock (clients) clients.ForEach(c => c.Close());
		}

		void Accept()
		{
			try
			{
				while (true)
				{
					TcpClient client = listener.AcceptTcpClient();
					lock (clients) clients.Add(client);
					new Thread(() => Serve(client)) { IsBackground = true }.Start();
				}
			}
			catch (SocketException) { } // stopped
		}

		void Serve(TcpClient client)
		{
			DataSet database = null;
			try
			{
				Stream stream = client.GetStream();
				var reader = new BinaryReader(stream);
				byte type;
				for (byte[] body; (body = Read(reader, out type)) != null; )
				{
					var reply = new BinaryWriter(new MemoryStream());
					try
					{
						if (type == PreLogin)
							// VERSION (14.0) and ENCRYPTION 2: not supported, so the client sends no TLS
							reply.Write(new byte[] { 0, 0, 11, 0, 6, 1, 0, 17, 0, 1, 0xFF, 14, 0, 0, 0, 0, 0, 2 });
						else if (type == Login)
							database = LogIn(body, reply);
						else if (type == Batch)
							Execute(database, Unicode.GetString(body, BitConverter.ToInt32(body, 0), body.Length - BitConverter.ToInt32(body, 0)), null, reply);
						else if (type == Rpc)
							Call(database, body, reply);
						else if (type == Attention)
							Done(reply, 0x20, 0);
						else
							throw new Failure(50000, "Packet type " + type + " is not served here.");
					}
					catch (Exception e) when (e is Failure || e is DataException || e is ArgumentException)
					{
						reply.BaseStream.SetLength(0);
						Error(reply, (e as Failure)?.Number ?? 50000, e.Message);
					}
					Send(stream, ((MemoryStream)reply.BaseStream).ToArray());
				}
			}
			catch (IOException) { } // the client or Stop closed the connection
			catch (ObjectDisposedException) { }
			finally
			{
				lock (clients) clients.Remove(client);
				client.Close();
			}
		}

		/// <summary>A message's body, from its packets up to the one with the end-of-message bit; null when the client has gone.</summary>
		static byte[] Read(BinaryReader reader, out byte type)
		{
			var body = new MemoryStream();
			byte[] header;
			type = 0;
			do
			{
				header = reader.ReadBytes(8);
				if (header.Length < 8) return null;
				type = header[0];
				byte[] data = reader.ReadBytes((header[2] << 8 | header[3]) - header.Length);
				body.Write(data, 0, data.Length);
			} while ((header[1] & 1) == 0);
			return body.ToArray();
		}

		static void Send(Stream stream, byte[] data)
		{
			const int chunk = PacketSize - 8;
			for (int at = 0, id = 1; at < data.Length; at += chunk, id++)
			{
				int n = Math.Min(chunk, data.Length - at), length = n + 8;
				stream.Write(new byte[] { Reply, (byte)(at + n == data.Length ? 1 : 0), (byte)(length >> 8), (byte)length, 0, 0, (byte)id, 0 }, 0, 8);
				stream.Write(data, at, n);
			}
		}

		/// <summary>LOGIN7: any user is let in to a database that is here; the database's name is at offset 68.</summary>
		DataSet LogIn(byte[] body, BinaryWriter reply)
		{
			string name = Unicode.GetString(body, BitConverter.ToUInt16(body, 68), BitConverter.ToUInt16(body, 70) * 2);
			DataSet database;
			if (!Databases.TryGetValue(name, out database))
				throw new Failure(18456, "Cannot open database \"" + name + "\" requested by the login. The login failed.");
			Token(reply, 0xE3, w => { w.Write((byte)7); w.Write((byte)Collation.Length); w.Write(Collation); w.Write((byte)0); });
			Token(reply, 0xAD, w => { w.Write((byte)1); w.Write(new byte[] { 0x74, 0, 0, 4 }); Text(w, "SqlServer", 1); w.Write(new byte[] { 14, 0, 0, 0 }); });
			Done(reply, 0, 0);
			return database;
		}

		/// <summary>RPC: sp_executesql (procedure 10) with the statement, its declaration and the named values.</summary>
		void Call(DataSet database, byte[] body, BinaryWriter reply)
		{
			var r = new BinaryReader(new MemoryStream(body));
			r.BaseStream.Position = r.ReadInt32();
			if (r.ReadUInt16() != 0xFFFF || r.ReadUInt16() != 10) throw new Failure(2812, "Only sp_executesql is served here.");
			r.ReadUInt16(); // option flags
			var values = new List<KeyValuePair<string, string>>();
			while (r.BaseStream.Position < body.Length)
			{
				string name = Unicode.GetString(r.ReadBytes(r.ReadByte() * 2));
				r.ReadByte(); // status
				byte type = r.ReadByte();
				ushort size = r.ReadUInt16();
				r.ReadBytes(Collation.Length);
				if ((type != 0xE7 && type != 0xA7) || size == 0xFFFF) throw new Failure(50000, "Parameter " + name + " is of a type not served here.");
				ushort length = r.ReadUInt16();
				values.Add(new KeyValuePair<string, string>(name, length == 0xFFFF ? null : (type == 0xE7 ? Unicode : Ansi).GetString(r.ReadBytes(length))));
			}
			Execute(database, values[0].Value, values.Skip(2).ToDictionary(p => p.Key, p => p.Value, StringComparer.OrdinalIgnoreCase), reply);
		}

		void Execute(DataSet database, string sql, Dictionary<string, string> parameters, BinaryWriter reply)
		{
			// FillSchema wraps its SELECT in SET FMTONLY ON ... OFF: the columns are answered, no rows.
			bool columnsOnly = Regex.IsMatch(sql, @"SET\s+FMTONLY\s+ON", Sql);
			sql = Regex.Replace(sql, @"SET\s+(FMTONLY|NO_BROWSETABLE)\s+(ON|OFF)\s*;?", "", Sql).Trim();
			Match m;
			lock (Databases)
			{
				if ((m = Regex.Match(sql, @"^SELECT\s+(\w+)\s+FROM\s+(\w+)$", Sql)).Success)
				{
					DataTable table = Table(database, m.Groups[2].Value);
					DataColumn column = Column(table, m.Groups[1].Value);
					reply.Write((byte)0x81); reply.Write((ushort)1); // COLMETADATA: one varchar column
					reply.Write(0); reply.Write((ushort)0x09); reply.Write((byte)0xA7);
					reply.Write((ushort)(column.MaxLength > 0 ? column.MaxLength : 8000)); reply.Write(Collation);
					Text(reply, column.ColumnName, 1);
					DataRow[] rows = columnsOnly ? new DataRow[0] : table.Select();
					foreach (DataRow row in rows)
					{
						reply.Write((byte)0xD1);
						if (row.IsNull(column)) reply.Write((ushort)0xFFFF);
						else { byte[] value = Ansi.GetBytes(row[column].ToString()); reply.Write((ushort)value.Length); reply.Write(value); }
					}
					Done(reply, (ushort)(columnsOnly ? 0 : 0x10), rows.Length);
				}
				else if ((m = Regex.Match(sql, @"^INSERT\s+INTO\s+(\w+)\s*\((\w+)\)\s*VALUES\s*\((@\w+)\)$", Sql)).Success)
				{
					DataTable table = Table(database, m.Groups[1].Value);
					DataRow row = table.NewRow();
					row[Column(table, m.Groups[2].Value)] = (object)Value(parameters, m.Groups[3].Value) ?? DBNull.Value;
					table.Rows.Add(row);
					table.AcceptChanges();
					Done(reply, 0x10, 1);
				}
				else if ((m = Regex.Match(sql, @"^DELETE\s+FROM\s+(\w+)\s+WHERE\s+(\w+)\s*=\s*(@\w+)$", Sql)).Success)
				{
					DataTable table = Table(database, m.Groups[1].Value);
					DataColumn column = Column(table, m.Groups[2].Value);
					string value = Value(parameters, m.Groups[3].Value);
					List<DataRow> rows = table.Rows.Cast<DataRow>().Where(r => string.Equals(r[column].ToString(), value, StringComparison.OrdinalIgnoreCase)).ToList();
					rows.ForEach(r => r.Delete());
					table.AcceptChanges();
					Done(reply, 0x10, rows.Count);
				}
				else
					throw new Failure(102, "Incorrect syntax: this server carries out no statement \"" + sql + "\".");
			}
		}

		static DataTable Table(DataSet database, string name) =>
			database != null && database.Tables.Contains(name) ? database.Tables[name] : throw new Failure(208, "Invalid object name '" + name + "'.");

		static DataColumn Column(DataTable table, string name) =>
			table.Columns.Contains(name) ? table.Columns[name] : throw new Failure(207, "Invalid column name '" + name + "'.");

		static string Value(Dictionary<string, string> parameters, string name) =>
			parameters != null && parameters.ContainsKey(name) ? parameters[name] : throw new Failure(137, "Must declare the scalar variable \"" + name + "\".");

		/// <summary>An error that SQL Server would give, with its number.</summary>
		class Failure : Exception
		{
			public readonly int Number;
			public Failure(int number, string message) : base(message) { Number = number; }
		}

		/// <summary>A token with a 2-byte length before its data.</summary>
		static void Token(BinaryWriter reply, byte token, Action<BinaryWriter> write)
		{
			var data = new MemoryStream();
			write(new BinaryWriter(data));
			reply.Write(token); reply.Write((ushort)data.Length); reply.Write(data.ToArray());
		}

		/// <summary>UTF-16 text after its length in characters, in a 1- or 2-byte count.</summary>
		static void Text(BinaryWriter w, string text, int countSize)
		{
			if (countSize == 1) w.Write((byte)text.Length); else w.Write((ushort)text.Length);
			w.Write(Unicode.GetBytes(text));
		}

		/// <summary>ERROR (number, state, class, message, server, procedure, line) and a DONE with the error bit.</summary>
		static void Error(BinaryWriter reply, int number, string message)
		{
			Token(reply, 0xAA, w => { w.Write(number); w.Write((byte)1); w.Write((byte)(number == 18456 ? 14 : 16)); Text(w, message, 2); Text(w, "SqlServer", 1); Text(w, "", 1); w.Write(1); });
			Done(reply, 2, 0);
		}

		/// <summary>DONE: status (0x10 count, 0x02 error, 0x20 attention), command and row count.</summary>
		static void Done(BinaryWriter reply, ushort status, long rows)
		{
			reply.Write((byte)0xFD); reply.Write(status); reply.Write((ushort)0); reply.Write(rows);
		}
	}
}
