namespace FileTrans_Csharp
{
    partial class Form1
    {
        /// <summary>
        /// 필수 디자이너 변수입니다.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// 사용 중인 모든 리소스를 정리합니다.
        /// </summary>
        /// <param name="disposing">관리되는 리소스를 삭제해야 하면 true이고, 그렇지 않으면 false입니다.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form 디자이너에서 생성한 코드

        /// <summary>
        /// 디자이너 지원에 필요한 메서드입니다. 
        /// 이 메서드의 내용을 코드 편집기로 수정하지 마세요.
        /// </summary>
        private void InitializeComponent()
        {
            this.dgScaleInfo = new System.Windows.Forms.DataGridView();
            this.IP = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Port = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Model = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Version = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.nudPluCount = new System.Windows.Forms.NumericUpDown();
            this.label1 = new System.Windows.Forms.Label();
            this.btnSendPLU = new System.Windows.Forms.Button();
            this.btnClearState = new System.Windows.Forms.Button();
            this.ListBoxResult = new System.Windows.Forms.ListBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbCountry = new System.Windows.Forms.ComboBox();
            ((System.ComponentModel.ISupportInitialize)(this.dgScaleInfo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudPluCount)).BeginInit();
            this.SuspendLayout();
            // 
            // dgScaleInfo
            // 
            this.dgScaleInfo.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgScaleInfo.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.IP,
            this.Port,
            this.Model,
            this.Version});
            this.dgScaleInfo.Location = new System.Drawing.Point(10, 24);
            this.dgScaleInfo.Name = "dgScaleInfo";
            this.dgScaleInfo.RowTemplate.Height = 23;
            this.dgScaleInfo.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgScaleInfo.Size = new System.Drawing.Size(555, 103);
            this.dgScaleInfo.TabIndex = 2;
            // 
            // IP
            // 
            this.IP.HeaderText = "IP地址";
            this.IP.Name = "IP";
            // 
            // Port
            // 
            this.Port.HeaderText = "端口";
            this.Port.Name = "Port";
            // 
            // Model
            // 
            this.Model.HeaderText = "传输文件";
            this.Model.Name = "Model";
            // 
            // Version
            // 
            this.Version.HeaderText = "版本";
            this.Version.Name = "Version";
            // 
            // nudPluCount
            // 
            this.nudPluCount.Enabled = false;
            this.nudPluCount.Location = new System.Drawing.Point(87, 139);
            this.nudPluCount.Maximum = new decimal(new int[] {
            100000,
            0,
            0,
            0});
            this.nudPluCount.Name = "nudPluCount";
            this.nudPluCount.Size = new System.Drawing.Size(50, 21);
            this.nudPluCount.TabIndex = 10;
            this.nudPluCount.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 143);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(65, 12);
            this.label1.TabIndex = 9;
            this.label1.Text = "商品数目 :";
            // 
            // btnSendPLU
            // 
            this.btnSendPLU.Location = new System.Drawing.Point(189, 415);
            this.btnSendPLU.Name = "btnSendPLU";
            this.btnSendPLU.Size = new System.Drawing.Size(81, 30);
            this.btnSendPLU.TabIndex = 8;
            this.btnSendPLU.Text = "传输数据";
            this.btnSendPLU.UseVisualStyleBackColor = true;
            this.btnSendPLU.Click += new System.EventHandler(this.btnSendPLU_Click);
            // 
            // btnClearState
            // 
            this.btnClearState.Location = new System.Drawing.Point(368, 415);
            this.btnClearState.Name = "btnClearState";
            this.btnClearState.Size = new System.Drawing.Size(85, 30);
            this.btnClearState.TabIndex = 11;
            this.btnClearState.Text = "清空日志";
            this.btnClearState.UseVisualStyleBackColor = true;
            this.btnClearState.Click += new System.EventHandler(this.btnClearState_Click);
            // 
            // ListBoxResult
            // 
            this.ListBoxResult.FormattingEnabled = true;
            this.ListBoxResult.HorizontalScrollbar = true;
            this.ListBoxResult.ItemHeight = 12;
            this.ListBoxResult.Location = new System.Drawing.Point(9, 177);
            this.ListBoxResult.MultiColumn = true;
            this.ListBoxResult.Name = "ListBoxResult";
            this.ListBoxResult.Size = new System.Drawing.Size(555, 232);
            this.ListBoxResult.TabIndex = 12;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(187, 141);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(29, 12);
            this.label2.TabIndex = 13;
            this.label2.Text = "语言";
            this.label2.Visible = false;
            // 
            // cmbCountry
            // 
            this.cmbCountry.Enabled = false;
            this.cmbCountry.FormattingEnabled = true;
            this.cmbCountry.Items.AddRange(new object[] {
            "UN",
            "KOREA",
            "CHINA"});
            this.cmbCountry.Location = new System.Drawing.Point(253, 139);
            this.cmbCountry.Name = "cmbCountry";
            this.cmbCountry.Size = new System.Drawing.Size(85, 20);
            this.cmbCountry.TabIndex = 14;
            this.cmbCountry.Visible = false;
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(568, 453);
            this.Controls.Add(this.cmbCountry);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.ListBoxResult);
            this.Controls.Add(this.btnClearState);
            this.Controls.Add(this.nudPluCount);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btnSendPLU);
            this.Controls.Add(this.dgScaleInfo);
            this.Name = "Form1";
            this.Text = "电子秤传秤工具";
            ((System.ComponentModel.ISupportInitialize)(this.dgScaleInfo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudPluCount)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.DataGridView dgScaleInfo;
        private System.Windows.Forms.DataGridViewTextBoxColumn IP;
        private System.Windows.Forms.DataGridViewTextBoxColumn Port;
        private System.Windows.Forms.DataGridViewTextBoxColumn Model;
        private System.Windows.Forms.DataGridViewTextBoxColumn Version;
        private System.Windows.Forms.NumericUpDown nudPluCount;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button btnSendPLU;
        private System.Windows.Forms.Button btnClearState;
        private System.Windows.Forms.ListBox ListBoxResult;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox cmbCountry;
    }
}
