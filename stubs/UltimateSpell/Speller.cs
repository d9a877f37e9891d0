// Stand-in for the spell engine that UltimateSpellDialog calls (Speller and SpellError in
// Karamasoft.WebControls.UltimateSpell), which can't be had. Only the members the dialog uses;
// the dictionary work is done by WeCantSpell.Hunspell.
using System.Collections;
using System.IO;
using System.Text.RegularExpressions;
using WeCantSpell.Hunspell;

namespace Karamasoft.WebControls.UltimateSpell
{
	/// <summary>
	/// Checks text against a Hunspell dictionary loaded through WeCantSpell.Hunspell. SpellCheck
	/// removes HTML tags when that option is set, skips tokens that look like URLs, email addresses
	/// or file paths when those options are on, and splits the rest into words. CheckWord returns a
	/// SpellError with suggestions for mixed-case words or words missing from the dictionary.
	/// </summary>
	public class SpellError
	{
		public enum ErrorType { MixedCase, NotInDictionary }

		public ErrorType Type;
		public string MisspelledWord;
		public ArrayList Suggestions = new ArrayList();
	}

	public class Speller
	{
		private WordList wordList;

		public bool IgnoreWordsInUpperCase { get; set; } = true;
		public bool IgnoreWordsInMixedCase { get; set; } = false;
		public bool IgnoreWordsWithNumbers { get; set; } = true;
		public bool IgnoreRepeatedWords { get; set; } = false;
		public bool IgnoreInternetAddresses { get; set; } = true;
		public bool IgnoreEmailAddresses { get; set; } = true;
		public bool IgnoreFilenames { get; set; } = true;
		public bool IgnoreHtmlTags { get; set; } = true;

		// Loads the dictionary and the .aff file beside it.
		public Speller(string dicPath)
		{
			wordList = WordList.CreateFromFiles(dicPath, Path.ChangeExtension(dicPath, ".aff"));
		}

		public void AddWord(string word)
		{
			if (word.Trim() != "")
				wordList.Add(word.Trim());
		}

		// Returns a SpellError for each word of the text that fails.
		public ArrayList SpellCheck(string text)
		{
			ArrayList errors = new ArrayList();
			if (IgnoreHtmlTags)
				text = Regex.Replace(text, @"<[^<>]*>", " ");
			foreach (Match token in Regex.Matches(text, @"\S+"))
			{
				string t = token.Value.Trim('.', ',', ';', ':', '!', '?', '(', ')', '"', '\'');
				if (IgnoreInternetAddresses && Regex.IsMatch(t, @"^(\w+://|www\.)", RegexOptions.IgnoreCase))
					continue;
				if (IgnoreEmailAddresses && Regex.IsMatch(t, @"^[^@]+@[^@]+\.\w+$"))
					continue;
				if (IgnoreFilenames && Regex.IsMatch(t, @"^[\w\-]+\.[A-Za-z]\w{0,3}$|[\\/]"))
					continue;
				foreach (Match word in Regex.Matches(t, @"\w+"))
				{
					SpellError error = CheckWord(word.Value);
					if (error != null)
						errors.Add(error);
				}
			}
			return errors;
		}

		private SpellError CheckWord(string word)
		{
			bool hasLetter = Regex.IsMatch(word, @"[^\W\d_]");
			if (IgnoreWordsWithNumbers && Regex.IsMatch(word, @"\d"))
				return null;
			if (IgnoreWordsInUpperCase && hasLetter && word == word.ToUpperInvariant())
				return null;
			bool mixedCase = word.Length > 1 && word.Substring(1) != word.Substring(1).ToLowerInvariant()
				&& word != word.ToUpperInvariant();
			if (mixedCase && IgnoreWordsInMixedCase)
				return null;
			SpellError error = new SpellError();
			error.MisspelledWord = word;
			if (mixedCase)
				error.Type = SpellError.ErrorType.MixedCase;
			else if (!hasLetter || wordList.Check(word))
				return null;
			else
				error.Type = SpellError.ErrorType.NotInDictionary;
			foreach (string suggestion in wordList.Suggest(word))
				error.Suggestions.Add(suggestion);
			return error;
		}
	}
}
