/*
 * A change-password dialog that collects a new password twice and checks it before closing with
 * OK. The caller builds it with or without the current password, may relabel its controls, shows
 * it modally, and then reads GetOldPassword and GetNewPassword. The old-password box is disabled
 * by the designer, so the old password normally comes from the constructor argument. Closing the
 * window any way other than a successful OK results in Cancel.
 */
using System;
using System.Windows.Forms;

namespace SAP.LogonControlEx
{
    /// <summary>
    /// Change Password Dialog in .Net.
    /// </summary>
    /// 

    public partial class PasswordDlg : System.Windows.Forms.Form
    {
        /// <summary>
        /// The valid new-password length range is 1 to 40 characters inclusive; for example, a
        /// 41-character password is rejected.
        /// </summary>
        enum PASSWORDLIMIT {
            PASSWORD_LENGTH_MAX= 40,
            PASSWORD_LENGTH_MIN=1
        };

        private String oldPassword;
        private String newPassword;

        public PasswordDlg()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Keeps the passed password as the old one. A null argument would throw on the length
        /// check.
        /// </summary>
        public PasswordDlg(String strPassword)
        {
            InitializeComponent();
            oldPassword = strPassword;
            if (oldPassword.Length > 0)
            {
                txtNewPassword.Focus();
            }            
        }

        private void txtNewPassword_TextChanged(object sender, EventArgs e)
        {

        }
       

        public void UpdateLocalizedText(string strOldPassword, string strNewPassword, string strConfirmPassword, string strOk, string strCancel)
        {
            lblOldPassword.Text = strOldPassword;
            lblNewPassword.Text = strNewPassword;
            lblConfirmPassword.Text = strConfirmPassword;
            butOK.Text = strOk;
            butCancel.Text = strCancel;
        }

        /// <summary>
        /// A value would be returned to the control depending on the dialog result. --
        /// a) In case of ok would check and/or confirm for password length, repeat password match.
        /// b) In Cancel case no verification of old password for re-logon.
        /// </summary>
        private void butOK_Click(object sender, EventArgs e)
        {
            // The old password is read from the box only when it is enabled; otherwise the
            // constructor value is kept, which is null after the parameterless constructor.
            if (txtOldPassword.Enabled == true)
            {
                oldPassword = txtOldPassword.Text;
            }
                
            // newPassword is stored before validation, so GetNewPassword can return text that was
            // rejected.
            newPassword = txtNewPassword.Text;
            String strRepeatPasswd;
            strRepeatPasswd = txtRepeatPassword.Text;

            // The checks run in order (empty fields, then length, then match), and each failure
            // shows a message and keeps the dialog open.
            if ((newPassword.Length == 0) || (strRepeatPasswd.Length == 0))
            {
                ErrorMessageDialog.DisplayError("Please enter the new password", "", "", 0);
                return;
            }

            if ((newPassword.Length < (int)PASSWORDLIMIT.PASSWORD_LENGTH_MIN) || (newPassword.Length > (int)PASSWORDLIMIT.PASSWORD_LENGTH_MAX))
            {
               ErrorMessageDialog.DisplayError("Invalid new password length", "", "", 0);
                return;
            }

            // Setting DialogResult to OK closes the modal dialog; a case-sensitive mismatch leaves
            // it open.
            if (String.Compare(newPassword, strRepeatPasswd) == 0)
            {
                this.DialogResult = DialogResult.OK;
            }
            else
            {
                ErrorMessageDialog.DisplayError("Passwords specified must be identical", "", "", 0);
                return;
            }
          
        }

        private void butCancel_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            return;
        }

        public String GetOldPassword()
        {
            return oldPassword;
        }

        public String GetNewPassword()
        {
            return newPassword;
        }

        private void PasswordDlg_Load(object sender, EventArgs e)
        {

        }

        private void PasswordDlg_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Closing the dialog from its title bar counts as Cancel (Mono reports UserClosing also
            // when OK set the DialogResult).
            if(e.CloseReason == CloseReason.UserClosing && this.DialogResult != DialogResult.OK)
            {
                this.DialogResult = DialogResult.Cancel;
            }
            
        }

        private void PasswordDlg_FormClosing(object sender, FormClosingEventArgs e)
        {
        }
    }
}
