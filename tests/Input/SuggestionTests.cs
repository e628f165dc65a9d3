/*
 * Drives suggestions end to end: a TypingChain is built with a real SuggestionService whose list
 * is the recording ListView, so the tests can read what the service showed. Words are then picked
 * by digit key, by arrow and accept hot key, or by click. Used words are stored in a file under
 * the user folder, so the test deletes that file first and last. A second chain then checks that
 * the recorded order is read back. A separate test checks which folder UserFolderProvider picks.
 */
using System;
using System.Collections.Generic;
using System.IO;
using GoTiengViet.Utils;
using VietnameseInput;
using Xunit;

namespace Tests.Input
{
	public class SuggestionTests
	{
		/// <summary>
		/// A suggestion list that keeps what it is given; positions are result indexes.
		/// </summary>
		sealed class ListView : ISuggestionView
		{
			public string[] Items = new string[0];
			public int Selected;
			public event EventHandler<SuggestionIndexEventArgs> IndexSelected;
			public bool IsVisible { get; private set; }
			public void Hide() { IsVisible = false; }
			public void Show() { IsVisible = true; }
			public bool HitTest(int x, int y) { return false; }
			public void SetItems(string[] items) { Items = items; Selected = 0; }
			public int GetSelectedIndex() { return Selected; }
			/// <summary>
			/// Identity mapping, so a position in Items is the result index the service gets back.
			/// </summary>
			public int GetSuggestionIndex(int index) { return index; }
			public void MoveDown() { Selected++; }
			public void MoveUp() { Selected--; }
			public void PageUp() { }
			public void PageDown() { }
			public void ScrollUp() { }
			public void ScrollDown() { }
			public void Open() { }
			public void Close() { }
			/// <summary>
			/// Raises IndexSelected with the position, the way a pick on a real list reaches its
			/// listener.
			/// </summary>
			public void Click(int index) { IndexSelected(this, new SuggestionIndexEventArgs(index)); }
		}

		/// <summary>
		/// Passed to TypingChain as a factory because the service needs the chain's keyboard and
		/// the chain itself, and the chain calls it inside its own constructor.
		/// </summary>
		static SuggestionService Service(TypingChain chain, ListView view)
		{
			return new SuggestionService(new DictionaryUtils(), chain.Keyboard, view, new UsedKeywordsFileStore(new UserFolderProvider()), chain);
		}

		[Fact]
		public void TypedPrefixFillsTheListAndAPickIsTypedThroughTheEngine()
		{
			string file = Path.Combine(new UserFolderProvider().Folder, "Suggestion_UsedKeywords.dat");
			// Starting without a stored used-word file makes the first list come from the
			// dictionary alone.
			File.Delete(file);
			ListView view = new ListView();
			TypingChain chain = new TypingChain("Telex", c => Service(c, view));
			ISuggestionService service = chain.Controller.SuggestionService;
			service.IsSuggestionEnabled = true;
			((SuggestionService)service).HandleUpDownKey = true;

			chain.Type("xinh");
			Assert.True(view.IsVisible);
			Assert.Contains("xinh đẹp", view.Items);
			string second = view.Items[1];
			// Digit 1 picks Items[1]; the typed prefix is replaced and a space follows.
			Assert.Equal(second + " ", chain.Type("1"));

			chain.Keyboard.Press('\x1b');
			chain.Keyboard.Text.Length = 0;
			chain.Type("xinh");
			// A picked word moves to the front on the next lookup.
			Assert.Equal(second, view.Items[0]);
			string picked = view.Items[1];
			// HandleUpDownKey lets the Down key be consumed, moving the selection to index 1 for
			// the accept hot key.
			Assert.True(chain.Keyboard.PressKey(chain.Keyboard.GetKeyCodes().Down));
			Assert.True(chain.Keyboard.PressHotKey(TypingChain.Accept));
			Assert.Equal(picked + " ", chain.Keyboard.Text.ToString());

			service.IsSuggestionEnabled = false;
			service.IsSuggestionEnabled = true;
			chain.Keyboard.Press('\x1b');
			chain.Keyboard.Text.Length = 0;
			chain.Type("xinh");
			string first = view.Items[0];
			view.Click(0);
			Assert.Equal(first + " ", chain.Keyboard.Text.ToString());

			service.IsSuggestionEnabled = false;
			// Disabling the service leaves the used-word file on disk.
			Assert.True(File.Exists(file));

			ListView laterView = new ListView();
			TypingChain laterChain = new TypingChain("Telex", c => Service(c, laterView));
			ISuggestionService later = laterChain.Controller.SuggestionService;
			later.IsSuggestionEnabled = true;
			laterChain.Type("xinh");
			// A new service reads the file back, so the order recorded above outlives the service
			// that made it.
			Assert.Equal(picked, laterView.Items[0]);
			later.IsSuggestionEnabled = false;
			File.Delete(file);
		}

		[Fact]
		public void UserFolderIsPortableBesideTheProgramElsePerUser()
		{
			string portable = Path.Combine(global::MineLor.AppPath.GetDirectory(), "User");
			string perUser = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MineLor"), "GoTiengVietFx");
			Directory.CreateDirectory(perUser);
			// The provider looks for this spelling; Windows file names ignore case.
			bool hadPerUser = File.Exists(Path.Combine(perUser, "LuaChon.Ini"));
			try
			{
				if (Directory.Exists(portable))
					Directory.Delete(portable, true);
				File.WriteAllText(Path.Combine(perUser, "LuaChon.Ini"), "");
				// With no portable folder, the per-user folder holds the marker and is chosen.
				Assert.Equal(perUser, new UserFolderProvider().Folder);

				Directory.CreateDirectory(portable);
				File.WriteAllText(Path.Combine(portable, "LuaChon.Ini"), "");
				// A User folder beside the program that holds the marker takes precedence.
				Assert.Equal(portable, new UserFolderProvider().Folder);
			}
			finally
			{
				if (!hadPerUser)
					File.Delete(Path.Combine(perUser, "LuaChon.Ini"));
				Directory.Delete(portable, true);
			}
		}
	}
}
