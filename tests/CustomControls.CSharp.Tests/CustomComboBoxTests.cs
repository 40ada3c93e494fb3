/*
 * Runs CustomComboBox against a SqlServer.Listener on port 1433. xUnit creates the fixture once
 * for the class and disposes it afterwards, which stops the server and deletes its folder. The
 * fixture writes a Shop DataSet with three one-column tables to Shop.xml. Each test shows a combo
 * bound to one table, drives it through reflection, and compares Listed (items of the private list
 * box) with Stored (the rows the server holds). Only Sizes is inserted into and only Fruits is
 * deleted from, and each is used by one test, so test order does not matter.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using CustomControls;
using Xunit;

/// <summary>
/// The SQL Server stand-in on localhost:1433, started once for the tests, with a database Shop
/// whose tables each serve one test.
/// </summary>
public class SqlServerFixture : IDisposable
{
	public readonly SqlServer.Listener Server;
	/// <summary>
	/// A new GUID names the folder, so Dispose can delete all of it without touching another run's
	/// files.
	/// </summary>
	readonly string folder = Path.Combine(Path.GetTempPath(), "SqlServerTests-" + Guid.NewGuid());

	public SqlServerFixture()
	{
		var shop = new DataSet("Shop");
		foreach (string table in new[] { "Colours", "Sizes", "Fruits" })
			shop.Tables.Add(table).Columns.Add("ListValue").MaxLength = 12;
		foreach (string value in new[] { "Red", "Green", "Blue", "Grey", "Black" }) shop.Tables["Colours"].Rows.Add(value);
		foreach (string value in new[] { "S", "M", "L" }) shop.Tables["Sizes"].Rows.Add(value);
		foreach (string value in new[] { "Cherry", "Apple", "Banana" }) shop.Tables["Fruits"].Rows.Add(value);
		Directory.CreateDirectory(folder);
		// WriteSchema keeps MaxLength 12 through the server's ReadXml. Inferred columns would have
		// MaxLength -1, and the server would then announce 8000.
		shop.WriteXml(Path.Combine(folder, "Shop.xml"), XmlWriteMode.WriteSchema);
		Server = new SqlServer.Listener(folder, 1433);
		Server.Start();
	}

	public void Dispose()
	{
		Server.Stop();
		Directory.Delete(folder, true);
	}
}

/// <summary>
/// CustomComboBox on a shown form, over the stand-in: its list is read, added to and deleted from.
/// </summary>
public class CustomComboBoxTests : IClassFixture<SqlServerFixture>, IDisposable
{
	readonly SqlServer.Listener server;
	readonly Form form = new Form();

	public CustomComboBoxTests(SqlServerFixture fixture)
	{
		server = fixture.Server;
	}

	public void Dispose()
	{
		form.Dispose();
		// Closes pooled SqlClient connections, so the next test opens a fresh login.
		SqlConnection.ClearAllPools();
	}

	/// <summary>
	/// Each test gets a new class instance and so a new form. Showing the form loads the list.
	/// </summary>
	CustomComboBox Shown(string table)
	{
		var combo = new CustomComboBox { ListBoxDataSource = "Shop", ListBoxTable = table };
		form.Controls.Add(combo);
		form.Show();
		return combo;
	}

	static T Part<T>(CustomComboBox combo, string name)
	{
		return (T)typeof(CustomComboBox).GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(combo);
	}

	static string[] Listed(CustomComboBox combo)
	{
		var list = Part<ListBox>(combo, "lbxInput");
		return list.Items.Cast<object>().Select(list.GetItemText).ToArray();
	}

	string[] Stored(string table)
	{
		// Reads the server's in-memory tables directly. The sort makes the comparison ignore row
		// order, since inserted rows are appended.
		return server.Databases["Shop"].Tables[table].Rows.Cast<DataRow>().Select(r => (string)r["ListValue"]).OrderBy(v => v).ToArray();
	}

	static void Enter(CustomComboBox combo)
	{
		ControlTests.Call(combo, "ProcessDialogKey", Keys.Return);
	}

	/// <summary>Runs open, which shows a message box, and meanwhile clicks the box's button.</summary>
	static void Answer(Action open, DialogResult button)
	{
		// The message box blocks open() in a modal loop. The Forms timer still ticks there on the
		// UI thread, finds the visible modal form, stops itself and clicks the button whose text,
		// without its & mnemonic, equals the DialogResult name.
		bool answered = false;
		var timer = new Timer { Interval = 100 };
		timer.Tick += (s, e) =>
		{
			Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Modal && f.Visible);
			if (box == null) return;
			timer.Stop();
			answered = true;
			box.Controls.OfType<Button>().First(b => b.Text.Replace("&", "") == button.ToString()).PerformClick();
		};
		timer.Start();
		try { open(); }
		finally { timer.Dispose(); }
		Assert.True(answered, "no message box was shown");
	}

	[Fact]
	public void Load_FillsTheSortedListAndTheMaxLengthFromTheTable()
	{
		CustomComboBox combo = Shown("Colours");
		// The table holds Red, Green, Blue, Grey, Black in that order, so the list shows them
		// sorted.
		Assert.Equal(new[] { "Black", "Blue", "Green", "Grey", "Red" }, Listed(combo));
		Assert.Equal(12, Part<TextBox>(combo, "tbxInput").MaxLength);
	}

	[Fact]
	public void Typing_FiltersTheListAndTheArrowsAndEnterTakeAListedValue()
	{
		CustomComboBox combo = Shown("Colours");
		var text = Part<TextBox>(combo, "tbxInput");
		text.Focus();
		text.Text = "Gr";
		Assert.True(Part<ListBox>(combo, "lbxInput").Visible);
		Assert.Equal(new[] { "Green", "Grey" }, Listed(combo));

		// The three keys must end on Green. Stored staying unchanged shows that Enter on a listed
		// value inserts nothing.
		foreach (Keys key in new[] { Keys.Down, Keys.Down, Keys.Up })
			ControlTests.Call(text, "OnKeyDown", new KeyEventArgs(key));
		Enter(combo);
		Assert.Equal("Green", combo.TextBoxText);
		Assert.False(Part<ListBox>(combo, "lbxInput").Visible);
		Assert.Equal(new[] { "Black", "Blue", "Green", "Grey", "Red" }, Stored("Colours"));
	}

	[Fact]
	public void Enter_InsertsANewValueIntoTheTableAndTheList()
	{
		CustomComboBox combo = Shown("Sizes");
		combo.TextBoxText = "XL";
		Enter(combo);
		Assert.Equal(new[] { "L", "M", "S", "XL" }, Stored("Sizes"));
		Part<Button>(combo, "btnDropDownList").PerformClick();
		Assert.Equal(new[] { "L", "M", "S", "XL" }, Listed(combo));
	}

	[Fact]
	public void Enter_WithADatabaseThatFailedToLoad_KeepsTheTextAndAddsNothing()
	{
		// Missing is not among the server's databases, so the login fails with 18456 and loading
		// shows a message box, which Answer closes with OK.
		var combo = new CustomComboBox { ListBoxDataSource = "Missing", ListBoxTable = "Colours" };
		form.Controls.Add(combo);
		Answer(() => form.Show(), DialogResult.OK);
		combo.TextBoxText = "Pink";
		Enter(combo);
		Assert.Equal("Pink", combo.TextBoxText);
	}

	[Fact]
	public void RightClick_DeletesTheValueWhenAnsweredYes()
	{
		CustomComboBox combo = Shown("Fruits");
		Part<Button>(combo, "btnDropDownList").PerformClick();
		var list = Part<ListBox>(combo, "lbxInput");
		// A y of ItemHeight+2 falls in the second row, Banana. ItemHeight*3+2 falls below the
		// three items, so it selects and deletes nothing.
		var onBanana = new MouseEventArgs(MouseButtons.Right, 1, 5, list.ItemHeight + 2, 0);

		ControlTests.Call(list, "OnMouseUp", new MouseEventArgs(MouseButtons.Right, 1, 5, list.ItemHeight * 3 + 2, 0));
		Assert.Equal(-1, list.SelectedIndex);
		Assert.Equal(new[] { "Apple", "Banana", "Cherry" }, Stored("Fruits"));

		Answer(() => ControlTests.Call(list, "OnMouseUp", onBanana), DialogResult.No);
		Assert.Equal(new[] { "Apple", "Banana", "Cherry" }, Stored("Fruits"));
		Assert.Equal(new[] { "Apple", "Banana", "Cherry" }, Listed(combo));

		Answer(() => ControlTests.Call(list, "OnMouseUp", onBanana), DialogResult.Yes);
		Assert.Equal(new[] { "Apple", "Cherry" }, Stored("Fruits"));
		Assert.Equal(new[] { "Apple", "Cherry" }, Listed(combo));
	}
}
