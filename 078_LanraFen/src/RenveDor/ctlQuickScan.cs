/*
 * Builds one scan condition: two indicator pickers, each with a formula box and a bars-back count,
 * joined by a comparison operator. Initialize fills both pickers from the global indicator list.
 * Picking an indicator opens a parameter dialog, then writes that indicator's ShortNameParam into
 * the matching formula box. Clear resets the row.
 */
using System;
using System.Windows.Forms;
using OSUtility;

namespace RenveDor {
	public partial class ctlQuickScan : UserControl {
		/// <summary>
		/// Stays true while Initialize fills the lists, so the selection handler returns early.
		/// </summary>
		private bool m_initialLoad;
		public ctlQuickScan() {
			InitializeComponent();
		}
		private void ctlQuickScan_Load(
			object sender, EventArgs e) {

		}

		public void Initialize() {
			EldeLin.CIndicatorBase objIndicator = null;
			string strIndicator = null;
			string kkey;

			m_initialLoad = true;

			for(int i = 0; i <= OSVotingEngine.modSDK.gcolAllIndicators.Count - 1; i++) {
				strIndicator = (string)OSVotingEngine.modSDK.gcolAllIndicators.GetByIndex(i);
				objIndicator = OSVotingEngine.CVotingEngineLib.CreateIndicatorObject(strIndicator);
				kkey = objIndicator.ShortNameParam;
				// Indicators whose ShortNameParam contains "(Global" are left out of both lists.
				if(!kkey.Contains("(Global")) {
					cmbIndicator1.Items.Add(new modAppUtils.ListItem(strIndicator, objIndicator.Name));
					cmbIndicator2.Items.Add(new modAppUtils.ListItem(strIndicator, objIndicator.Name));
				}
			}
			m_initialLoad = false;
		}
		private void cmdIndicator_SelectedIndexChanged(
			object sender, EventArgs e) {

			OSUtility.frmPlottable objParamsForm = new OSUtility.frmPlottable();
			EldeLin.CIndicatorBase objIndicator = null;
			string strKey = null;
			string strSelectedIndicatorType = null;
			// Both pickers share this handler; sender decides which formula box gets the result.
			ComboBox cmbSource = (sender == cmbIndicator2) ? cmbIndicator2 : cmbIndicator1;
			TextBox txtTarget = (sender == cmbIndicator2) ? txtFormula2 : txtFormula1;

			if(m_initialLoad) {
				return ;
			}

			// Clear sets SelectedIndex to -1, which raises this event with no item selected.
			if(cmbSource.SelectedItem == null) {
				return ;
			}

			strSelectedIndicatorType = cmbSource.SelectedItem.ToString();
			objIndicator = (EldeLin.CIndicatorBase)OSVotingEngine.modSDK.gcolAllIndicatorObjects[strSelectedIndicatorType];
			strKey = Convert.ToString(OSVotingEngine.modSDK.gcolAllIndicators[strSelectedIndicatorType]);

			objParamsForm.Initialize(
				objIndicator,
				EldeLin.enuPeriodicity.enuPeriodInvalid,
				0,
				true,
				true,
				false,
				OSVotingEngine.modSDK.gcolAllIndicatorObjects);
			objParamsForm.ShowDialog(this);

			// Reads ShortNameParam from the same object that was passed to the dialog.
			txtTarget.Text = objIndicator.ShortNameParam;
		}

		private void button1_Click(object sender, EventArgs e) {
			cmbIndicator1.SelectedIndex = -1;
			// The operator list is DropDownList, so it resets to its first entry, ">".
			cmbOperator.SelectedIndex = 0;
			numBarsBack1.Value = 0;
			txtFormula1.Clear();
			cmbIndicator2.SelectedIndex = -1;
			numBarsBack2.Value = 0;
			txtFormula2.Clear();
		}
	}
}
