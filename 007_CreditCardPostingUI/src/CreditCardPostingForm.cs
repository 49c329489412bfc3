/*
 * Builds the window for one credit-card request, choosing its layout in the constructor from the
 * request type: merchant setup screens, a card-swipe box for a sale, or a transaction grid for the
 * other types. The business object made from the request already holds the request's values. The
 * swipe and grid handlers add the card data or the chosen row, then call Process, which runs the
 * transaction and closes the window unless the record is refused. In setup, the gateway manager,
 * merchant list and selection control are reloaded together after each save or delete.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Quatezo.CreditCardProcess;

namespace CreditCardPostingUI
{
    /// <summary>
    /// The window of one request: the merchant setup (Setup; SetupView read-only), the card swipe (Sale), the
    /// voidable or refundable transactions (Void, Refund) or the day's transaction summary (Report).
    /// </summary>
    public class CreditCardPostingForm : Form
    {
        readonly CCTransArgs _request;
        readonly CreditCardPostingBL _bl;
        readonly Properties.Settings _settings = Properties.Settings.Default;
        readonly TextBox _swipe = new TextBox();
        readonly DataGridView _grid = new DataGridView();
        /// <summary>
        /// Set only by ShowSetup. For other request types these stay null, and only setup events
        /// reach the methods that use them.
        /// </summary>
        PaymentGatewayManager _manager;
        GatewayListControl _gatewayList;
        GatewaySelectionControl _selection;

        internal CreditCardPostingForm(CCTransArgs request)
        {
            _request = request;
            _bl = Program.CreateBusinessObject(request);
            Text = "Credit Card " + request.Request;
            switch (request.Request)
            {
                case CCTransArgs.RequestType.Setup:
                case CCTransArgs.RequestType.SetupView:
                    ShowSetup();
                    break;
                case CCTransArgs.RequestType.Sale:
                    ShowSwipe();
                    break;
                // Void, Refund, Report and any other value land here; Main never opens the form
                // for None.
                default:
                    ShowList();
                    break;
            }
        }

        void ShowSetup()
        {
            _manager = new PaymentGatewayManager(_request.GetDatabase(), _settings.GatewayTable,
                _settings.GatewaySelectTable, _request.UseComm, _bl.PremCommServer);
            _manager.LoadRecord();
            _gatewayList = new GatewayListControl(_manager.GatewayList, true) { Dock = DockStyle.Left, ListLabelName = "Merchants" };
            // For SetupView the selection control is disabled, which makes the request read-only
            // while the merchant list stays browsable.
            _selection = new GatewaySelectionControl
            {
                Dock = DockStyle.Fill,
                Enabled = _request.Request == CCTransArgs.RequestType.Setup,
                CurrentUser = _request.AppUser,
                Entities = new List<string>(_request.GetEntityList())
            };
            _gatewayList.ListItemSelected += delegate { ShowSelection(); };
            _selection.SaveButtonClick += Reload;
            _selection.RecordDeleted += Reload;
            // The fill control is added before the left-docked list because docking lays out the
            // last-added control first. This gives the list the left edge and the selection the
            // rest.
            Controls.Add(_selection);
            Controls.Add(_gatewayList);
            ClientSize = new Size(545, 335);
            _gatewayList.ReloadList();
        }

        /// <summary>
        /// Shows where the chosen merchant is remembered for this user, this computer or one of the entities
        /// Setup offers, or a new selection of it.
        /// </summary>
        void ShowSelection()
        {
            PaymentGatewayInfo merchant = (PaymentGatewayInfo)_manager.GatewayList.DataSource[_gatewayList.SelectedIndex];
            PaymentGatewaySelection selection = null;
            // The first matching rule wins: one whose user is the app user, whose system is this
            // computer, or whose non-zero entity is in the request's entity list. Entities are
            // compared as text, so entity 5 matches a list holding "5".
            foreach (PaymentGatewaySelection rule in _manager.GetGatewaySelectionList(merchant.MerchantCode).DataSource)
            {
                if (rule.UserName == _request.AppUser || rule.SystemId == Environment.MachineName
                    || (rule.Entity != 0 && Array.IndexOf(_request.GetEntityList(), rule.Entity.ToString()) >= 0))
                {
                    selection = rule;
                    break;
                }
            }
            if (selection == null)
            {
                selection = _manager.CreateNewGatewaySelection();
                selection.MerchantCode = merchant.MerchantCode;
            }
            _selection.DataSource = selection;
        }

        /// <summary>
        /// Reloads the records, then the list, then the shown selection, since the selection is
        /// looked up from both.
        /// </summary>
        void Reload(object sender, EventArgs e)
        {
            _manager.LoadRecord();
            _gatewayList.ReloadList();
            ShowSelection();
        }

        /// <summary>
        /// The card reader types the card's tracks and Enter into the box.
        /// </summary>
        void ShowSwipe()
        {
            Label prompt = new Label
            {
                Text = string.Format("Swipe the card for {0:0.00} on account {1}", _request.Amount, _request.Account),
                Dock = DockStyle.Top
            };
            _swipe.Dock = DockStyle.Top;
            _swipe.UseSystemPasswordChar = true;
            Button sale = new Button { Text = "&Process", Dock = DockStyle.Bottom };
            // The box is cleared after every attempt, read or not, so the card data does not stay
            // in the control.
            sale.Click += delegate
            {
                if (_bl.ExtractCardData(_swipe.Text))
                    Process();
                else
                    MessageBox.Show("The card could not be read. Please swipe it again.", Text);
                _swipe.Clear();
            };
            // Enter from the card reader presses Process.
            AcceptButton = sale;
            Controls.Add(_swipe);
            Controls.Add(prompt);
            Controls.Add(sale);
            ClientSize = new Size(360, 75);
        }

        void ShowList()
        {
            string[] merchants = _request.GatewayInfo == null ? null : new string[] { _request.GatewayInfo.MerchantCode };
            string table = _settings.TransactionTable;
            // Refund passes the end date first, covering tomorrow back to one year before today;
            // Void and Report cover today only.
            if (_request.Request == CCTransArgs.RequestType.Void)
                _grid.DataSource = _bl.VoidableTransList(table, DateTime.Today, merchants, _request.Entity);
            else if (_request.Request == CCTransArgs.RequestType.Refund)
                _grid.DataSource = _bl.RefundableTransList(table, DateTime.Today.AddDays(1), DateTime.Today.AddYears(-1), merchants, _request.Entity);
            else
                _grid.DataSource = _bl.GetTransactionSummary(table, DateTime.Today, DateTime.Today).TransactionQueue;
            _grid.Dock = DockStyle.Fill;
            _grid.ReadOnly = true;
            _grid.AllowUserToAddRows = false;
            _grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            _grid.MultiSelect = false;
            _grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells;
            Controls.Add(_grid);
            ClientSize = new Size(980, 300);
            if (_request.Request == CCTransArgs.RequestType.Report)
                return;
            Button run = new Button { Text = "&" + _request.Request, Dock = DockStyle.Bottom };
            run.Click += delegate
            {
                if (_grid.CurrentRow == null)
                    return;
                // The cast needs a DataTable or DataView source with ID and AuthTransNo columns,
                // plus Amount for refunds.
                DataRowView row = (DataRowView)_grid.CurrentRow.DataBoundItem;
                _bl.DBInternalId = Convert.ToInt32(row["ID"]);
                _bl.TransactionId = Convert.ToInt32(row["AuthTransNo"]);
                // CreateBusinessObject set Amount to the request amount. A refund moves that to
                // RefundAmount and takes Amount from the row, so a request of 20 against a row of
                // 75 gives RefundAmount 20 and Amount 75.
                if (_request.Request == CCTransArgs.RequestType.Refund)
                {
                    _bl.RefundAmount = _request.Amount;
                    _bl.Amount = Convert.ToDecimal(row["Amount"]);
                }
                Process();
            };
            Controls.Add(run);
        }

        /// <summary>
        /// Runs the transaction and shows its outcome, then the program ends; a record the business object
        /// refuses is shown and can be corrected.
        /// </summary>
        void Process()
        {
            ProcessStatus status;
            try
            {
                // Only a refused record is caught, and the window stays open so the choice or
                // swipe can be corrected; other exceptions are not handled here.
                status = _bl.ProcessTransaction();
            }
            catch (InvalidRecordException ex)
            {
                MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // The status name is followed by each non-empty message on its own line, in the order
            // ProcessMessage, ErrorMessage, PostingError.
            string outcome = status.ToString();
            foreach (string message in new string[] { _bl.ProcessMessage, _bl.ErrorMessage, _bl.PostingError })
            {
                if (!string.IsNullOrEmpty(message))
                    outcome += "\n" + message;
            }
            MessageBox.Show(outcome, Text);
            // Closing the form ends Application.Run in Main, so the program finishes after one
            // transaction.
            Close();
        }
    }
}
