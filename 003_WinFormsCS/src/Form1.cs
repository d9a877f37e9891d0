/*
 * Shows one window with a multiline text box and a button. Clicking the button sends the selected
 * text, or the whole box when nothing is selected, to a modal spell-check dialog, and writes the
 * returned string back only when the dialog closes with OK.
 */
namespace WinFormsCS
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;

	public class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnSpellCheck;
		private System.Windows.Forms.TextBox txtToSpellCheck;
		/// <summary>
		/// Dispose checks for null here; InitializeComponent never assigns this field.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public Form1()
		{
			InitializeComponent();
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1));
			
			txtToSpellCheck = new System.Windows.Forms.TextBox();
			btnSpellCheck = new System.Windows.Forms.Button();
			this.SuspendLayout();

			// 
			// txtToSpellCheck
			//
			txtToSpellCheck.Location = new System.Drawing.Point(12, 12);
			txtToSpellCheck.MaxLength = 0;
			txtToSpellCheck.Multiline = true;
			txtToSpellCheck.Name = "txtToSpellCheck";
			txtToSpellCheck.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			txtToSpellCheck.Size = new System.Drawing.Size(272, 216);
			txtToSpellCheck.TabIndex = 1;
			txtToSpellCheck.Text = resources.GetString("txtToSpellCheck.Text");
			

			// 
			// btnSpellCheck
			//
			btnSpellCheck.Location = new System.Drawing.Point(209, 238);
			btnSpellCheck.Name = "btnSpellCheck";
			btnSpellCheck.Size = new System.Drawing.Size(75, 23);
			btnSpellCheck.TabIndex = 0;
			btnSpellCheck.Text = "Spell Check";
			btnSpellCheck.Click += new System.EventHandler(this.btnSpellCheck_Click);
			
			// 
			// Form1
			//
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(292, 273);
			this.Controls.Add(btnSpellCheck);
			this.Controls.Add(txtToSpellCheck);
			this.Name = "Form1";
			this.Text = "Form1";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		[STAThread]
		static void Main() 
		{
			// Runs the message loop until Form1 closes.
			Application.Run(new Form1());
		}

		/// <summary>
		/// The selection is checked both before the dialog opens and after it closes. The returned
		/// string replaces whatever is selected at the second check, or the whole text if nothing
		/// is selected then.
		/// </summary>
		private void btnSpellCheck_Click(object sender, System.EventArgs e)
		{
			using (UltimateSpellDialog spellDialog = new UltimateSpellDialog())
			{
				if (txtToSpellCheck.SelectedText != "")
					//Pass the currently selected text
					spellDialog.SetTextToSpellCheck(txtToSpellCheck.SelectedText);
				else
					//No text selected, pass entire contents of TextBox
					spellDialog.SetTextToSpellCheck(txtToSpellCheck.Text);
				
				//Displays the spell checker and blocks program flow until complete
				if (spellDialog.ShowDialog(this) == DialogResult.OK)
				{
					//OK clicked, replace the original text with the returned string
					if (txtToSpellCheck.SelectedText != "")
						txtToSpellCheck.SelectedText = spellDialog.GetTextToSpellCheck();
					else
						txtToSpellCheck.Text = spellDialog.GetTextToSpellCheck();
				}
				spellDialog.Dispose();
			}
		}
	}
}
