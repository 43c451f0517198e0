Option Strict Off
Option Explicit On
Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	Public WithEvents mnuMethod As System.Windows.Forms.MenuItem
	Public WithEvents mnuMSetDownload As System.Windows.Forms.MenuItem
	Public WithEvents mnuMethodSep1 As System.Windows.Forms.MenuItem
	Public WithEvents mnuNewVESSet As System.Windows.Forms.MenuItem
	Public WithEvents mnuNewMCSet As System.Windows.Forms.MenuItem
	Public WithEvents mnuOpenMSet As System.Windows.Forms.MenuItem
	Public WithEvents mnuData As System.Windows.Forms.MenuItem
	Public WithEvents mnuDataDownload As System.Windows.Forms.MenuItem
	Public WithEvents mnuDataSep1 As System.Windows.Forms.MenuItem
	Public WithEvents mnuDataView As System.Windows.Forms.MenuItem
	Public WithEvents mnuDataExport As System.Windows.Forms.MenuItem
	Public WithEvents mnuExportSurfer As System.Windows.Forms.MenuItem
	Public WithEvents mnuExportIPI2Win As System.Windows.Forms.MenuItem
	Public WithEvents mnuExportRes2DInv As System.Windows.Forms.MenuItem
	Public WithEvents mnuDataDelete As System.Windows.Forms.MenuItem
	Public WithEvents mnuOptions As System.Windows.Forms.MenuItem
	Public WithEvents mnuComPort As System.Windows.Forms.MenuItem
	Public WithEvents _mnuCOM_0 As System.Windows.Forms.MenuItem
	Public WithEvents _mnuCOM_1 As System.Windows.Forms.MenuItem
	Public WithEvents _mnuCOM_2 As System.Windows.Forms.MenuItem
	Public WithEvents _mnuCOM_3 As System.Windows.Forms.MenuItem
	Public WithEvents _mnuCOM_4 As System.Windows.Forms.MenuItem
	Public WithEvents _mnuCOM_5 As System.Windows.Forms.MenuItem
	Public WithEvents _mnuCOM_6 As System.Windows.Forms.MenuItem
	Public WithEvents _mnuCOM_7 As System.Windows.Forms.MenuItem
	Public WithEvents _mnuCOM_8 As System.Windows.Forms.MenuItem
	Public WithEvents _mnuCOM_9 As System.Windows.Forms.MenuItem
	Public WithEvents mnuSetEditProg As System.Windows.Forms.MenuItem
	Public WithEvents mnuHelp As System.Windows.Forms.MenuItem
	Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
	Public WithEvents MainMenu1 As System.Windows.Forms.MainMenu
	Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
	Public WithEvents btnRes3DInv As System.Windows.Forms.Button
	Public WithEvents mnuUpgrade As System.Windows.Forms.MenuItem
	Friend WithEvents pnlPatch As System.Windows.Forms.Panel
	Public WithEvents prbPatch As System.Windows.Forms.ProgressBar
	Friend WithEvents lblPatch As System.Windows.Forms.Label
	Friend WithEvents btnPatch As System.Windows.Forms.Button
	Friend WithEvents mnuNewMC3DSet As System.Windows.Forms.MenuItem
	Public WithEvents btnIx1D As System.Windows.Forms.Button
End Class
