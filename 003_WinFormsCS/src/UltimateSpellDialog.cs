/*
 * Runs a modal spell-check dialog over a single string. The caller passes text to
 * SetTextToSpellCheck before showing the form and reads the edited result from GetTextToSpellCheck
 * afterwards. On Load it reads caption strings from an XML language file, builds a Speller from
 * the main dictionary plus the lines of a custom dictionary, and splits the text into \w+ matches.
 * ResumeSpellCheck then walks those matches with wordIdx, stopping at each flagged word. The
 * Ignore, Change and Add buttons update the shared StringBuilder, match list, index and skip lists
 * before resuming, and the check boxes copy their options onto the current speller.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Text.RegularExpressions;
using System.IO;
using System.Xml;
using System.Windows.Forms;
using System.Collections.Specialized;
using Karamasoft.WebControls.UltimateSpell;

namespace WinFormsCS
{
	public class UltimateSpellDialog : System.Windows.Forms.Form
	{
		// declares controls in the dialog...
		private System.Windows.Forms.Label lblSpellErrorType;
		private System.Windows.Forms.TextBox txtSpellError;
		private System.Windows.Forms.Label lblChangeTo;
		private System.Windows.Forms.TextBox txtChangeTo;
		private System.Windows.Forms.ListBox lbSuggestions;
		private System.Windows.Forms.Label lblSuggestions;
		private System.Windows.Forms.Button btnIgnore;
		private System.Windows.Forms.Button btnIgnoreAll;
		private System.Windows.Forms.Button btnAddToDictionary;
		private System.Windows.Forms.Button btnChange;
		private System.Windows.Forms.Button btnChangeAll;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		// declares variables for the spell checker. these member variables retain the values once initialized...
		private StringBuilder textToSpellCheck;
		/// <summary>
		/// Index into wordColl of the word on show. It is -1 before the first word because
		/// ResumeSpellCheck increments before reading, and a value of wordColl.Count or more means
		/// the check is complete.
		/// </summary>
		private int wordIdx;
		/// <summary>
		/// Set by Change and Change All. It only decides whether the completion message adds the
		/// click-OK text.
		/// </summary>
		private bool anyChangesMade;
		private Karamasoft.WebControls.UltimateSpell.Speller speller;
		/// <summary>
		/// Matches over the current text. It must be rebuilt after every edit, because the stored
		/// Index values point into the text as it was when the matches were taken.
		/// </summary>
		private MatchCollection wordColl;
		/// <summary>
		/// Words that ProcessWord passes over even when the speller flags them, filled by Ignore
		/// All and Add To Dictionary. Lookups use exact, case-sensitive string equality.
		/// </summary>
		private ArrayList arrIgnoreAll;
		/// <summary>
		/// Words already replaced by Change All. ProcessWord skips them just like ignored words.
		/// </summary>
		private ArrayList arrChangeAll;

		// declares variables for language constants...
		private string strNotInDictionary;
		private string strMixedCase;
		private string strRepeatedWord;
		private string strNoSpellingSuggestions;
		private string strSpellCheckComplete;
		private string strClickOKToApplyChanges;
		private string strLoading;
		private string strChangeTo;
		private string strSuggestions;
		private string strIgnore;
		private string strIgnoreAll;
		private string strAddToDictionary;
		private string strChange;
		private string strChangeAll;
		private string strDelete;
		private string strDeleteAll;
		private string strShowOptions;
		private string strHideOptions;
		private string strOK;
		private string strCancel;
		private string strIgnoreWordsInUppercase;
		private string strIgnoreWordsInMixedCase;
		private string strIgnoreWordsWithNumbers;
		private string strIgnoreRepeatedWords;
		private string strIgnoreInternetAddresses;
		private string strIgnoreEmailAddresses;
		private string strIgnoreFilenames;
		private string strIgnoreHTMLTags;

		private System.Windows.Forms.Button btnShowHideOptions;
		private System.Windows.Forms.GroupBox gbSpellingOptions;
		private System.Windows.Forms.CheckBox cbIgnoreHTMLTags;
		private System.Windows.Forms.CheckBox cbIgnoreWordsInUppercase;
		private System.Windows.Forms.CheckBox cbIgnoreFilenames;
		private System.Windows.Forms.CheckBox cbIgnoreWordsInMixedCase;
		private System.Windows.Forms.CheckBox cbIgnoreEmailAddresses;
		private System.Windows.Forms.CheckBox cbIgnoreWordsWithNumbers;
		private System.Windows.Forms.CheckBox cbIgnoreInternetAddresses;
		private System.Windows.Forms.CheckBox cbIgnoreRepeatedWords;
		private System.ComponentModel.Container components = null;

		public UltimateSpellDialog()
		{
			InitializeComponent();
		}

		/// Clean up any resources being used.
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// This method is required for Windows Form Designer support. Do not change the 
		/// contents of this method with the code editor.
		private void InitializeComponent()
		{
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.lblSpellErrorType = new System.Windows.Forms.Label();
			this.lblChangeTo = new System.Windows.Forms.Label();
			this.txtChangeTo = new System.Windows.Forms.TextBox();
			this.lbSuggestions = new System.Windows.Forms.ListBox();
			this.lblSuggestions = new System.Windows.Forms.Label();
			this.btnIgnore = new System.Windows.Forms.Button();
			this.btnIgnoreAll = new System.Windows.Forms.Button();
			this.btnAddToDictionary = new System.Windows.Forms.Button();
			this.btnChange = new System.Windows.Forms.Button();
			this.btnChangeAll = new System.Windows.Forms.Button();
			this.txtSpellError = new System.Windows.Forms.TextBox();
			this.btnShowHideOptions = new System.Windows.Forms.Button();
			this.gbSpellingOptions = new System.Windows.Forms.GroupBox();
			this.cbIgnoreHTMLTags = new System.Windows.Forms.CheckBox();
			this.cbIgnoreWordsInUppercase = new System.Windows.Forms.CheckBox();
			this.cbIgnoreFilenames = new System.Windows.Forms.CheckBox();
			this.cbIgnoreWordsInMixedCase = new System.Windows.Forms.CheckBox();
			this.cbIgnoreEmailAddresses = new System.Windows.Forms.CheckBox();
			this.cbIgnoreWordsWithNumbers = new System.Windows.Forms.CheckBox();
			this.cbIgnoreInternetAddresses = new System.Windows.Forms.CheckBox();
			this.cbIgnoreRepeatedWords = new System.Windows.Forms.CheckBox();
			this.gbSpellingOptions.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(224, 273);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(102, 23);
			this.btnOK.TabIndex = 12;
			this.btnOK.Text = "OK";
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(333, 273);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(102, 23);
			this.btnCancel.TabIndex = 13;
			this.btnCancel.Text = "Cancel";
			// 
			// lblSpellErrorType
			// 
			this.lblSpellErrorType.AutoSize = true;
			this.lblSpellErrorType.Location = new System.Drawing.Point(3, 3);
			this.lblSpellErrorType.Name = "lblSpellErrorType";
			this.lblSpellErrorType.Size = new System.Drawing.Size(54, 13);
			this.lblSpellErrorType.TabIndex = 1;
			this.lblSpellErrorType.Text = "Loading...";
			// 
			// lblChangeTo
			// 
			this.lblChangeTo.AutoSize = true;
			this.lblChangeTo.Location = new System.Drawing.Point(3, 116);
			this.lblChangeTo.Name = "lblChangeTo";
			this.lblChangeTo.Size = new System.Drawing.Size(59, 13);
			this.lblChangeTo.TabIndex = 2;
			this.lblChangeTo.Text = "Change to:";
			// 
			// txtChangeTo
			// 
			this.txtChangeTo.Location = new System.Drawing.Point(6, 132);
			this.txtChangeTo.Name = "txtChangeTo";
			this.txtChangeTo.Size = new System.Drawing.Size(320, 20);
			this.txtChangeTo.TabIndex = 3;
			// 
			// lbSuggestions
			// 
			this.lbSuggestions.Location = new System.Drawing.Point(6, 179);
			this.lbSuggestions.Name = "lbSuggestions";
			this.lbSuggestions.Size = new System.Drawing.Size(320, 82);
			this.lbSuggestions.TabIndex = 5;
			this.lbSuggestions.SelectedIndexChanged += new EventHandler(this.lbSuggestions_SelectedIndexChanged);
			// 
			// lblSuggestions
			// 
			this.lblSuggestions.AutoSize = true;
			this.lblSuggestions.Location = new System.Drawing.Point(3, 163);
			this.lblSuggestions.Name = "lblSuggestions";
			this.lblSuggestions.Size = new System.Drawing.Size(68, 13);
			this.lblSuggestions.TabIndex = 4;
			this.lblSuggestions.Text = "Suggestions:";
			// 
			// btnIgnore
			// 
			this.btnIgnore.Location = new System.Drawing.Point(333, 20);
			this.btnIgnore.Name = "btnIgnore";
			this.btnIgnore.Size = new System.Drawing.Size(102, 23);
			this.btnIgnore.TabIndex = 6;
			this.btnIgnore.Text = "Ignore";
			this.btnIgnore.Click += new System.EventHandler(this.btnIgnore_Click);
			// 
			// btnIgnoreAll
			// 
			this.btnIgnoreAll.Location = new System.Drawing.Point(333, 50);
			this.btnIgnoreAll.Name = "btnIgnoreAll";
			this.btnIgnoreAll.Size = new System.Drawing.Size(102, 23);
			this.btnIgnoreAll.TabIndex = 7;
			this.btnIgnoreAll.Text = "Ignore All";
			this.btnIgnoreAll.Click += new System.EventHandler(this.btnIgnoreAll_Click);
			// 
			// btnAddToDictionary
			// 
			this.btnAddToDictionary.Location = new System.Drawing.Point(333, 80);
			this.btnAddToDictionary.Name = "btnAddToDictionary";
			this.btnAddToDictionary.Size = new System.Drawing.Size(102, 23);
			this.btnAddToDictionary.TabIndex = 8;
			this.btnAddToDictionary.Text = "Add To Dictionary";
			this.btnAddToDictionary.Click += new System.EventHandler(this.btnAddToDictionary_Click);
			// 
			// btnChange
			// 
			this.btnChange.Location = new System.Drawing.Point(333, 128);
			this.btnChange.Name = "btnChange";
			this.btnChange.Size = new System.Drawing.Size(102, 23);
			this.btnChange.TabIndex = 9;
			this.btnChange.Text = "Change";
			this.btnChange.Click += new System.EventHandler(this.btnChange_Click);
			// 
			// btnChangeAll
			// 
			this.btnChangeAll.Location = new System.Drawing.Point(333, 158);
			this.btnChangeAll.Name = "btnChangeAll";
			this.btnChangeAll.Size = new System.Drawing.Size(102, 23);
			this.btnChangeAll.TabIndex = 10;
			this.btnChangeAll.Text = "Change All";
			this.btnChangeAll.Click += new System.EventHandler(this.btnChangeAll_Click);
			// 
			// txtSpellError
			// 
			this.txtSpellError.BackColor = System.Drawing.Color.White;
			this.txtSpellError.HideSelection = false;
			this.txtSpellError.Location = new System.Drawing.Point(6, 20);
			this.txtSpellError.MaxLength = 0;
			this.txtSpellError.Multiline = true;
			this.txtSpellError.Name = "txtSpellError";
			this.txtSpellError.ReadOnly = true;
			this.txtSpellError.Size = new System.Drawing.Size(320, 82);
			this.txtSpellError.TabIndex = 0;
			this.txtSpellError.DoubleClick += new EventHandler(txtSpellError_Clicked);
			this.txtSpellError.Click += new EventHandler(txtSpellError_Clicked);
			// 
			// btnShowHideOptions
			// 
			this.btnShowHideOptions.Location = new System.Drawing.Point(6, 273);
			this.btnShowHideOptions.Name = "btnShowHideOptions";
			this.btnShowHideOptions.Size = new System.Drawing.Size(102, 23);
			this.btnShowHideOptions.TabIndex = 11;
			this.btnShowHideOptions.Text = "Show Options...";
			this.btnShowHideOptions.Click += new EventHandler(this.btnShowHideOptions_Click);
			// 
			// gbSpellingOptions
			// 
			this.gbSpellingOptions.Controls.AddRange(new System.Windows.Forms.Control[] {
																								this.cbIgnoreHTMLTags,
																								this.cbIgnoreFilenames,
																								this.cbIgnoreEmailAddresses,
																								this.cbIgnoreInternetAddresses,
																								this.cbIgnoreWordsInUppercase,
																								this.cbIgnoreWordsInMixedCase,
																								this.cbIgnoreWordsWithNumbers,
																								this.cbIgnoreRepeatedWords});
			this.gbSpellingOptions.Location = new System.Drawing.Point(6, 302);
			this.gbSpellingOptions.Margin = new System.Windows.Forms.Padding(0);
			this.gbSpellingOptions.Name = "gbSpellingOptions";
			this.gbSpellingOptions.Padding = new System.Windows.Forms.Padding(0);
			this.gbSpellingOptions.Size = new System.Drawing.Size(429, 117);
			this.gbSpellingOptions.TabIndex = 14;
			this.gbSpellingOptions.TabStop = false;
			// 
			// cbIgnoreHTMLTags
			// 
			this.cbIgnoreHTMLTags.AutoSize = true;
			this.cbIgnoreHTMLTags.Checked = true;
			this.cbIgnoreHTMLTags.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbIgnoreHTMLTags.Location = new System.Drawing.Point(217, 88);
			this.cbIgnoreHTMLTags.Name = "cbIgnoreHTMLTags";
			this.cbIgnoreHTMLTags.Size = new System.Drawing.Size(116, 17);
			this.cbIgnoreHTMLTags.TabIndex = 22;
			this.cbIgnoreHTMLTags.Text = "Ignore HTML Tags";
			this.cbIgnoreHTMLTags.CheckedChanged += new System.EventHandler(this.cbIgnoreHTMLTags_CheckedChanged);
			// 
			// cbIgnoreWordsInUppercase
			// 
			this.cbIgnoreWordsInUppercase.AutoSize = true;
			this.cbIgnoreWordsInUppercase.Checked = true;
			this.cbIgnoreWordsInUppercase.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbIgnoreWordsInUppercase.Location = new System.Drawing.Point(6, 19);
			this.cbIgnoreWordsInUppercase.Name = "cbIgnoreWordsInUppercase";
			this.cbIgnoreWordsInUppercase.Size = new System.Drawing.Size(157, 17);
			this.cbIgnoreWordsInUppercase.TabIndex = 15;
			this.cbIgnoreWordsInUppercase.Text = "Ignore Words In Uppercase";
			this.cbIgnoreWordsInUppercase.CheckedChanged += new System.EventHandler(this.cbIgnoreWordsInUppercase_CheckedChanged);
			// 
			// cbIgnoreFilenames
			// 
			this.cbIgnoreFilenames.AutoSize = true;
			this.cbIgnoreFilenames.Checked = true;
			this.cbIgnoreFilenames.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbIgnoreFilenames.Location = new System.Drawing.Point(217, 65);
			this.cbIgnoreFilenames.Name = "cbIgnoreFilenames";
			this.cbIgnoreFilenames.Size = new System.Drawing.Size(106, 17);
			this.cbIgnoreFilenames.TabIndex = 21;
			this.cbIgnoreFilenames.Text = "Ignore Filenames";
			this.cbIgnoreFilenames.CheckedChanged += new System.EventHandler(this.cbIgnoreFilenames_CheckedChanged);
			// 
			// cbIgnoreWordsInMixedCase
			// 
			this.cbIgnoreWordsInMixedCase.AutoSize = true;
			this.cbIgnoreWordsInMixedCase.Location = new System.Drawing.Point(6, 42);
			this.cbIgnoreWordsInMixedCase.Name = "cbIgnoreWordsInMixedCase";
			this.cbIgnoreWordsInMixedCase.Size = new System.Drawing.Size(160, 17);
			this.cbIgnoreWordsInMixedCase.TabIndex = 16;
			this.cbIgnoreWordsInMixedCase.Text = "Ignore Words In Mixed Case";
			this.cbIgnoreWordsInMixedCase.CheckedChanged += new System.EventHandler(this.cbIgnoreWordsInMixedCase_CheckedChanged);
			// 
			// cbIgnoreEmailAddresses
			// 
			this.cbIgnoreEmailAddresses.AutoSize = true;
			this.cbIgnoreEmailAddresses.Checked = true;
			this.cbIgnoreEmailAddresses.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbIgnoreEmailAddresses.Location = new System.Drawing.Point(217, 42);
			this.cbIgnoreEmailAddresses.Name = "cbIgnoreEmailAddresses";
			this.cbIgnoreEmailAddresses.Size = new System.Drawing.Size(136, 17);
			this.cbIgnoreEmailAddresses.TabIndex = 20;
			this.cbIgnoreEmailAddresses.Text = "Ignore Email Addresses";
			this.cbIgnoreEmailAddresses.CheckedChanged += new System.EventHandler(this.cbIgnoreEmailAddresses_CheckedChanged);
			// 
			// cbIgnoreWordsWithNumbers
			// 
			this.cbIgnoreWordsWithNumbers.AutoSize = true;
			this.cbIgnoreWordsWithNumbers.Checked = true;
			this.cbIgnoreWordsWithNumbers.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbIgnoreWordsWithNumbers.Location = new System.Drawing.Point(6, 65);
			this.cbIgnoreWordsWithNumbers.Name = "cbIgnoreWordsWithNumbers";
			this.cbIgnoreWordsWithNumbers.Size = new System.Drawing.Size(160, 17);
			this.cbIgnoreWordsWithNumbers.TabIndex = 17;
			this.cbIgnoreWordsWithNumbers.Text = "Ignore Words With Numbers";
			this.cbIgnoreWordsWithNumbers.CheckedChanged += new System.EventHandler(this.cbIgnoreWordsWithNumbers_CheckedChanged);
			// 
			// cbIgnoreInternetAddresses
			// 
			this.cbIgnoreInternetAddresses.AutoSize = true;
			this.cbIgnoreInternetAddresses.Checked = true;
			this.cbIgnoreInternetAddresses.CheckState = System.Windows.Forms.CheckState.Checked;
			this.cbIgnoreInternetAddresses.Location = new System.Drawing.Point(217, 19);
			this.cbIgnoreInternetAddresses.Name = "cbIgnoreInternetAddresses";
			this.cbIgnoreInternetAddresses.Size = new System.Drawing.Size(147, 17);
			this.cbIgnoreInternetAddresses.TabIndex = 19;
			this.cbIgnoreInternetAddresses.Text = "Ignore Internet Addresses";
			this.cbIgnoreInternetAddresses.CheckedChanged += new System.EventHandler(this.cbIgnoreInternetAddresses_CheckedChanged);
			// 
			// cbIgnoreRepeatedWords
			// 
			this.cbIgnoreRepeatedWords.AutoSize = true;
			this.cbIgnoreRepeatedWords.Location = new System.Drawing.Point(6, 88);
			this.cbIgnoreRepeatedWords.Name = "cbIgnoreRepeatedWords";
			this.cbIgnoreRepeatedWords.Size = new System.Drawing.Size(140, 17);
			this.cbIgnoreRepeatedWords.TabIndex = 18;
			this.cbIgnoreRepeatedWords.Text = "Ignore Repeated Words";
			this.cbIgnoreRepeatedWords.CheckedChanged += new System.EventHandler(this.cbIgnoreRepeatedWords_CheckedChanged);
			// 
			// UltimateSpellDialog
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(440, 301);
			this.Controls.Add(this.gbSpellingOptions);
			this.Controls.Add(this.btnShowHideOptions);
			this.Controls.Add(this.txtChangeTo);
			this.Controls.Add(this.txtSpellError);
			this.Controls.Add(this.lbSuggestions);
			this.Controls.Add(this.btnChangeAll);
			this.Controls.Add(this.btnChange);
			this.Controls.Add(this.btnAddToDictionary);
			this.Controls.Add(this.btnIgnoreAll);
			this.Controls.Add(this.btnIgnore);
			this.Controls.Add(this.lblSuggestions);
			this.Controls.Add(this.lblChangeTo);
			this.Controls.Add(this.lblSpellErrorType);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Name = "UltimateSpellDialog";
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "UltimateSpell";
			this.Load += new System.EventHandler(this.UltimateSpellDialog_Load);
			this.gbSpellingOptions.ResumeLayout(false);
			this.gbSpellingOptions.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		// use this method to return text AFTER showing the dialog...
		public string GetTextToSpellCheck()
		{
			// Reads the field that SetTextToSpellCheck creates, so that method must run before
			// this one and before the form loads, because Initialize and the Load handler also
			// read textToSpellCheck.
			return textToSpellCheck.ToString();
		}

		// pass this method text BEFORE showing the dialog...
		public void SetTextToSpellCheck(string str)
		{
			// The caller's string is copied into a new builder that every edit works on. A null
			// string gives an empty builder, and the Load handler then goes straight to the
			// completion state.
			textToSpellCheck = new StringBuilder(str);
		}

		private string GetCurrentWord()
		{
			// Valid only while 0 <= wordIdx < wordColl.Count, which ResumeSpellCheck ensures
			// before it calls ProcessWord.
			return wordColl[wordIdx].Value;
		}

		private void PopulateWordColl()
		{
			// \w+ takes runs of letters, digits and underscores, so "don't" yields the two words
			// "don" and "t".
			wordColl = Regex.Matches(textToSpellCheck.ToString(), @"\w+");
		}

		private int GetWordCount(string str)
		{
			// Uses the same word rule as PopulateWordColl so that the counts line up with wordColl
			// positions when wordIdx is shifted after an edit. For example, "a lot" counts as 2.
			return Regex.Matches(str, @"\w+").Count;
		}

		private string GetSpellErrorType(SpellError spellError, bool repeatedWord)
		{
			// A mixed-case error wins over not-in-dictionary, and both win over a repeated word.
			// Any other error type with repeatedWord false yields an empty caption.
			if (spellError != null)
				if (spellError.Type == SpellError.ErrorType.MixedCase)
					return strMixedCase;
				else
					if (spellError.Type == SpellError.ErrorType.NotInDictionary)
					return strNotInDictionary;
			if (repeatedWord)
				return strRepeatedWord;
			return "";
		}

		private void PopulateSpellErrorType(SpellError spellError, bool repeatedWord)
		{
			lblSpellErrorType.Text = GetSpellErrorType(spellError, repeatedWord);
			// Switches the controls between delete mode for a repeated word and change mode. The
			// Enabled state of txtChangeTo records the current mode, so the controls are only
			// changed when the mode changes. The strDelete caption is what btnChange_Click reads
			// to choose deletion.
			if (repeatedWord)
			{
				if (txtChangeTo.Enabled)
				{
					txtChangeTo.Text = "";
					txtChangeTo.Enabled = false;
					btnIgnoreAll.Enabled = false;
					btnAddToDictionary.Enabled = false;
					btnChange.Text = strDelete;
					btnChangeAll.Text = strDeleteAll;
					btnChangeAll.Enabled = false;
				}
			}
			else
			{
				if (!txtChangeTo.Enabled)
				{
					txtChangeTo.Enabled = true;
					btnIgnoreAll.Enabled = true;
					btnAddToDictionary.Enabled = true;
					btnChange.Text = strChange;
					btnChangeAll.Text = strChangeAll;
					btnChangeAll.Enabled = true;
				}
			}
		}

		private void HighlightSpellError()
		{
			txtSpellError.Focus();
			// The match offsets refer to textToSpellCheck, and txtSpellError is reset to that same
			// string after each edit, so the selection covers the current word.
			txtSpellError.Select(wordColl[wordIdx].Index, wordColl[wordIdx].Length);
			txtSpellError.ScrollToCaret();
		}

		private void PopulateSpellErrorText(SpellError spellError, bool repeatedWord)
		{
			HighlightSpellError();
			// spellError can be null for a repeated word, so it is only read in change mode. There
			// ProcessWord guarantees a non-null spellError, because a stop that is not a repeat
			// means a misspelling was found.
			txtChangeTo.Text = (repeatedWord ? "" : spellError.MisspelledWord);
		}

		private void PopulateSuggestions(SpellError spellError, bool repeatedWord)
		{
			// DataSource is cleared first because WinForms does not allow Items to be modified
			// while a data source is bound. The placeholder text is added as a plain item, which
			// lbSuggestions_SelectedIndexChanged recognises and ignores.
			lbSuggestions.DataSource = null;
			lbSuggestions.Items.Clear();
			if (spellError != null && !repeatedWord)
			{
				if (spellError.Suggestions.Count == 0)
					lbSuggestions.Items.Add(strNoSpellingSuggestions);
				else
					lbSuggestions.DataSource = spellError.Suggestions;
			}
		}

		private void HandleSpellCheckComplete()
		{
			// Puts the form into its finished state: a bold green message, cleared boxes and
			// disabled action buttons. Only OK, Cancel and the options stay usable.
			lblSpellErrorType.Font = new Font(lblSpellErrorType.Font, FontStyle.Bold);
			lblSpellErrorType.ForeColor = System.Drawing.ColorTranslator.FromHtml("#009900");
			lblSpellErrorType.Text = strSpellCheckComplete + (anyChangesMade ? " " + strClickOKToApplyChanges : "");
			txtSpellError.Text = "";
			txtChangeTo.Text = "";
			lbSuggestions.DataSource = null;
			lbSuggestions.Items.Clear();
			btnIgnore.Enabled = false;
			btnIgnoreAll.Enabled = false;
			btnAddToDictionary.Enabled = false;
			btnChange.Enabled = false;
			btnChangeAll.Enabled = false;
			txtSpellError.Enabled = false;
		}

		// Returns true when the word stops the check for the user, false when it passes.
		private bool ProcessWord(string word)
		{
			// Only the first error the speller returns is shown. The repeat test compares the
			// current and next match values exactly and runs only when the speller is not ignoring
			// repeats. A word that is both misspelled and repeated shows the misspelling caption,
			// but the controls switch to delete mode.
			ArrayList arrSpellError = speller.SpellCheck(word);
			bool foundMispelledWord = (arrSpellError.Count > 0);
			bool foundRepeatedWord = (!speller.IgnoreRepeatedWords && (wordIdx < wordColl.Count - 1) && (wordColl[wordIdx].Value == wordColl[wordIdx + 1].Value));
			
			if (foundMispelledWord || foundRepeatedWord)
			{
				if (!arrIgnoreAll.Contains(word) && !arrChangeAll.Contains(word))
				{
					SpellError spellError = (foundMispelledWord ? (SpellError)arrSpellError[0] : null);

					// For "the the", the stop happens at the first "the" and this step moves to
					// the second one, so the highlight and any deletion target the second copy and
					// the resume continues after it.
					if (foundRepeatedWord)
						wordIdx++;

					PopulateSpellErrorType(spellError, foundRepeatedWord);
					PopulateSpellErrorText(spellError, foundRepeatedWord);
					PopulateSuggestions(spellError, foundRepeatedWord);
					return true;
				}
			}
			return false;
		}

		public void ResumeSpellCheck()
		{
			// Steps over the words that pass until one stops the check or the words run out.
			do
			{
				// Each pass advances one word and loops while ProcessWord returns false, so a word
				// that was just dealt with is never rechecked.
				wordIdx++;

				// if we exhausted the word collection, it means we're done spell checking...
				if (wordIdx >= wordColl.Count)
				{
					HandleSpellCheckComplete();
					return;
				}
			}
			while (!ProcessWord(GetCurrentWord()));
		}

		private void InsertIntoArray(ArrayList al, string str)
		{
			// Keeps each word once, compared case-sensitively.
			if (!al.Contains(str))
				al.Add(str);
		}

		private void btnIgnore_Click(object sender, System.EventArgs e)
		{
			// Leaves the word as it is. Later copies of it will stop the check again.
			ResumeSpellCheck();
		}

		private void btnIgnoreAll_Click(object sender, System.EventArgs e)
		{
			InsertIntoArray(arrIgnoreAll, GetCurrentWord());
			ResumeSpellCheck();
		}

		private void btnAddToDictionary_Click(object sender, System.EventArgs e)
		{
			// Appends the word to the custom file and then builds a new Speller from the main
			// dictionary plus the reloaded custom file, so the word is known to later checks.
			// LoadDictionary gives the new speller the current check-box options. The word also
			// goes on the ignore list, so its remaining copies are skipped in this session. All
			// paths are relative to the working directory.
			string word = wordColl[wordIdx].Value;
			AddWordToCustomDictionary(word, @"..\..\UltimateSpellInclude\CustomDictionary\CustomEnglish.dic"); // update custom dictionary
			LoadDictionary(@"..\..\UltimateSpellInclude\Dictionary\en-US\en-US.dic"); // reload main dictionary
			LoadCustomDictionary(@"..\..\UltimateSpellInclude\CustomDictionary\CustomEnglish.dic"); // reload custom dictionary
			InsertIntoArray(arrIgnoreAll, word);
			ResumeSpellCheck();
		}

		private void AddWordToCustomDictionary(string word, string customDic)
		{
			// Append mode creates the file if it is missing. The file is written one word per
			// line, which is the format LoadCustomDictionary reads back.
			FileStream file = new FileStream(customDic, FileMode.Append, FileAccess.Write, FileShare.ReadWrite);
			StreamWriter writer = new StreamWriter(file);
			writer.WriteLine(word);
			writer.Flush();
			writer.Close();
			file.Close();
		}

		private void SetAnyChangesMade()
		{
			if (!anyChangesMade)
				anyChangesMade = true;
		}

		private void btnChange_Click(object sender, System.EventArgs e)
		{
			// After replacing the word, wordIdx moves forward by the new word count minus one, so
			// the next increment lands on the word that followed. For example, changing "teh" at
			// index 5 to "the cat" sets wordIdx to 6, and the resume goes to 7. An empty
			// replacement, as in delete mode where txtChangeTo is cleared, sets it to 4, and the
			// resume reaches 5, which is now the following word.
			string oldWord = GetCurrentWord();
			string newWord = txtChangeTo.Text;
			int index = wordColl[wordIdx].Index;
			int length = wordColl[wordIdx].Length;

			// delete a repeated word...
			if (btnChange.Text == strDelete)
			{
				// Delete mode is detected from the button caption. The white space before the word
				// is taken in too, so "the the cat" with the second "the" at index 4 loses " the"
				// at 3..6 and becomes "the cat".
				while (index > 0 && char.IsWhiteSpace(textToSpellCheck[index - 1]))
				{
					index--;
					length++;
				}
				oldWord = textToSpellCheck.ToString(index, length);
			}

			// The search range is exactly the old word, or the word plus the whitespace before it,
			// so only that occurrence is replaced.
			textToSpellCheck.Replace(oldWord, newWord, index, length);
			wordIdx += GetWordCount(newWord) - 1;
			txtSpellError.Text = textToSpellCheck.ToString();
			// Both the display and the match list are rebuilt before resuming, because every later
			// offset has shifted.
			PopulateWordColl();
			SetAnyChangesMade();
			ResumeSpellCheck();
		}

		private string ReplaceAllWholeWords(string str, string oldValue, string newValue)
		{
			// oldValue comes from a \w+ match, so it holds only word characters and needs no regex
			// escaping. A $ in newValue is doubled so that it is taken as text.
			return Regex.Replace(str, @"\b" + oldValue + @"\b", newValue.Replace("$", "$$"));
		}

		private void btnChangeAll_Click(object sender, System.EventArgs e)
		{
			string oldWord = GetCurrentWord();
			string newWord = txtChangeTo.Text;
			int index = wordColl[wordIdx].Index;
			
			// do the replacemnet in two steps: the first replacement affects the words before the current word
			// and the second replacement effects the remaining words...
			string text = this.textToSpellCheck.ToString();
			string textBefore = (index > 0 ? text.Substring(0, index) : "");
			string textRemaining = text.Substring(index, text.Length - index);
			InsertIntoArray(arrChangeAll, oldWord);
			// The text is split at the current word so that the change in word count before it can
			// correct wordIdx. Example: in "teh x teh y", the second "teh" (wordIdx 2) becomes
			// "the big". The before part "teh x " grows from 2 words to 3, so wordIdx becomes 2 +
			// 1 + 1 = 4, the second "big", and the resume reaches "y".
			string newTextBefore = ReplaceAllWholeWords(textBefore, oldWord, newWord);
			string newTextRemaining = ReplaceAllWholeWords(textRemaining, oldWord, newWord);
			this.textToSpellCheck = new StringBuilder(newTextBefore + newTextRemaining);

			// subtract the number of old words and correcting the index for the addition of the new word...
			wordIdx += GetWordCount(newTextBefore) - GetWordCount(textBefore) + (GetWordCount(newWord) - 1);

			txtSpellError.Text = this.textToSpellCheck.ToString();
			PopulateWordColl();
			SetAnyChangesMade();
			ResumeSpellCheck();
		}

		private void lbSuggestions_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Copies the chosen suggestion into the change box, unless it is the no-suggestions
			// placeholder.
			if (lbSuggestions.SelectedItem != null)
			{
				string str = lbSuggestions.SelectedItem.ToString();
				if (str != strNoSpellingSuggestions)
					txtChangeTo.Text = str;
			}
		}

		private void Initialize()
		{
			// initialize main and custom dictionaries...
			LoadDictionary(@"..\..\UltimateSpellInclude\Dictionary\en-US\en-US.dic");
			// The custom words are added to the speller that LoadDictionary has just created, so
			// this call must come second.
			LoadCustomDictionary(@"..\..\UltimateSpellInclude\CustomDictionary\CustomEnglish.dic");
			
			PopulateWordColl();
			
			// set default values...
			wordIdx = -1;
			anyChangesMade = false;
			arrIgnoreAll = new ArrayList();
			arrChangeAll = new ArrayList();
			txtSpellError.Text = textToSpellCheck.ToString();
		}

		private void UltimateSpellDialog_Load(object sender, System.EventArgs e)
		{
			// The language strings must be loaded first, because the mode switch and the
			// completion message use strDelete, strChange and the completion text. Empty text
			// skips straight to completion.
			LoadLanguage(@"..\..\UltimateSpellInclude\Language\English.xml");

			Initialize();
			// if we have text to spell check...
			if (textToSpellCheck.Length != 0)
			{
				ResumeSpellCheck();
			}
			else
			{
				HandleSpellCheckComplete();
			}
		}

		private void LoadDictionary(string dic)
		{
			// Replaces any previous speller. The check-box handlers always act on whichever
			// speller is current.
			speller = new Karamasoft.WebControls.UltimateSpell.Speller(dic);
			// A new speller takes the options that the check boxes show.
			speller.IgnoreWordsInUpperCase = cbIgnoreWordsInUppercase.Checked;
			speller.IgnoreWordsInMixedCase = cbIgnoreWordsInMixedCase.Checked;
			speller.IgnoreWordsWithNumbers = cbIgnoreWordsWithNumbers.Checked;
			speller.IgnoreRepeatedWords = cbIgnoreRepeatedWords.Checked;
			speller.IgnoreInternetAddresses = cbIgnoreInternetAddresses.Checked;
			speller.IgnoreEmailAddresses = cbIgnoreEmailAddresses.Checked;
			speller.IgnoreFilenames = cbIgnoreFilenames.Checked;
			speller.IgnoreHtmlTags = cbIgnoreHTMLTags.Checked;
		}

		private void LoadCustomDictionary(string customDic)
		{
			// this method will load a dictionary from file one word at a time. each word is added individually
			// to the Speller object...
			if (File.Exists(customDic))
			{
				// Each line, including an empty one, is passed unchanged to AddWord. A missing
				// file is skipped without error.
				FileStream file = new FileStream(customDic, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
				StreamReader reader = new StreamReader(file);
				string temp;
				while ((temp = reader.ReadLine()) != null)
					speller.AddWord(temp); // this assumes one word per line
				reader.Close();
				file.Close();
			}
		}

		private void LoadLanguage(string language)
		{
			// parse language xml...
			XmlDocument xd = new XmlDocument();
			// With no resolver, external resources referenced by the XML are not fetched. Every
			// child node of the root is expected to carry key and value attributes. A key missing
			// from the file leaves its string null, and NameValueCollection.Get joins duplicate
			// keys with commas.
			xd.XmlResolver = null;
			xd.Load(language);
			NameValueCollection nvc = new NameValueCollection();
			XmlNodeList nl = xd.DocumentElement.ChildNodes;
			foreach (XmlNode xn in nl)
				nvc.Add(xn.Attributes.GetNamedItem("key").Value.Trim(), xn.Attributes.GetNamedItem("value").Value.Trim());

			// load name value collection into global language constants...
			strNotInDictionary = nvc.Get("NotInDictionary");
			strMixedCase = nvc.Get("MixedCase");
			strRepeatedWord = nvc.Get("RepeatedWord");
			strNoSpellingSuggestions = nvc.Get("NoSpellingSuggestions");
			strSpellCheckComplete = nvc.Get("SpellCheckComplete");
			strClickOKToApplyChanges = nvc.Get("ClickOKToApplyChanges");
			strLoading = nvc.Get("Loading");
			strChangeTo = nvc.Get("ChangeTo");
			strSuggestions = nvc.Get("Suggestions");
			strIgnore = nvc.Get("Ignore");
			strIgnoreAll = nvc.Get("IgnoreAll");
			strAddToDictionary = nvc.Get("AddToDictionary");
			strChange = nvc.Get("Change");
			strChangeAll = nvc.Get("ChangeAll");
			strDelete = nvc.Get("Delete");
			strDeleteAll = nvc.Get("DeleteAll");
			strShowOptions = nvc.Get("ShowOptions");
			strHideOptions = nvc.Get("HideOptions");
			strOK = nvc.Get("OK");
			strCancel = nvc.Get("Cancel");
			strIgnoreWordsInUppercase = nvc.Get("IgnoreWordsInUppercase");
			strIgnoreWordsInMixedCase = nvc.Get("IgnoreWordsInMixedCase");
			strIgnoreWordsWithNumbers = nvc.Get("IgnoreWordsWithNumbers");
			strIgnoreRepeatedWords = nvc.Get("IgnoreRepeatedWords");
			strIgnoreInternetAddresses = nvc.Get("IgnoreInternetAddresses");
			strIgnoreEmailAddresses = nvc.Get("IgnoreEmailAddresses");
			strIgnoreFilenames = nvc.Get("IgnoreFilenames");
			strIgnoreHTMLTags = nvc.Get("IgnoreHTMLTags");

			// set language constants to their respective controls...
			lblSpellErrorType.Text = strLoading;
			lblChangeTo.Text = strChangeTo;
			lblSuggestions.Text = strSuggestions;
			btnIgnore.Text = strIgnore;
			btnIgnoreAll.Text = strIgnoreAll;
			btnAddToDictionary.Text = strAddToDictionary;
			btnChange.Text = strChange;
			btnChangeAll.Text = strChangeAll;
			btnOK.Text = strOK;
			btnCancel.Text = strCancel;
			btnShowHideOptions.Text = strShowOptions;
			cbIgnoreWordsInUppercase.Text = strIgnoreWordsInUppercase;
			cbIgnoreWordsInMixedCase.Text = strIgnoreWordsInMixedCase;
			cbIgnoreWordsWithNumbers.Text = strIgnoreWordsWithNumbers;
			cbIgnoreRepeatedWords.Text = strIgnoreRepeatedWords;
			cbIgnoreInternetAddresses.Text = strIgnoreInternetAddresses;
			cbIgnoreEmailAddresses.Text = strIgnoreEmailAddresses;
			cbIgnoreFilenames.Text = strIgnoreFilenames;
			cbIgnoreHTMLTags.Text = strIgnoreHTMLTags;
		}

		private void txtSpellError_Clicked(object sender, System.EventArgs e)
		{
			HighlightSpellError();
		}

		private void btnShowHideOptions_Click(object sender, System.EventArgs e)
		{
			// The form's client height of 301 ends just above the group box at y 302, so the box
			// stays hidden until the form grows by its height plus a 6-pixel margin. The toggle
			// direction is read from the button caption.
			int optionsHeight = gbSpellingOptions.Height + 6;
			if (btnShowHideOptions.Text == strShowOptions)
			{
				btnShowHideOptions.Text = strHideOptions;
				this.Height += optionsHeight;
			}
			else if (btnShowHideOptions.Text == strHideOptions)
			{
				btnShowHideOptions.Text = strShowOptions;
				this.Height -= optionsHeight;
			}
		}

		private void cbIgnoreWordsInUppercase_CheckedChanged(object sender, System.EventArgs e)
		{
			// These handlers change only the current speller, so a new option affects words
			// checked from now on and does not revisit words already passed. LoadDictionary copies
			// the same values to any new speller.
			speller.IgnoreWordsInUpperCase = cbIgnoreWordsInUppercase.Checked;
		}

		private void cbIgnoreWordsInMixedCase_CheckedChanged(object sender, System.EventArgs e)
		{
			speller.IgnoreWordsInMixedCase = cbIgnoreWordsInMixedCase.Checked;
		}

		private void cbIgnoreWordsWithNumbers_CheckedChanged(object sender, System.EventArgs e)
		{
			speller.IgnoreWordsWithNumbers = cbIgnoreWordsWithNumbers.Checked;
		}

		private void cbIgnoreRepeatedWords_CheckedChanged(object sender, System.EventArgs e)
		{
			// ProcessWord also reads this flag directly to decide whether to look for repeated
			// words.
			speller.IgnoreRepeatedWords = cbIgnoreRepeatedWords.Checked;
		}

		private void cbIgnoreInternetAddresses_CheckedChanged(object sender, System.EventArgs e)
		{
			speller.IgnoreInternetAddresses = cbIgnoreInternetAddresses.Checked;
		}

		private void cbIgnoreEmailAddresses_CheckedChanged(object sender, System.EventArgs e)
		{
			speller.IgnoreEmailAddresses = cbIgnoreEmailAddresses.Checked;
		}

		private void cbIgnoreFilenames_CheckedChanged(object sender, System.EventArgs e)
		{
			speller.IgnoreFilenames = cbIgnoreFilenames.Checked;
		}

		private void cbIgnoreHTMLTags_CheckedChanged(object sender, System.EventArgs e)
		{
			speller.IgnoreHtmlTags = cbIgnoreHTMLTags.Checked;
		}
	}
}
