namespace AFConnectPC
{
    partial class Welcome
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.tb_rootDir = new System.Windows.Forms.TextBox();
            this.btn_change = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.tb_username = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.tb_password = new System.Windows.Forms.TextBox();
            this.cb_showAtStartup = new System.Windows.Forms.CheckBox();
            this.btn_ok = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 15);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(76, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "Shared folder:";
            // 
            // tb_rootDir
            // 
            this.tb_rootDir.Location = new System.Drawing.Point(100, 12);
            this.tb_rootDir.Name = "tb_rootDir";
            this.tb_rootDir.ReadOnly = true;
            this.tb_rootDir.Size = new System.Drawing.Size(230, 20);
            this.tb_rootDir.TabIndex = 1;
            // 
            // btn_change
            // 
            this.btn_change.Location = new System.Drawing.Point(336, 10);
            this.btn_change.Name = "btn_change";
            this.btn_change.Size = new System.Drawing.Size(75, 23);
            this.btn_change.TabIndex = 2;
            this.btn_change.Text = "Change...";
            this.btn_change.Click += new System.EventHandler(this.btn_change_Click);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(12, 47);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(61, 13);
            this.label2.TabIndex = 3;
            this.label2.Text = "User name:";
            // 
            // tb_username
            // 
            this.tb_username.Location = new System.Drawing.Point(100, 44);
            this.tb_username.Name = "tb_username";
            this.tb_username.Size = new System.Drawing.Size(230, 20);
            this.tb_username.TabIndex = 4;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(12, 79);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(56, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "Password:";
            // 
            // tb_password
            // 
            this.tb_password.Location = new System.Drawing.Point(100, 76);
            this.tb_password.Name = "tb_password";
            this.tb_password.Size = new System.Drawing.Size(230, 20);
            this.tb_password.TabIndex = 6;
            this.tb_password.UseSystemPasswordChar = true;
            // 
            // cb_showAtStartup
            // 
            this.cb_showAtStartup.AutoSize = true;
            this.cb_showAtStartup.Location = new System.Drawing.Point(15, 110);
            this.cb_showAtStartup.Name = "cb_showAtStartup";
            this.cb_showAtStartup.Size = new System.Drawing.Size(178, 17);
            this.cb_showAtStartup.TabIndex = 7;
            this.cb_showAtStartup.Text = "Show this window at startup";
            // 
            // btn_ok
            // 
            this.btn_ok.Location = new System.Drawing.Point(336, 106);
            this.btn_ok.Name = "btn_ok";
            this.btn_ok.Size = new System.Drawing.Size(75, 23);
            this.btn_ok.TabIndex = 8;
            this.btn_ok.Text = "OK";
            this.btn_ok.Click += new System.EventHandler(this.btn_ok_Click);
            // 
            // Welcome
            // 
            this.AcceptButton = this.btn_ok;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(423, 141);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.tb_rootDir);
            this.Controls.Add(this.btn_change);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.tb_username);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.tb_password);
            this.Controls.Add(this.cb_showAtStartup);
            this.Controls.Add(this.btn_ok);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.Name = "Welcome";
            this.Text = "Welcome to Awesome Files Connect";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Welcome_FormClosing);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox tb_rootDir;
        private System.Windows.Forms.Button btn_change;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox tb_username;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox tb_password;
        private System.Windows.Forms.CheckBox cb_showAtStartup;
        private System.Windows.Forms.Button btn_ok;
    }
}
