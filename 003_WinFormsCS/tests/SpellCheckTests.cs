/*
 * These tests drive the spell-check dialog end to end. Run opens Form1 with given text, clicks its
 * Spell Check button and uses a one-shot Application.Idle handler to hand the open
 * UltimateSpellDialog to a test's driver. The driver asserts on dialog controls and must finish
 * with OK or Cancel. A driver exception is stored, the dialog is cancelled, and the exception is
 * rethrown once the click returns. Parallel runs are disabled because tests share the process
 * working directory, Application.OpenForms and a dictionary file that one test edits and restores.
 * UserClick sends real pointer events through X11 XTest rather than raising Click directly.
 */
using System;
using System.IO;
using System.Drawing;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using WinFormsCS;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace WinFormsCS.Tests
{
	public class SpellCheckTests
	{
		// The program reads ..\..\UltimateSpellInclude from its working directory, src/bin/Debug.
		static SpellCheckTests()
		{
			// The path is built from this source file's folder, so it holds whatever the current
			// directory is when the tests start. AddToDictionaryAppendsAndReloads also resolves
			// its dictionary path relative to this directory.
			Environment.CurrentDirectory = Path.Combine(SourceFolder(), "..", "src", "bin", "Debug");
		}

		/// <summary>
		/// The compiler fills the default argument with this file's path as it was at build time,
		/// so the source tree must still exist where it was built.
		/// </summary>
		private static string SourceFolder([CallerFilePath] string file = "")
		{
			return Path.GetDirectoryName(file);
		}

		// Starts Form1 with the text (and selection), clicks Spell Check and lets drive work the
		// dialog; drive ends with OK or Cancel. Returns Form1's text afterwards.
		private static string Run(string text, Action<UltimateSpellDialog> drive, int selectionStart = 0, int selectionLength = 0)
		{
			// Disposing the form after each run keeps Application.OpenForms free of forms from
			// earlier tests, which the idle handler searches.
			using (Form1 form = new Form1())
			{
				TextBox box = (TextBox)form.Controls["txtToSpellCheck"];
				box.Text = text;
				form.Show();
				box.Select(selectionStart, selectionLength);
				Exception failure = null;
				// The handler is declared before it is assigned so the anonymous method can refer
				// to itself to unsubscribe.
				EventHandler idle = null;
				idle = delegate
				{
					// Idle can fire before the dialog exists, so the handler keeps waiting until
					// one is open.
					UltimateSpellDialog dialog = Application.OpenForms.OfType<UltimateSpellDialog>().FirstOrDefault();
					if (dialog == null)
						return;
					// The handler unsubscribes before running the driver, because the driver's
					// clicks and UserClick's DoEvents pump messages and could otherwise start a
					// second, re-entrant driver.
					Application.Idle -= idle;
					try { drive(dialog); }
					catch (Exception e) { failure = e; Click(dialog, "btnCancel"); }
				};
				Application.Idle += idle;
				((Button)form.Controls["btnSpellCheck"]).PerformClick();
				if (failure != null)
					throw new Exception("dialog step failed", failure);
				return box.Text;
			}
		}

		/// <summary>
		/// With searchAllChildren set to true, the search also looks inside nested containers. A
		/// name that matches nothing throws on the [0] index.
		/// </summary>
		private static T Find<T>(Form dialog, string name) where T : Control
		{
			return (T)dialog.Controls.Find(name, true)[0];
		}

		private static void Click(Form dialog, string name)
		{
			// PerformClick raises Click in-process without the window system, unlike UserClick.
			Find<Button>(dialog, name).PerformClick();
		}

		/// <summary>
		/// These are native X11 and XTest entry points, used only by UserClick, so that test needs
		/// an X display.
		/// </summary>
		[DllImport("libX11.so.6")] private static extern IntPtr XOpenDisplay(IntPtr name);
		[DllImport("libX11.so.6")] private static extern int XCloseDisplay(IntPtr display);
		[DllImport("libXtst.so.6")] private static extern int XTestFakeMotionEvent(IntPtr display, int screen, int x, int y, UIntPtr delay);
		[DllImport("libXtst.so.6")] private static extern int XTestFakeButtonEvent(IntPtr display, uint button, int isPress, UIntPtr delay);

		// A left click on the control's middle, sent through the X server as a user's click is,
		// so the windowing system decides which window gets it.
		private static void UserClick(Control control)
		{
			// XTest moves the pointer in screen coordinates, so the control's centre is converted
			// with PointToScreen. A screen value of -1 means the screen the pointer is on.
			Point point = control.PointToScreen(new Point(control.Width / 2, control.Height / 2));
			IntPtr display = XOpenDisplay(IntPtr.Zero);
			XTestFakeMotionEvent(display, -1, point.X, point.Y, UIntPtr.Zero);
			// Button 1 is pressed and released with zero delay, which makes one left click.
			XTestFakeButtonEvent(display, 1, 1, UIntPtr.Zero);
			XTestFakeButtonEvent(display, 1, 0, UIntPtr.Zero);
			XCloseDisplay(display);
			// This pumps messages for about 25 × 20 ms = 500 ms so the X events arrive and are
			// handled before the caller asserts.
			for (int i = 0; i < 25; i++)
			{
				Application.DoEvents();
				Thread.Sleep(20);
			}
		}

		private static string ErrorType(Form dialog) { return Find<Label>(dialog, "lblSpellErrorType").Text; }

		private static string Highlighted(Form dialog) { return Find<TextBox>(dialog, "txtSpellError").SelectedText; }

		[Fact]
		public void WholeTextShowsFirstMisspeltWordWithSuggestions()
		{
			string result = Run("This is a sampel text.", d =>
			{
				Assert.Equal("Not in dictionary:", ErrorType(d));
				Assert.Equal("sampel", Highlighted(d));
				ListBox suggestions = Find<ListBox>(d, "lbSuggestions");
				Assert.Contains("sample", suggestions.Items.Cast<object>().Select(o => o.ToString()));
				// The test accepts either the misspelt word or the first suggestion in the change
				// box.
				Assert.Contains(Find<TextBox>(d, "txtChangeTo").Text, new[] { "sampel", suggestions.Items[0].ToString() });
				Click(d, "btnOK");
			});
			Assert.Equal("This is a sampel text.", result);
		}

		[Fact]
		public void SelectionOnlyIsCheckedAndReplaced()
		{
			// Selection 9..17 covers only "Teh dog.", so the first "Teh" is never checked and
			// stays as it is.
			string result = Run("Teh cat. Teh dog.", d =>
			{
				Assert.Equal("Teh dog.", Find<TextBox>(d, "txtSpellError").Text);
				Find<TextBox>(d, "txtChangeTo").Text = "The";
				Click(d, "btnChange");
				Assert.StartsWith("The spelling check is complete.", ErrorType(d));
				Click(d, "btnOK");
			}, 9, 8);
			Assert.Equal("Teh cat. The dog.", result);
		}

		[Fact]
		public void IgnoreSkipsOnceAndIgnoreAllForTheRun()
		{
			// In "wrld and wrld or wrld", the copies start at 0, 9 and 17. Ignore skips only the
			// first, and Ignore All then skips both later ones. Because nothing changed, the label
			// has no "Click OK" suffix.
			Run("wrld and wrld or wrld", d =>
			{
				TextBox error = Find<TextBox>(d, "txtSpellError");
				Assert.Equal(0, error.SelectionStart);
				Click(d, "btnIgnore");
				Assert.Equal("wrld", Highlighted(d));
				Assert.Equal(9, error.SelectionStart);
				Click(d, "btnIgnoreAll");
				Assert.Equal("The spelling check is complete.", ErrorType(d));
				Click(d, "btnCancel");
			});
		}

		[Fact]
		public void SuggestionChangeAndChangeAll()
		{
			string result = Run("sampel one sampel two sampel", d =>
			{
				ListBox suggestions = Find<ListBox>(d, "lbSuggestions");
				// Clearing the selection first makes the SelectedItem assignment a real change,
				// which fills txtChangeTo.
				suggestions.SelectedIndex = -1;
				suggestions.SelectedItem = "sample";
				Assert.Equal("sample", Find<TextBox>(d, "txtChangeTo").Text);
				Click(d, "btnChange");
				Assert.Equal("sampel", Highlighted(d));
				// Change replaced only the first copy, so the next "sampel" is found at 11. Change
				// All then replaces the remaining two.
				Assert.Equal(11, Find<TextBox>(d, "txtSpellError").SelectionStart);
				Find<TextBox>(d, "txtChangeTo").Text = "sample";
				Click(d, "btnChangeAll");
				Assert.Equal("The spelling check is complete. Click OK to apply changes.", ErrorType(d));
				Click(d, "btnOK");
			});
			Assert.Equal("sample one sample two sample", result);
		}

		[Fact]
		public void RepeatedWordIsReportedAndDeleted()
		{
			string result = Run("the the cat", d =>
			{
				Assert.Equal("Repeated word:", ErrorType(d));
				// The second "the" starts at 4. Deleting it also removes one separator: a space
				// here, and CRLF in the second run.
				Assert.Equal(4, Find<TextBox>(d, "txtSpellError").SelectionStart);
				Assert.Equal("Delete", Find<Button>(d, "btnChange").Text);
				Click(d, "btnChange");
				Click(d, "btnOK");
			});
			Assert.Equal("the cat", result);
			result = Run("the\r\nthe cat", d =>
			{
				Click(d, "btnChange");
				Click(d, "btnOK");
			});
			Assert.Equal("the cat", result);
		}

		[Fact]
		public void AddToDictionaryAppendsAndReloads()
		{
			// The file is restored in finally so every run starts from the same custom dictionary.
			string file = Path.GetFullPath(@"../../UltimateSpellInclude/CustomDictionary/CustomEnglish.dic");
			string before = File.ReadAllText(file);
			try
			{
				Run("zorbleflux qwzx HELLOO", d =>
				{
					Assert.Equal("zorbleflux", Highlighted(d));
					// Unchecking this option in the dialog is what lets HELLOO be reported later
					// in this run.
					Find<CheckBox>(d, "cbIgnoreWordsInUppercase").Checked = false;
					Click(d, "btnAddToDictionary");
					Assert.Equal("qwzx", Highlighted(d));
					Click(d, "btnIgnore");
					Assert.Equal("HELLOO", Highlighted(d));
					Click(d, "btnCancel");
				});
				Assert.Contains("zorbleflux", File.ReadAllLines(file));
				// A fresh run loads the dictionary again and must now accept the added word.
				Run("zorbleflux", d =>
				{
					Assert.Equal("The spelling check is complete.", ErrorType(d));
					Click(d, "btnCancel");
				});
			}
			finally
			{
				File.WriteAllText(file, before);
			}
		}

		[Fact]
		public void OptionsShowHideAndChangeWhatIsReported()
		{
			// The sequence is: wrld; HELLOO once uppercase is unchecked; hELLo as mixed case;
			// abc123x once numbers are unchecked. Checking Ignore Repeated Words means "the the"
			// is never reported.
			Run("wrld HELLOO hELLo abc123x the the end", d =>
			{
				int height = d.Height;
				Click(d, "btnShowHideOptions");
				Assert.True(d.Height > height);
				Assert.Equal("Hide Options...", Find<Button>(d, "btnShowHideOptions").Text);
				Click(d, "btnShowHideOptions");
				Assert.Equal(height, d.Height);

				Assert.Equal("wrld", Highlighted(d));
				Find<CheckBox>(d, "cbIgnoreWordsInUppercase").Checked = false;
				Click(d, "btnIgnore");
				Assert.Equal("HELLOO", Highlighted(d));
				Click(d, "btnIgnore");
				Assert.Equal("hELLo", Highlighted(d));
				Assert.Equal("Mixed case:", ErrorType(d));
				Find<CheckBox>(d, "cbIgnoreWordsWithNumbers").Checked = false;
				Find<CheckBox>(d, "cbIgnoreRepeatedWords").Checked = true;
				Click(d, "btnIgnore");
				Assert.Equal("abc123x", Highlighted(d));
				Click(d, "btnIgnore");
				Assert.Equal("The spelling check is complete.", ErrorType(d));
				Click(d, "btnCancel");
			});
			Run("hELLo", d =>
			{
				// Checking the option while hELLo is shown does not clear the error that is
				// already reported.
				Find<CheckBox>(d, "cbIgnoreWordsInMixedCase").Checked = true;
				Assert.Equal("Mixed case:", ErrorType(d));
				Click(d, "btnCancel");
			});
		}

		[Fact]
		public void LongCorrectTextCompletes()
		{
			// The text is 3000 correct lines joined by CRLF, about 62,000 characters. The test
			// checks only that the spell check reaches completion.
			Run(string.Join("\r\n", Enumerable.Repeat("the cat sat on a mat", 3000)), d =>
			{
				Assert.Equal("The spelling check is complete.", ErrorType(d));
				Click(d, "btnOK");
			});
		}

		[Fact]
		public void CancelLeavesTextUnchanged()
		{
			string result = Run("sampel", d =>
			{
				Click(d, "btnChange");
				Assert.Equal("The spelling check is complete. Click OK to apply changes.", ErrorType(d));
				// Cancel discards the pending change, so Form1 keeps the original text.
				Click(d, "btnCancel");
			});
			Assert.Equal("sampel", result);
		}

		[Fact]
		public void EmptyTextOpensAtComplete()
		{
			Run("", d =>
			{
				Assert.Equal("The spelling check is complete.", ErrorType(d));
				Assert.False(Find<Button>(d, "btnIgnore").Enabled);
				Click(d, "btnOK");
			});
		}

		[Fact]
		public void ClickInTextAfterCompleteKeepsTheDialog()
		{
			Run("Our gardn has a wooden gaet.", d =>
			{
				Click(d, "btnIgnore");
				Click(d, "btnIgnore");
				// Both errors were ignored before the real click, and that click into the error
				// box must neither close the dialog nor restart the check.
				UserClick(Find<TextBox>(d, "txtSpellError"));
				Assert.True(d.Visible);
				Assert.Equal("The spelling check is complete.", ErrorType(d));
				Click(d, "btnOK");
			});
		}

		[Fact]
		public void EmptyTextOptionsCanBeChanged()
		{
			Run("", d =>
			{
				// With empty text, changing an option must not throw before OK is clicked.
				Find<CheckBox>(d, "cbIgnoreWordsInUppercase").Checked = false;
				Click(d, "btnOK");
			});
		}

		[Fact]
		public void ChangeAllToSeveralWordsKeepsTheIndex()
		{
			string result = Run("alot wrld alot zzxq", d =>
			{
				Click(d, "btnIgnore");
				Click(d, "btnIgnore");
				// In "alot wrld alot zzxq", the first two errors are ignored and the second "alot"
				// is at 10. Change All to "a lot" lengthens both copies by one character, moving
				// zzxq from 15 to 17, and it must still be found.
				Assert.Equal(10, Find<TextBox>(d, "txtSpellError").SelectionStart);
				Find<TextBox>(d, "txtChangeTo").Text = "a lot";
				Click(d, "btnChangeAll");
				Assert.Equal("zzxq", Highlighted(d));
				Click(d, "btnOK");
			});
			Assert.Equal("a lot wrld a lot zzxq", result);
		}
	}
}
