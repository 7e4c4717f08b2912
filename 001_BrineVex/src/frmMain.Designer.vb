Partial Class frmMain
	Inherits System.Windows.Forms.Form

	Friend WithEvents mnuEntryDurations As System.Windows.Forms.MenuItem
	Friend WithEvents mnuEntryFullTimer As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFileMenu As System.Windows.Forms.MenuItem
	Friend WithEvents mnuEditMenu As System.Windows.Forms.MenuItem
	Friend WithEvents mnuToolsMenu As System.Windows.Forms.MenuItem
	Friend WithEvents mnuHelpMenu As System.Windows.Forms.MenuItem
	Friend WithEvents mnuViewMenu As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFindRunningJob As System.Windows.Forms.MenuItem
	Friend WithEvents mnuFind As System.Windows.Forms.MenuItem
	Friend WithEvents mnuSummaries As System.Windows.Forms.MenuItem
	Friend WithEvents tabSummary As System.Windows.Forms.TabPage
	Friend WithEvents tabStats As System.Windows.Forms.TabPage
	Friend WithEvents lblTitle As System.Windows.Forms.Label
	Friend WithEvents lblDetail As System.Windows.Forms.Label
	Friend WithEvents lblWebSite As System.Windows.Forms.Label
	Friend WithEvents lblSupportInfo As System.Windows.Forms.Label
	Friend WithEvents mnuReports As System.Windows.Forms.MenuItem
	Friend WithEvents lblSummaryOf As System.Windows.Forms.Label
	Friend WithEvents cmbSummaryOf As System.Windows.Forms.ComboBox
	Friend WithEvents lblSummaryPeriod As System.Windows.Forms.Label
	Friend WithEvents cmbSummaryPeriod As System.Windows.Forms.ComboBox
	Friend WithEvents pcPieChart As PieControl.Pie
	Friend WithEvents cmdDetailSummary As System.Windows.Forms.Button
	Friend WithEvents cmdReports As System.Windows.Forms.Button
	Friend WithEvents mnuQuickFilter As System.Windows.Forms.MenuItem
	Friend WithEvents mnuCopyItem As System.Windows.Forms.MenuItem
	Friend WithEvents mnuCopyItem2 As System.Windows.Forms.MenuItem
	Friend WithEvents mnuSubCopy2 As System.Windows.Forms.MenuItem
	Friend WithEvents mnuSubCopy As System.Windows.Forms.MenuItem
	Friend WithEvents mnuImport As System.Windows.Forms.MenuItem
	Friend WithEvents tbStartTime As TimeBoxControl.TimeBox
	Friend WithEvents tbEndTime As TimeBoxControl.TimeBox
	Friend WithEvents txtComments As System.Windows.Forms.TextBox
	Friend WithEvents cmdStartStop As System.Windows.Forms.Button
	Friend WithEvents lbldate As System.Windows.Forms.Label
	Friend WithEvents cmdPause As System.Windows.Forms.Button
	Friend WithEvents txtRestTime As System.Windows.Forms.TextBox
	Friend WithEvents lblRest As System.Windows.Forms.Label
	Friend WithEvents lblComments As System.Windows.Forms.Label
	Friend WithEvents lblEnd As System.Windows.Forms.Label
	Friend WithEvents lblStart As System.Windows.Forms.Label
	Friend WithEvents tabEntry As System.Windows.Forms.TabPage
	Friend WithEvents lblduration As System.Windows.Forms.Label
	Friend WithEvents txtDuration As System.Windows.Forms.TextBox
	Friend WithEvents cmdEnterDuration As System.Windows.Forms.Button
	Friend WithEvents cmbDescription As System.Windows.Forms.ComboBox

End Class
