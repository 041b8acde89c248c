/*
 * Dialog asking for a new profile name suffix. Initialize shows the base followed by " (" and
 * moves the text box to start right after it. OK accepts only a non-empty suffix that passes the
 * file-name check against the Profiles folder.
 */
using System;
using System.Windows.Forms;
using CallaRo;

namespace MibeVio
{
	public partial class frmAskProfileName : frmBase
	{
		public frmAskProfileName()
		{
			InitializeComponent();
		}

		public void Initialize(string profileBase)
		{
			this.lblProfileBase.Text = profileBase + " (";
			//
			int left = this.txtProfileSuffix.Left;
			this.txtProfileSuffix.Left = this.lblProfileBase.Right;
			// The width shrinks by the shift so the right edge stays put. For example, left 45 and
			// width 226 with the label ending at 80 give left 80 and width 191.
			this.txtProfileSuffix.Width = this.txtProfileSuffix.Width - (this.txtProfileSuffix.Left - left);
		}

		public string ProfileSuffix
		{
			get
			{
				return this.txtProfileSuffix.Text.Trim();
			}
		}

		private void cmdOK_Click(object sender, EventArgs e)
		{
			if (this.txtProfileSuffix.Text.Trim() == string.Empty)
			{
				MessageBox.Show("Please Enter a Valid Name", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Hand);
				// Resetting to None keeps the dialog open, since cmdOK would otherwise close it
				// with OK.
				this.DialogResult = DialogResult.None;
				return;
			}
			string wrongFileName = string.Empty;
			// On failure, wrongFileName holds the message that is shown.
			if (!PelviLix.modAppUtils.ValidFileName(this.txtProfileSuffix.Text.Trim(), PelviLix.modAppUtils.UserAppPath + "\\Profiles", ref wrongFileName))
			{
				MessageBox.Show(wrongFileName, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Hand);
				this.DialogResult = DialogResult.None;
				return;
			}
			base.Close();
		}

		protected override void TranslateForm()
		{
		}
	}
}
