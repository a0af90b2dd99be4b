/*
 * Shows a modal message box with an icon, a short message and an optional collapsible details box,
 * opened through the static DisplayError overloads. Each overload fills the private fields and
 * then calls ShowDialog, and the Load handler reads those fields, so they must be set before the
 * form loads. Load shrinks the form to the message panel, picks the icon, and splits long text so
 * its first line stays in the label and the rest joins the details. It enables the details button
 * only when there are details. That button switches the form between the full designer height and
 * the panel-only height.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace SAP.LogonControlEx
{
    public class ErrorMessageDialog : System.Windows.Forms.Form
    {
        private string m_strText;
        private string m_strTextDetails;
        private int m_nType;
        private string m_strTitle;
        private string m_strOK;
        private string m_strDetails;
        private int m_nCount;
        private bool m_bDetails;
        /// <summary>
        /// Full form height from the designer, captured in the constructor right after
        /// InitializeComponent; restoring it brings the details text box back into view.
        /// </summary>
        private int m_nOriginalHeight;

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Button butOk;
        private System.Windows.Forms.Button butDetails;
        private System.Windows.Forms.Label lblErrorText;
        private System.Windows.Forms.TextBox txtDetailsError;
        private System.Windows.Forms.Panel panMsgFrame;
        private System.Windows.Forms.PictureBox pictureIcon;

        public ErrorMessageDialog()
        {

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            m_strText = "";
            m_strTextDetails = "";
            m_nType = 0;
            m_strTitle = "";
            m_strOK = "";
            m_strDetails = "";
            m_nCount = 0;
            m_bDetails = false;
            m_nOriginalHeight = this.Height;
        }


        private void ErrorMessageDlg_Load(object sender, System.EventArgs e)
        {
            
            // Collapses and centers the form before it is first shown, so it opens with the
            // details box hidden.
            CalculateFormHeight();

            // Callers must pass non-null strings, because Load reads Length on the title, the text
            // and the button captions; an empty title gets the default caption.
            if (m_strTitle.Length == 0)
            {
                m_strTitle = "SAP Logon Control";
            }

            LoadIcon(m_nType);

            // fill in text
            this.Text = m_strTitle;

            if (m_strOK.Length != 0)
            {
                butOk.Text = m_strOK;
            }

            if (m_strDetails.Length != 0)
            {
                butDetails.Text = m_strDetails;
            }

            if (m_strText.Length > 0)
            {
                // Example: a 100-character text with its first '\n' at index 40 keeps 41
                // characters here and moves the other 59 to the front of the details, so the check
                // below puts that first line in the label.
                SplitTextToDetails();
            }

            lblErrorText.Visible = true;
            butOk.Visible = true;
            butDetails.Visible = true;

            // Text that is still 80 characters or longer after splitting (one long line) is never
            // put in the label; it is moved to the start of the details instead.
            if (m_strText.Length < 80)
            {
                lblErrorText.Text = m_strText.Replace("\n", "\r\n");
            }
            else
            {
                m_strTextDetails = m_strText + "\n" + m_strTextDetails;
            }

            butOk.Focus();

            // Without details the toggle stays disabled, so the form can only stay collapsed.
            if (m_strTextDetails.Length == 0)
            {
                butDetails.Enabled = false;
            }
            else
            {
                butDetails.Enabled = true;
                txtDetailsError.Text = m_strTextDetails.Replace("\n", "\r\n");
            }
        }
        private void butOk_Click(object sender, System.EventArgs e)
        {
            DialogResult = DialogResult.OK;
        }

        private void butDetails_Click(object sender, System.EventArgs e)
        {
            OnMessageDetails();
        }

        /// <summary>
        /// Does nothing for text under 80 characters, or when the first '\n' is missing or at index
        /// 0; in those cases a long text stays whole, and Load moves all of it into the details.
        /// </summary>
        private void SplitTextToDetails()
        {

            if (m_strText.Length < 80)
            {
                return;
            }
            string copyOfText = m_strText;
            string copyOfDetails = m_strTextDetails;

            string dummyStr;
            string dummyStr1;

            // Find the first occurance of '\n'
            int nPos = copyOfText.IndexOf("\n");

            // if string exist \n, nPos is index from 0. because first char is not \n, so nPos>0
            if (nPos > 0)
            {
                dummyStr = copyOfText.Remove((nPos + 1)); 		// Save the first line
                m_strText = dummyStr;
                dummyStr = copyOfText.Remove(0, (nPos + 1));       // Save the remains
                dummyStr1 = dummyStr.Replace("\n", "\r\n");	// Convert '\n' to '\r\n'
                dummyStr1 = dummyStr1 + "\r\n" + copyOfDetails; 	// Merge with details
                m_strTextDetails = dummyStr1;
            }
        }

        /// <summary>
        /// Showing the details restores the constructor height without recentering; hiding them
        /// recomputes the collapsed height and recenters through CalculateFormHeight.
        /// </summary>
        private void OnMessageDetails()
        {
            //Show details
            if (false == m_bDetails)
            {
                m_bDetails = true;
                butDetails.Text = "<< &Details";
                this.Height = m_nOriginalHeight;
            }
            else	 // Hide details
            {
                m_bDetails = false;
                butDetails.Text = "&Details >>";
                CalculateFormHeight();
            }
        }

        /// <summary>
        /// Example: a working area 1920 pixels wide and a form 540 pixels wide give X = (1920 -
        /// 540) / 2 = 690.
        /// </summary>
        private void CenterForm()
        {
            //for center 
            int X = (SystemInformation.WorkingArea.Width - this.Width) / 2;
            int Y = (SystemInformation.WorkingArea.Height - this.Height) / 2;
            this.Location = new Point(X, Y);
        }

        private void CalculateFormHeight()
        {
            // The panel is 7 pixels from the top and 79 high, so the client part is 79 + 2 × 7 =
            // 93 pixels, with equal space above and below, plus two frame borders and the caption;
            // the details box at y = 101 falls outside this height.
            this.Height = panMsgFrame.Height + (2 * panMsgFrame.Top) + 
                (2 * SystemInformation.FixedFrameBorderSize.Height) + SystemInformation.CaptionHeight;
            CenterForm();
        }

        /// <summary>
        /// The parameter hides the field of the same name. Each known type maps to a 32×32 system
        /// icon, and the stop type shows the exclamation icon; any other value leaves the picture
        /// as it is.
        /// </summary>
        private void LoadIcon(int m_nType)
        {
            switch (m_nType)
            {
                case (int) BOXT.STOP://Error: this is also Type Stop
                    Icon iconError = new Icon(SystemIcons.Exclamation, 32, 32);
                    pictureIcon.Image = iconError.ToBitmap();
                    break;
                case (int) BOXT.INFORMATION:	//Information
                    Icon iconInfo = new Icon(SystemIcons.Information, 32, 32);
                    pictureIcon.Image = iconInfo.ToBitmap();
                    break;
                case (int) BOXT.QUESTION:		// Confirm
                    Icon iconConfirm = new Icon(SystemIcons.Question, 32, 32);
                    pictureIcon.Image = iconConfirm.ToBitmap();
                    break;
                case (int) BOXT.CON_ERROR:    // CON Error 
                    Icon iconCon_error = new Icon(SystemIcons.Error, 32, 32);
                    pictureIcon.Image = iconCon_error.ToBitmap();
                    break;
            }
        }

        /// <summary>
        /// Blocks until the dialog closes and returns true on every path; splitting of long text
        /// happens only later, in Load.
        /// </summary>
        public static bool DisplayError(string strText, string strTextDetails,
                                         string strTitle, int nType)
        {
            ErrorMessageDialog viewErrorDlg = new ErrorMessageDialog();
            viewErrorDlg.m_strText = strText;
            viewErrorDlg.m_strTextDetails = strTextDetails;
            viewErrorDlg.m_strTitle = strTitle;
            viewErrorDlg.m_nType = nType;

            viewErrorDlg.ShowDialog();

            return true;
        }

        /// <summary>
        /// Uses the exception message as the visible text, the full ToString output with its stack
        /// trace as the details, and the CON_ERROR icon.
        /// </summary>
        public static bool DisplayError(System.Exception Ex)
        {
            ErrorMessageDialog viewErrorDlg = new ErrorMessageDialog();
            viewErrorDlg.m_strText = Ex.Message;
            viewErrorDlg.m_strTextDetails = Ex.ToString();
            viewErrorDlg.m_nType = (int)BOXT.CON_ERROR;    // default is CON_ERROR type

            viewErrorDlg.ShowDialog();

            return true;
        }

        public static bool DisplayError(System.Exception Ex, int nType)
        {
            ErrorMessageDialog viewErrorDlg = new ErrorMessageDialog();
            viewErrorDlg.m_strText = Ex.Message;
            viewErrorDlg.m_strTextDetails = Ex.ToString();

            // This sets the picture before the form loads; m_nType stays 0, and Load then passes 0
            // to LoadIcon, which changes the picture only if 0 is one of the mapped types.
            viewErrorDlg.LoadIcon(nType);

            viewErrorDlg.ShowDialog();

            return true;
        }

        /// <summary>
        /// Designer layout: the icon and both buttons sit inside the bordered panel, and the
        /// details text box sits below it at y = 101, which is why the collapsed height hides it.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ErrorMessageDialog));
            this.butOk = new System.Windows.Forms.Button();
            this.butDetails = new System.Windows.Forms.Button();
            this.lblErrorText = new System.Windows.Forms.Label();
            this.txtDetailsError = new System.Windows.Forms.TextBox();
            this.panMsgFrame = new System.Windows.Forms.Panel();
            this.pictureIcon = new System.Windows.Forms.PictureBox();
            this.panMsgFrame.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureIcon)).BeginInit();
            this.SuspendLayout();
            // 
            // butOk
            // 
            this.butOk.Location = new System.Drawing.Point(422, 13);
            this.butOk.Name = "butOk";
            this.butOk.Size = new System.Drawing.Size(75, 23);
            this.butOk.TabIndex = 0;
            this.butOk.Text = "&OK";
            this.butOk.UseVisualStyleBackColor = true;
            this.butOk.Click += new System.EventHandler(this.butOk_Click);
            // 
            // butDetails
            // 
            this.butDetails.Font = new System.Drawing.Font("Tahoma", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.butDetails.Location = new System.Drawing.Point(422, 42);
            this.butDetails.Name = "butDetails";
            this.butDetails.Size = new System.Drawing.Size(75, 25);
            this.butDetails.TabIndex = 1;
            this.butDetails.Text = "&Details >>";
            this.butDetails.UseVisualStyleBackColor = true;
            this.butDetails.Visible = false;
            this.butDetails.Click += new System.EventHandler(this.butDetails_Click);
            // 
            // lblErrorText
            // 
            this.lblErrorText.AutoSize = true;
            this.lblErrorText.Font = new System.Drawing.Font("Tahoma", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblErrorText.Location = new System.Drawing.Point(66, 21);
            this.lblErrorText.Name = "lblErrorText";
            this.lblErrorText.Size = new System.Drawing.Size(0, 11);
            this.lblErrorText.TabIndex = 3;
            // 
            // txtDetailsError
            // 
            this.txtDetailsError.Font = new System.Drawing.Font("Tahoma", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDetailsError.Location = new System.Drawing.Point(12, 101);
            this.txtDetailsError.Multiline = true;
            this.txtDetailsError.Name = "txtDetailsError";
            this.txtDetailsError.ReadOnly = true;
            this.txtDetailsError.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtDetailsError.Size = new System.Drawing.Size(508, 139);
            this.txtDetailsError.TabIndex = 4;
            // 
            // panMsgFrame
            // 
            this.panMsgFrame.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.panMsgFrame.Controls.Add(this.pictureIcon);
            this.panMsgFrame.Controls.Add(this.butOk);
            this.panMsgFrame.Controls.Add(this.butDetails);
            this.panMsgFrame.Location = new System.Drawing.Point(12, 7);
            this.panMsgFrame.Name = "panMsgFrame";
            this.panMsgFrame.Size = new System.Drawing.Size(508, 79);
            this.panMsgFrame.TabIndex = 5;
            // 
            // pictureIcon
            // 
            this.pictureIcon.Location = new System.Drawing.Point(10, 15);
            this.pictureIcon.Name = "pictureIcon";
            this.pictureIcon.Size = new System.Drawing.Size(100, 50);
            this.pictureIcon.TabIndex = 2;
            this.pictureIcon.TabStop = false;
            // 
            // ErrorMessageDialog
            // 
            this.AcceptButton = this.butOk;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(532, 249);
            this.Controls.Add(this.txtDetailsError);
            this.Controls.Add(this.lblErrorText);
            this.Controls.Add(this.panMsgFrame);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ErrorMessageDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.Text = "SAP Logon Control";
            this.Load += new System.EventHandler(this.ErrorMessageDlg_Load);
            this.panMsgFrame.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureIcon)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
