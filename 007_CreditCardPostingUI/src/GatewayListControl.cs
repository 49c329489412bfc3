/*
 * Shows the items of a GatewayRecord's DataSource in a list box and keeps the list's selection and
 * the record's SelectedIndex in step. Assigning DataSet or calling ReloadList refills the list. A
 * selection change in the list writes the index back to the record and then raises
 * ListItemSelected. OnLoad binds the list's SelectedIndex to this control's SelectedIndex, so the
 * record holds the selected index. The Add New button raises AddButtonClick and then disables
 * itself through ReadOnly.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using Quatezo.CreditCardProcess;
using Quatezo.MedicsElite.CustomControls;

namespace CreditCardPostingUI
{

    public class GatewayListControl : UserControl
    {
        #region Public Event Handling

        /// <summary>
        /// Record whose DataSource fills the list and whose SelectedIndex is the selection; while
        /// it is null, refreshes do nothing and SelectedIndex reads -1.
        /// </summary>
        GatewayRecord<ICacheData> _dataSet = null;

        /// <summary>
        /// Fires this event when list item is selected. Use the SelectedIndex property to get the selected item
        /// </summary>
        [Description("Fires this event when list item is selected. Use the SelectedIndex property to get the selected item")]
        public event EventHandler ListItemSelected = null;

        /// <summary>
        /// Occurs when add button is clicked
        /// </summary>
        [Description("Occurs when add button is clicked")]
        public event EventHandler AddButtonClick = null;
        #endregion

        /// <summary>
        /// Get or set the data set object
        /// </summary>
        public GatewayRecord<ICacheData> DataSet
        {
            get { return _dataSet; }
            set { _dataSet = value; RefreshData(); }
        }

        /// <summary>
        /// Get or set the list group box label text
        /// </summary>
        [Browsable(true)]
        public string ListLabelName
        {
            get { return groupBox1.Text; }
            set { groupBox1.Text = value; }
        }

        /// <summary>
        /// get or set Read only flag to enable/disable add New button on the list control
        /// </summary>
        [Browsable(true)]
        public bool ReadOnly
        {
            get
            {
                // ReadOnly is stored only as the Add New button's Enabled state, so the two always
                // read as opposites.
                return !btnAddNew.Enabled;
            }
            set
            {
                btnAddNew.Enabled = !value;
            }
        }

        
        #region Constructor / Destructor

        /// <summary>
        /// Default constructor
        /// </summary>
        public GatewayListControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// constructor
        /// </summary>
        public GatewayListControl(GatewayRecord<ICacheData> obj,bool readOnly)
        {
            InitializeComponent();
            // Assigns the field directly rather than through DataSet, so the list stays empty
            // until DataSet is set or ReloadList is called.
            _dataSet = obj;            
            ReadOnly = readOnly;           
        }


        #endregion

        /// <summary>
        /// get or set the selected item
        /// </summary>
        public int SelectedIndex
        {
            get
            {
                // Without a record there is no selection, reported as -1 like a ListBox with
                // nothing selected.
                if (_dataSet == null) return -1;
                return _dataSet.SelectedIndex;
            }
            set
            {                
                if (_dataSet != null)
                    _dataSet.SelectedIndex = value;

            }
        }

        protected override void OnLoad(EventArgs e)
        {
 	        base.OnLoad(e);
            // Binds the list box's SelectedIndex to this control's SelectedIndex, updating on
            // every property change; added once, when the control loads.
            lstGateway.DataBindings.Add("SelectedIndex", this, "SelectedIndex", true, DataSourceUpdateMode.OnPropertyChanged);


        }
        /// <summary>
        /// Refreshes the data on the control
        /// </summary>
        private void RefreshData()
        {
            if (_dataSet != null)
            {
                if (lstGateway != null)
                {
                    lstGateway.Items.Clear();
                    lstGateway.Items.AddRange(_dataSet.DataSource.ToArray());
                    // When the record has no selection yet and the list has items, the first item
                    // is picked and stored in the record too: 3 items with SelectedIndex -1 gives
                    // index 0 on both. Otherwise the list copies the record's index, which is -1
                    // for an empty list. Setting the list's index can raise SelectedIndexChanged,
                    // which writes it back and raises ListItemSelected.
                    if (_dataSet.SelectedIndex == -1 && lstGateway.Items.Count > 0)
                        lstGateway.SelectedIndex = _dataSet.SelectedIndex = 0;
                    else
                        lstGateway.SelectedIndex = SelectedIndex;
                }
            }
        }

        /// <summary>
        /// Reload dataset and list content
        /// </summary>
        public void ReloadList()
        {
            RefreshData();
        }

        #region EventHandler
        private void lstGateway_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The index is stored in the record before ListItemSelected is raised, so handlers
            // that read SelectedIndex see the new item.
            SelectedIndex = lstGateway.SelectedIndex;
            if (ListItemSelected != null)
                ListItemSelected(this, new EventArgs());
            
        }

        private void btnAddNew_Click(object sender, EventArgs e)
        {
            if (this.AddButtonClick != null)
                AddButtonClick(this, new EventArgs());
            // Runs after the handlers, so the button ends up disabled even if a handler set
            // ReadOnly to false; only a later ReadOnly = false enables it again.
            ReadOnly = true;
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.lstGateway = new System.Windows.Forms.ListBox();
            this.btnAddNew = new System.Windows.Forms.Button();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.lstGateway);
            this.groupBox1.Controls.Add(this.btnAddNew);
            this.groupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox1.Location = new System.Drawing.Point(0, 0);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(226, 216);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Gateway List";
            // 
            // lstGateway
            // 
            this.lstGateway.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lstGateway.FormattingEnabled = true;
            this.lstGateway.Location = new System.Drawing.Point(3, 16);
            this.lstGateway.Name = "lstGateway";
            this.lstGateway.Size = new System.Drawing.Size(220, 173);
            this.lstGateway.TabIndex = 1;
            this.lstGateway.SelectedIndexChanged += new System.EventHandler(this.lstGateway_SelectedIndexChanged);
            // 
            // btnAddNew
            // 
            this.btnAddNew.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnAddNew.Location = new System.Drawing.Point(3, 190);
            this.btnAddNew.Name = "btnAddNew";
            this.btnAddNew.Size = new System.Drawing.Size(220, 23);
            this.btnAddNew.TabIndex = 2;
            this.btnAddNew.Text = "&Add New";
            this.toolTip1.SetToolTip(this.btnAddNew, "Click here to add new record");
            this.btnAddNew.UseVisualStyleBackColor = true;
            this.btnAddNew.Click += new System.EventHandler(this.btnAddNew_Click);
            // 
            // GatewayListControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Name = "GatewayListControl";
            this.Size = new System.Drawing.Size(226, 216);
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        #region Windows Form Designer Variables

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.ListBox lstGateway;
        private System.Windows.Forms.Button btnAddNew;
        private System.Windows.Forms.ToolTip toolTip1;
        #endregion
    }
}
