/*
 * Drives Windows Forms controls by calling their protected members through reflection rather than
 * through real window messages, then checks return values, raised events or the pixels drawn into
 * a bitmap. Call is the shared entry point, and CustomComboBoxTests uses it as well. Key feeds
 * keyboard messages to NumbersOnlyTextBox. Draw and DarkPixels paint a menu item and then count
 * the dark pixels in a region to tell whether anything was drawn there. The assembly attribute
 * turns off parallel runs for every test class in the assembly.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using CustomControls;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

public class ControlTests
{
	const int WM_KEYDOWN = 256, WM_CHAR = 258;

	/// <summary>
	/// Searches from the runtime type up through each base type. DeclaredOnly limits each lookup to
	/// that class's own methods, so an override in a derived class is found before the base one.
	/// Exceptions thrown by the invoked method arrive wrapped in TargetInvocationException.
	/// </summary>
	internal static object Call(object target, string method, params object[] args)
	{
		for (Type t = target.GetType(); t != null; t = t.BaseType)
		{
			MethodInfo m = t.GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.DeclaredOnly);
			if (m != null) return m.Invoke(target, args);
		}
		throw new MissingMethodException(method);
	}

	/// <summary>
	/// Builds a Message with no window handle and the key code as WParam. True means the box
	/// handled, and so refused, the key.
	/// </summary>
	static bool Key(NumbersOnlyTextBox box, int msg, int key)
	{
		try
		{
			return (bool)Call(box, "ProcessKeyEventArgs", Message.Create(IntPtr.Zero, msg, (IntPtr)key, IntPtr.Zero));
		}
		catch (TargetInvocationException e) when (e.InnerException is EntryPointNotFoundException)
		{
			// Reached MessageBeep, which needs Windows' user32.dll: the key was refused.
			return true;
		}
	}

	[Fact]
	public void NumbersOnlyTextBox_PassesDigitsAndRefusesOtherKeys()
	{
		var box = new NumbersOnlyTextBox();
		string pressed = "";
		box.KeyPress += (s, e) => pressed += e.KeyChar;

		// '5' and backspace (8) pass and reach KeyPress, so pressed ends as "5\b". The refused
		// characters never raise KeyPress.
		Assert.False(Key(box, WM_CHAR, '5'));
		Assert.False(Key(box, WM_CHAR, 8));
		Assert.False(Key(box, WM_KEYDOWN, (int)Keys.Left));
		Assert.False(Key(box, WM_KEYDOWN, (int)Keys.Delete));
		Assert.True(Key(box, WM_KEYDOWN, (int)Keys.A));
		Assert.True(Key(box, WM_CHAR, 'a'));
		// '#' (35) and '(' (40) have the same codes as Keys.End and Keys.Down, so these lines
		// check that a WM_CHAR is refused even when its code matches a navigation key.
		Assert.True(Key(box, WM_CHAR, '#'));
		Assert.True(Key(box, WM_CHAR, '('));
		Assert.Equal("5\b", pressed);
	}

	/// <summary>
	/// Measures first so the draw rectangle gets the item's own height. The bitmap is 40 pixels
	/// tall, so any taller item is clipped.
	/// </summary>
	static Bitmap Draw(MenuItem item, DrawItemState state, out int height)
	{
		var bitmap = new Bitmap(220, 40);
		using (Graphics g = Graphics.FromImage(bitmap))
		{
			var measure = new MeasureItemEventArgs(g, 0);
			Call(item, "OnMeasureItem", measure);
			height = measure.ItemHeight;
			Call(item, "OnDrawItem", new DrawItemEventArgs(g, SystemInformation.MenuFont, new Rectangle(0, 0, 220, height), 0, state));
		}
		return bitmap;
	}

	/// <summary>
	/// Counts over columns fromX to toX-1 and rows 0 to height-1. A brightness below 0.4 is taken
	/// as ink.
	/// </summary>
	static int DarkPixels(Bitmap bitmap, int fromX, int toX, int height)
	{
		int count = 0;
		for (int x = fromX; x < toX; x++)
			for (int y = 0; y < height; y++)
				if (bitmap.GetPixel(x, y).GetBrightness() < 0.4) count++;
		return count;
	}

	/// <summary>
	/// Nests the item under a top-level "File" item inside a CustomMenu, so the item is drawn as a
	/// drop-down entry.
	/// </summary>
	static MenuItem DropDownItem(string text)
	{
		var menu = new CustomMenu();
		var top = new CustomMenuItem { Text = "File" };
		var item = new CustomMenuItem { Text = text };
		menu.MenuItems.Add(top);
		top.MenuItems.Add(item);
		return item;
	}

	[Fact]
	public void CustomMenuItem_MeasuresAndDrawsItselfInTheMenusColours()
	{
		MenuItem item = DropDownItem("Save");
		item.Shortcut = Shortcut.CtrlS;
		item.Checked = true;
		int height;
		Bitmap plain = Draw(item, DrawItemState.None, out height);
		// For example, a 16-pixel small icon gives a margin of 21. Column 0 must lie in the left
		// margin and column margin+2 just past it; row height-1 holds no text.
		int margin = SystemInformation.SmallIconSize.Width + 5;

		Assert.Equal(SystemInformation.MenuHeight + 4, height);
		Assert.Equal(CustomMenu.leftmargincolor.ToArgb(), plain.GetPixel(0, height - 1).ToArgb());
		Assert.Equal(CustomMenu.backgroundcolor.ToArgb(), plain.GetPixel(margin + 2, height - 1).ToArgb());
		Assert.True(DarkPixels(plain, 0, margin, height) > 0, "check mark");
		Assert.True(DarkPixels(plain, margin, 110, height) > 0, "text");
		Assert.True(DarkPixels(plain, 130, 220, height) > 0, "shortcut text");

		Bitmap selected = Draw(item, DrawItemState.Selected, out height);
		Assert.Equal(CustomMenu.selectionbordercolor.ToArgb(), selected.GetPixel(0, 0).ToArgb());
		// Rows 1 and height-2 lie just inside the selection border.
		Color top = selected.GetPixel(100, 1), bottom = selected.GetPixel(100, height - 2);
		Assert.True(top.GetBrightness() > bottom.GetBrightness(), "gradient from start to end");
	}

	static string ShortcutText(MenuItem item)
	{
		// The private shortcuttext field is read only after a measure and draw pass.
		Draw(item, DrawItemState.None, out int height);
		return (string)typeof(CustomMenuItem).GetField("shortcuttext", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(item);
	}

	[Fact]
	public void CustomMenuItem_ShortcutTextAndHelpItem()
	{
		MenuItem item = DropDownItem("Edit");
		item.Shortcut = Shortcut.CtrlDel;
		Assert.Equal("Ctrl+Del", ShortcutText(item));
		item.Shortcut = Shortcut.F5;
		Assert.Equal("F5", ShortcutText(item));
		item.Shortcut = Shortcut.None;
		Assert.Equal("", ShortcutText(item));

		Bitmap help = Draw(DropDownItem("Help"), DrawItemState.None, out int height);
		Assert.True(DarkPixels(help, 32, 110, height) > 0, "a drop-down Help item keeps its text");
	}

	[Fact]
	public void CustomStatusBar_HandsThePaintingToThePanel()
	{
		var bar = new CustomStatusBar { ShowPanels = true };
		var panel = new CustomStatusBarPanel { Text = "Ready" };
		bar.Panels.Add(panel);
		var bitmap = new Bitmap(100, 22);
		using (Graphics g = Graphics.FromImage(bitmap))
		{
			// Clearing to black ensures that unpainted pixels cannot match either expected colour.
			g.Clear(Color.Black);
			Call(bar, "OnDrawItem", new StatusBarDrawItemEventArgs(g, bar.Font, new Rectangle(0, 0, 100, 22), 0, DrawItemState.None, panel));
		}
		Assert.Equal(SystemColors.ControlDark.ToArgb(), bitmap.GetPixel(0, 10).ToArgb());
		Assert.Equal(CustomStatusBarPanel.statusbarpanelbackgroundcolor.ToArgb(), bitmap.GetPixel(90, 11).ToArgb());
		Assert.True(DarkPixels(bitmap, 1, 60, 21) > 0, "text");
	}
}
