/*
 * Creates and lays out the logon form's controls: four text boxes with labels in a group box, four
 * buttons beside it and a hidden auto-logon label, with TextChanged and Click handlers wired to
 * the logon code.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
namespace SAP.LogonControlEx
{
    internal partial class LogonCredentialDlg : System.Windows.Forms.Form
    {
        private System.Windows.Forms.GroupBox groupBoxUserData;
        private System.Windows.Forms.Label lblLanguage;
        private System.Windows.Forms.Label lblPassword;
        private System.Windows.Forms.Label lblUser;
        private System.Windows.Forms.Label lblClient;
        private System.Windows.Forms.TextBox txtLanguage;
        private System.Windows.Forms.TextBox txtPassword;
        private System.Windows.Forms.TextBox txtUser;
        private System.Windows.Forms.TextBox txtClient;
        private System.Windows.Forms.Button butOk;
        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.Button butSystem;
        private System.Windows.Forms.Button butPassword;
        private System.Windows.Forms.Label lblAutoLogon;

        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Disposes the component container only when called with disposing true, then the base
            // form.
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        /// <summary>
        /// Client is limited to 3 characters, user to 12, password to 40 and language to 2. User
        /// and language are upper-cased, and Ok and Password start disabled until the TextChanged
        /// handlers enable them.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LogonCredentialDlg));
            this.groupBoxUserData = new System.Windows.Forms.GroupBox();
            this.lblAutoLogon = new System.Windows.Forms.Label();
            this.txtLanguage = new System.Windows.Forms.TextBox();
            this.txtPassword = new System.Windows.Forms.TextBox();
            this.txtUser = new System.Windows.Forms.TextBox();
            this.txtClient = new System.Windows.Forms.TextBox();
            this.lblLanguage = new System.Windows.Forms.Label();
            this.lblPassword = new System.Windows.Forms.Label();
            this.lblUser = new System.Windows.Forms.Label();
            this.lblClient = new System.Windows.Forms.Label();
            this.butOk = new System.Windows.Forms.Button();
            this.butCancel = new System.Windows.Forms.Button();
            this.butSystem = new System.Windows.Forms.Button();
            this.butPassword = new System.Windows.Forms.Button();
            this.groupBoxUserData.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBoxUserData
            // 
            this.groupBoxUserData.Controls.Add(this.txtLanguage);
            this.groupBoxUserData.Controls.Add(this.txtPassword);
            this.groupBoxUserData.Controls.Add(this.txtUser);
            this.groupBoxUserData.Controls.Add(this.txtClient);
            this.groupBoxUserData.Controls.Add(this.lblLanguage);
            this.groupBoxUserData.Controls.Add(this.lblPassword);
            this.groupBoxUserData.Controls.Add(this.lblUser);
            this.groupBoxUserData.Controls.Add(this.lblClient);
            this.groupBoxUserData.Location = new System.Drawing.Point(16, 15);
            this.groupBoxUserData.Margin = new System.Windows.Forms.Padding(4);
            this.groupBoxUserData.Name = "groupBoxUserData";
            this.groupBoxUserData.Padding = new System.Windows.Forms.Padding(4);
            this.groupBoxUserData.Size = new System.Drawing.Size(271, 180);
            this.groupBoxUserData.TabIndex = 0;
            this.groupBoxUserData.TabStop = false;
            this.groupBoxUserData.Text = "User Data";
            // 
            // lblAutoLogon
            // 
            this.lblAutoLogon.AutoSize = true;
            this.lblAutoLogon.Location = new System.Drawing.Point(13, 199);
            this.lblAutoLogon.Name = "lblAutoLogon";
            this.lblAutoLogon.Size = new System.Drawing.Size(174, 17);
            this.lblAutoLogon.TabIndex = 8;
            this.lblAutoLogon.Text = "AutoLogon is in progress..";
            this.lblAutoLogon.Visible = false;
            // 
            // txtLanguage
            // 
            this.txtLanguage.CharacterCasing = CharacterCasing.Upper;
            this.txtLanguage.Location = new System.Drawing.Point(109, 134);
            this.txtLanguage.Margin = new System.Windows.Forms.Padding(4);
            this.txtLanguage.MaxLength = 2;
            this.txtLanguage.Name = "txtLanguage";
            this.txtLanguage.Size = new System.Drawing.Size(47, 22);
            this.txtLanguage.TabIndex = 7;
            // 
            // txtPassword
            // 
            this.txtPassword.Location = new System.Drawing.Point(109, 101);
            this.txtPassword.Margin = new System.Windows.Forms.Padding(4);
            this.txtPassword.MaxLength = 40;
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.PasswordChar = '*';
            this.txtPassword.Size = new System.Drawing.Size(132, 22);
            this.txtPassword.TabIndex = 6;
            this.txtPassword.TextChanged += new System.EventHandler(this.txtPassword_TextChanged);
            // 
            // txtUser
            // 
            this.txtUser.CharacterCasing = CharacterCasing.Upper;
            this.txtUser.Location = new System.Drawing.Point(109, 68);
            this.txtUser.Margin = new System.Windows.Forms.Padding(4);
            this.txtUser.MaxLength = 12;
            this.txtUser.Name = "txtUser";
            this.txtUser.Size = new System.Drawing.Size(132, 22);
            this.txtUser.TabIndex = 5;
            this.txtUser.WordWrap = false;
            this.txtUser.TextChanged += new System.EventHandler(this.txtUser_TextChanged);
            // 
            // txtClient
            // 
            this.txtClient.Location = new System.Drawing.Point(109, 34);
            this.txtClient.Margin = new System.Windows.Forms.Padding(4);
            this.txtClient.MaxLength = 3;
            this.txtClient.Name = "txtClient";
            this.txtClient.Size = new System.Drawing.Size(59, 22);
            this.txtClient.TabIndex = 4;
            this.txtClient.TextChanged += new System.EventHandler(this.txtClient_TextChanged);
            // 
            // lblLanguage
            // 
            this.lblLanguage.AutoSize = true;
            this.lblLanguage.Location = new System.Drawing.Point(13, 139);
            this.lblLanguage.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblLanguage.Name = "lblLanguage";
            this.lblLanguage.Size = new System.Drawing.Size(72, 17);
            this.lblLanguage.TabIndex = 3;
            this.lblLanguage.Text = "Language";
            // 
            // lblPassword
            // 
            this.lblPassword.AutoSize = true;
            this.lblPassword.Location = new System.Drawing.Point(13, 107);
            this.lblPassword.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblPassword.Name = "lblPassword";
            this.lblPassword.Size = new System.Drawing.Size(69, 17);
            this.lblPassword.TabIndex = 2;
            this.lblPassword.Text = "Password";
            // 
            // lblUser
            // 
            this.lblUser.AutoSize = true;
            this.lblUser.Location = new System.Drawing.Point(13, 73);
            this.lblUser.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblUser.Name = "lblUser";
            this.lblUser.Size = new System.Drawing.Size(38, 17);
            this.lblUser.TabIndex = 1;
            this.lblUser.Text = "User";
            // 
            // lblClient
            // 
            this.lblClient.AutoSize = true;
            this.lblClient.Location = new System.Drawing.Point(13, 38);
            this.lblClient.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lblClient.Name = "lblClient";
            this.lblClient.Size = new System.Drawing.Size(43, 17);
            this.lblClient.TabIndex = 0;
            this.lblClient.Text = "Client";
            // 
            // butOk
            // 
            this.butOk.Enabled = false;
            this.butOk.Location = new System.Drawing.Point(303, 26);
            this.butOk.Margin = new System.Windows.Forms.Padding(4);
            this.butOk.Name = "butOk";
            this.butOk.Size = new System.Drawing.Size(100, 28);
            this.butOk.TabIndex = 1;
            this.butOk.Text = "&Ok";
            this.butOk.UseVisualStyleBackColor = true;
            this.butOk.Click += new System.EventHandler(this.butOk_Click);
            // 
            // butCancel
            // 
            this.butCancel.Location = new System.Drawing.Point(303, 62);
            this.butCancel.Margin = new System.Windows.Forms.Padding(4);
            this.butCancel.Name = "butCancel";
            this.butCancel.Size = new System.Drawing.Size(100, 28);
            this.butCancel.TabIndex = 2;
            this.butCancel.Text = "&Cancel";
            this.butCancel.UseVisualStyleBackColor = true;
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // butSystem
            // 
            this.butSystem.Location = new System.Drawing.Point(303, 134);
            this.butSystem.Margin = new System.Windows.Forms.Padding(4);
            this.butSystem.Name = "butSystem";
            this.butSystem.Size = new System.Drawing.Size(100, 28);
            this.butSystem.TabIndex = 3;
            this.butSystem.Text = "&System";
            this.butSystem.UseVisualStyleBackColor = true;
            this.butSystem.Click += new System.EventHandler(this.butSystem_Click);
            // 
            // butPassword
            // 
            this.butPassword.Enabled = false;
            this.butPassword.Location = new System.Drawing.Point(303, 167);
            this.butPassword.Margin = new System.Windows.Forms.Padding(4);
            this.butPassword.Name = "butPassword";
            this.butPassword.Size = new System.Drawing.Size(100, 28);
            this.butPassword.TabIndex = 4;
            this.butPassword.Text = "&Password";

            this.butPassword.UseVisualStyleBackColor = true;
            this.butPassword.Click += new System.EventHandler(this.butPassword_Click);
            // 
            // LogonCredentialDlg
            // 
            this.AcceptButton = this.butOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(419, 220);
            this.Controls.Add(this.lblAutoLogon);
            this.Controls.Add(this.butPassword);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butOk);
            this.Controls.Add(this.groupBoxUserData);
            this.Controls.Add(this.butSystem);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "LogonCredentialDlg";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "SAP Logon";
            this.groupBoxUserData.ResumeLayout(false);
            this.groupBoxUserData.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
