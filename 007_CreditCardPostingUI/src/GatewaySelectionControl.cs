/*
 * Lets the user choose where a PaymentGatewaySelection is remembered: nowhere, for the current
 * user, for this computer's machine name, or for an entity picked from the Entities list.
 * RefreshData does nothing until OnLoad has run. It sets the radio buttons and combo box from the
 * record while a flag stops the radio handler from writing back. After that, each radio change
 * rewrites the record's Entity, UserName and SystemId, and Save is enabled when the record reports
 * a modification. Save validates and writes the same fields again. It then deletes the stored
 * record for the no-remember option or saves it otherwise, and raises RecordDeleted or
 * SaveButtonClick.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using Quatezo.CreditCardProcess;
using System.ComponentModel;

namespace CreditCardPostingUI
{
    public class GatewaySelectionControl : UserControl
    {
        #region Variable Declaration
        [Description("Occurs when select button is clicked")]
        public event EventHandler SaveButtonClick = null;
        [Description("Occurs when record is deleted")]
        public event EventHandler RecordDeleted = null;
        PaymentGatewaySelection _data = null;

        /// <summary>
        /// Option code found at the last load or save, starting at 1, the code for no remembering;
        /// rdButtons_CheckedChanged compares it with the code of the checked option to enable Save.
        /// </summary>
        int _origSelect = 1;
        /// <summary>
        /// User name the record had when it was assigned through DataSource. It is reused when the
        /// user option is checked again, so an existing user is kept; otherwise it is empty.
        /// </summary>
        string _dataUserName = string.Empty;
        bool _isLoaded = false;
        /// <summary>
        /// True while RefreshData sets the radio buttons, so their CheckedChanged events do not
        /// change the record.
        /// </summary>
        bool _bDataRefreshing = false;
        string _currentUser = string.Empty;
        #endregion
        #region Public Properties
        /// <summary>
        /// Get or set the data source
        /// </summary>
        [Description("Get or set the data source")]
        public PaymentGatewaySelection DataSource
        {
            get { return _data; }
            set
            {
                _data = value;
                // Reset before the new record is read, so a null record, or one without a user
                // name, keeps no name from a previous record.
                _dataUserName = string.Empty;

                if (_data != null && !string.IsNullOrEmpty(_data.UserName))
                {
                    _dataUserName = _data.UserName;
                }
                RefreshData();
            }

        }

        /// <summary>
        /// Get or set the current user
        /// </summary>

        public string CurrentUser
        {
            get { return _currentUser; }
            set { _currentUser = value; }
        }

        /// <summary>
        /// Get or set the entity collection
        /// </summary>

        List<string> _entities = new List<string>();
        public List<string> Entities
        {
            get { return _entities; }
            // Refreshes because this list is the combo box's DataSource; its strings are matched
            // against Entity.ToString(), so Entity 12 selects the item "12".
            set { _entities = value; RefreshData(); }
        }

        #endregion
        #region Constructor
        public GatewaySelectionControl()
        {
            InitializeComponent();
        }

        public GatewaySelectionControl(PaymentGatewaySelection obj)
        {
            InitializeComponent();
            // The record is kept without capturing its user name, so the user option falls back to
            // CurrentUser; RefreshData runs later, from OnLoad.
            _data = obj;
        }
        #endregion
        #region Custom Methods

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            _isLoaded = true;
            RefreshData();
        }

        public void RefreshData()
        {
            // Does nothing before OnLoad; OnLoad sets the flag and calls this again, so properties
            // assigned earlier take effect then.
            if (_isLoaded == false) return;

            this.SuspendLayout();
            _bDataRefreshing = true;


            // Starts from the no-remember option and an empty combo selection, so a new record, or
            // one with no field set, shows that state.
            rdbNone.Checked = true;

            cmbEntity.DataSource = Entities;
            cmbEntity.SelectedIndex = -1;


            grpMain.Enabled = true;
            if (_data != null)
            {
                // Cleared first because adding a second binding for SelectedItem would throw on a
                // later refresh.
                cmbEntity.DataBindings.Clear();
                cmbEntity.DataBindings.Add("SelectedItem", _data, "Entity", true, DataSourceUpdateMode.OnPropertyChanged);

                // Only stored records pick an option. The checks run in order, so a record with
                // both Entity and UserName set shows as entity.
                if (_data.IsNew() == false)
                {
                    if (_data.Entity != 0)
                    {
                        rdbEntity.Checked = true;
                        cmbEntity.SelectedItem = _data.Entity.ToString();
                        _origSelect = 2;
                    }
                    else if (string.IsNullOrEmpty(_data.UserName) == false)
                    {
                        rdbUser.Checked = true;
                        _origSelect = 3;
                    }
                    else if (string.IsNullOrEmpty(_data.SystemId) == false)
                    {
                        rdbSystem.Checked = true;
                        _origSelect = 4;
                    }

                }
                cmbEntity.Enabled = rdbEntity.Checked;
                // Save starts enabled only if the record already reports a modification.
                btnSelect.Enabled = _data.IsModified();
            }
            else
            {
                grpMain.Enabled = false;
            }


            _bDataRefreshing = false;

            if (rdbEntity.Checked)
                cmbEntity.Focus();

            this.ResumeLayout();
        }

        #endregion

        #region Event Handler

        private void rdButtons_CheckedChanged(object sender, EventArgs e)
        {
            // Ignored while RefreshData sets the buttons.
            if (_bDataRefreshing) return;
            errorProvider1.SetError(cmbEntity, string.Empty);

            int newSelect = 1;
            if (_data != null)
            {
                // All three fields are cleared first, so the record keeps only the field of the
                // checked option; with no option checked, all stay empty.
                _data.Entity = 0;
                _data.SystemId = string.Empty;
                _data.UserName = string.Empty;
                if (rdbEntity.Checked)
                {
                    // Convert.ToInt32 turns the combo's string into the entity number, and turns a
                    // null selection into 0.
                    _data.Entity = Convert.ToInt32(cmbEntity.SelectedItem);
                    newSelect = 4;
                }
                else if (rdbSystem.Checked)
                {
                    _data.SystemId = Environment.MachineName;
                    newSelect = 3;
                }
                else if (rdbUser.Checked)
                {
                    // Keeps the user name the record was loaded with and uses CurrentUser only
                    // when it had none.
                    _data.UserName = _dataUserName;
                    if (string.IsNullOrEmpty(_data.UserName))
                        _data.UserName = CurrentUser;
                    newSelect = 2;
                }

            }

            cmbEntity.Enabled = rdbEntity.Checked;
            // Whenever a record is present, the code comparison is replaced by IsModified.
            btnSelect.Enabled = (newSelect != _origSelect);
            if (_data != null)
                btnSelect.Enabled = _data.IsModified();

        }

        private void ValidateControls()
        {
            // The entity option needs a chosen entity; btnSave_Click catches this exception and
            // shows it next to the combo box.
            if (rdbEntity.Checked && cmbEntity.SelectedItem == null)
            {
                throw new InvalidRecordException("Please select the entity from the list");

            }


        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            try
            {
                ValidateControls();
            }
            catch (InvalidRecordException ex)
            {

                errorProvider1.SetError(cmbEntity, ex.Message);
                return;
            }

            // Checked after validation, so a missing entity is reported even when there is no
            // record.
            if (_data == null) { throw new ArgumentNullException("DataSource"); }

            int newSelect = 1;

            if (rdbEntity.Checked)
            {
                _data.Entity = Convert.ToInt32(cmbEntity.SelectedItem);
                newSelect = 4;

                _data.UserName = _data.SystemId = string.Empty;
            }
            else if (rdbSystem.Checked)
            {
                _data.SystemId = Environment.MachineName;
                newSelect = 3;
                _data.Entity = 0;
                _data.UserName = string.Empty;
            }
            else if (rdbUser.Checked)
            {
                // Unlike the radio handler, Save stores CurrentUser rather than the user name the
                // record was loaded with.
                _data.UserName = CurrentUser;
                newSelect = 2;
                _data.SystemId = string.Empty;
                _data.Entity = 0;

            }
            else
            {
                _data.UserName = _data.SystemId = string.Empty;
                _data.Entity = 0;
            }


            string msg = string.Empty;
            bool deleted = false;
            // Without a Database nothing is stored or deleted and no message is shown, but
            // SaveButtonClick is still raised below.
            if (_data.Database != null)
            {

                try
                {
                    if (newSelect == 1)
                    {
                        // A record that was never stored has nothing to delete, so choosing no
                        // remembering on a new record leaves msg empty and only raises
                        // SaveButtonClick.
                        if (_data.IsNew() == false)
                        {
                            if (MessageBox.Show("Do you really want to delete the selection?",
                                FindForm().Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                            {
                                msg = "Your selection is deleted successfully";
                                _data.DeleteRecord(_data.Database);
                                deleted = true;
                            }

                        }
                    }
                    else
                    {
                        msg = "Your selection is stored successfully";
                        _data.SaveRecord(_data.Database);
                    }
                }
                catch (InvalidRecordException ex)
                {
                    // Shows the error and returns before _origSelect changes and before any event
                    // is raised.
                    MessageBox.Show(ex.Message, FindForm().Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // Recorded even when the delete was declined at the prompt.
                _origSelect = newSelect;
                if (msg.Length > 0)
                    MessageBox.Show(msg, FindForm().Text, MessageBoxButtons.OK, MessageBoxIcon.Information);

            }

            // Exactly one of the two events is raised: RecordDeleted after a confirmed delete,
            // SaveButtonClick on every other path that reaches here.
            if (deleted)
            {
                if (RecordDeleted != null)
                    RecordDeleted(this, new EventArgs());
            }
            else
            {
                if (SaveButtonClick != null)
                    SaveButtonClick(this, new EventArgs());
            }
        }


        #endregion


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.grpMain = new System.Windows.Forms.GroupBox();
            this.label1 = new System.Windows.Forms.Label();
            this.cmbEntity = new System.Windows.Forms.ComboBox();
            this.groupBox9 = new System.Windows.Forms.GroupBox();
            this.rdbEntity = new System.Windows.Forms.RadioButton();
            this.rdbSystem = new System.Windows.Forms.RadioButton();
            this.rdbUser = new System.Windows.Forms.RadioButton();
            this.rdbNone = new System.Windows.Forms.RadioButton();
            this.label12 = new System.Windows.Forms.Label();
            this.btnSelect = new System.Windows.Forms.Button();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.grpMain.SuspendLayout();
            this.groupBox9.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // grpMain
            // 
            this.grpMain.Controls.Add(this.label1);
            this.grpMain.Controls.Add(this.cmbEntity);
            this.grpMain.Controls.Add(this.groupBox9);
            this.grpMain.Controls.Add(this.label12);
            this.grpMain.Controls.Add(this.btnSelect);
            this.grpMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpMain.Location = new System.Drawing.Point(0, 0);
            this.grpMain.Name = "grpMain";
            this.grpMain.Size = new System.Drawing.Size(240, 285);
            this.grpMain.TabIndex = 13;
            this.grpMain.TabStop = false;
            this.grpMain.Text = "Access Control Setting";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(25, 217);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(33, 13);
            this.label1.TabIndex = 12;
            this.label1.Text = "Entity";
            // 
            // cmbEntity
            // 
            this.cmbEntity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbEntity.FormattingEnabled = true;
            this.cmbEntity.Location = new System.Drawing.Point(64, 214);
            this.cmbEntity.Name = "cmbEntity";
            this.cmbEntity.Size = new System.Drawing.Size(115, 21);
            this.cmbEntity.TabIndex = 1;
            this.cmbEntity.TabStop = false;
            // 
            // groupBox9
            // 
            this.groupBox9.Controls.Add(this.rdbEntity);
            this.groupBox9.Controls.Add(this.rdbSystem);
            this.groupBox9.Controls.Add(this.rdbUser);
            this.groupBox9.Controls.Add(this.rdbNone);
            this.groupBox9.Location = new System.Drawing.Point(9, 50);
            this.groupBox9.Name = "groupBox9";
            this.groupBox9.Size = new System.Drawing.Size(221, 156);
            this.groupBox9.TabIndex = 11;
            this.groupBox9.TabStop = false;
            this.groupBox9.Text = "Options";
            // 
            // rdbEntity
            // 
            this.rdbEntity.AutoSize = true;
            this.rdbEntity.Location = new System.Drawing.Point(9, 129);
            this.rdbEntity.Name = "rdbEntity";
            this.rdbEntity.Size = new System.Drawing.Size(134, 17);
            this.rdbEntity.TabIndex = 4;
            this.rdbEntity.TabStop = true;
            this.rdbEntity.Text = "Remember in this entity";
            this.toolTip1.SetToolTip(this.rdbEntity, "Remember the selected merchant in the selected entity");
            this.rdbEntity.UseVisualStyleBackColor = true;
            this.rdbEntity.CheckedChanged += new System.EventHandler(this.rdButtons_CheckedChanged);
            // 
            // rdbSystem
            // 
            this.rdbSystem.AutoSize = true;
            this.rdbSystem.Location = new System.Drawing.Point(9, 96);
            this.rdbSystem.Name = "rdbSystem";
            this.rdbSystem.Size = new System.Drawing.Size(208, 17);
            this.rdbSystem.TabIndex = 3;
            this.rdbSystem.TabStop = true;
            this.rdbSystem.Text = "Remember anyone using this computer";
            this.toolTip1.SetToolTip(this.rdbSystem, "Remember the selected Merchant for anyone using this computer");
            this.rdbSystem.UseVisualStyleBackColor = true;
            this.rdbSystem.CheckedChanged += new System.EventHandler(this.rdButtons_CheckedChanged);
            // 
            // rdbUser
            // 
            this.rdbUser.AutoSize = true;
            this.rdbUser.Location = new System.Drawing.Point(9, 63);
            this.rdbUser.Name = "rdbUser";
            this.rdbUser.Size = new System.Drawing.Size(93, 17);
            this.rdbUser.TabIndex = 2;
            this.rdbUser.TabStop = true;
            this.rdbUser.Text = "Remember me";
            this.toolTip1.SetToolTip(this.rdbUser, "Remember the selected merchant for me");
            this.rdbUser.UseVisualStyleBackColor = true;
            this.rdbUser.CheckedChanged += new System.EventHandler(this.rdButtons_CheckedChanged);
            // 
            // rdbNone
            // 
            this.rdbNone.AutoSize = true;
            this.rdbNone.Location = new System.Drawing.Point(9, 31);
            this.rdbNone.Name = "rdbNone";
            this.rdbNone.Size = new System.Drawing.Size(106, 17);
            this.rdbNone.TabIndex = 1;
            this.rdbNone.TabStop = true;
            this.rdbNone.Text = "&Do not remember";
            this.toolTip1.SetToolTip(this.rdbNone, "Do not remember my selection");
            this.rdbNone.UseVisualStyleBackColor = true;
            this.rdbNone.CheckedChanged += new System.EventHandler(this.rdButtons_CheckedChanged);
            // 
            // label12
            // 
            this.label12.BackColor = System.Drawing.SystemColors.Control;
            this.label12.Dock = System.Windows.Forms.DockStyle.Top;
            this.label12.ForeColor = System.Drawing.SystemColors.ControlText;
            this.label12.Location = new System.Drawing.Point(3, 16);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(234, 34);
            this.label12.TabIndex = 0;
            this.label12.Text = "Please select one of the following options to set the merchant access control setting";
            // 
            // btnSelect
            // 
            this.btnSelect.Location = new System.Drawing.Point(83, 245);
            this.btnSelect.Name = "btnSelect";
            this.btnSelect.Size = new System.Drawing.Size(75, 23);
            this.btnSelect.TabIndex = 2;
            this.btnSelect.Text = "&Save";
            this.btnSelect.UseVisualStyleBackColor = true;
            this.btnSelect.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // GatewaySelectionControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpMain);
            this.Name = "GatewaySelectionControl";
            this.Size = new System.Drawing.Size(240, 285);
            this.grpMain.ResumeLayout(false);
            this.grpMain.PerformLayout();
            this.groupBox9.ResumeLayout(false);
            this.groupBox9.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        #region Windows Form Designer generated variables

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox grpMain;
        private System.Windows.Forms.GroupBox groupBox9;
        private System.Windows.Forms.ComboBox cmbEntity;
        private System.Windows.Forms.RadioButton rdbEntity;
        private System.Windows.Forms.RadioButton rdbSystem;
        private System.Windows.Forms.RadioButton rdbUser;
        private System.Windows.Forms.RadioButton rdbNone;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Button btnSelect;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ErrorProvider errorProvider1;

        #endregion

    }
}
