Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Partial Public Class Form1
	Inherits System.Windows.Forms.Form
#Region " Windows Form Designer generated code "

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Me.cmdImportVAT = New System.Windows.Forms.Button
		Me.cmdUnitOfMeasure = New System.Windows.Forms.Button
		Me.CmdCategories = New System.Windows.Forms.Button
		Me.cmdSubCategories = New System.Windows.Forms.Button
		Me.cmdImportBrands = New System.Windows.Forms.Button
		Me.cmdImportProducts = New System.Windows.Forms.Button
		Me.cmdImportPrices = New System.Windows.Forms.Button
		Me.cmdImportBarcodes = New System.Windows.Forms.Button
		Me.cmdFamilyGroupMaster = New System.Windows.Forms.Button
		Me.cmdFamilyGroupDetail = New System.Windows.Forms.Button
		Me.cmdPromotionsMaster = New System.Windows.Forms.Button
		Me.cmdPromtionsDetails = New System.Windows.Forms.Button
		Me.cmdImportedDeletedPromotionMasterIDS = New System.Windows.Forms.Button
		Me.cmdImportedDeletedPromotionDetailIDS = New System.Windows.Forms.Button
		Me.cmdImportBranchesList = New System.Windows.Forms.Button
		Me.cmdExportStockTransfer = New System.Windows.Forms.Button
		Me.cmdImportStockTransfer = New System.Windows.Forms.Button
		Me.cmdImportDeletedFamilyGroupDetail = New System.Windows.Forms.Button
		Me.cmdDeletedFamilyGroupMaster = New System.Windows.Forms.Button
		Me.cmdImportDeletedBarCodes = New System.Windows.Forms.Button
		Me.cmdExportSalesMaster = New System.Windows.Forms.Button
		Me.cmdExportSalesDetails = New System.Windows.Forms.Button
		Me.cmdExportPaymentDetails = New System.Windows.Forms.Button
		Me.cmdExportEndOfDayBalancingMaster = New System.Windows.Forms.Button
		Me.cmdExportEndOfDayDetail = New System.Windows.Forms.Button
		Me.cmdExportRefundDetail = New System.Windows.Forms.Button
		Me.cmdExportRefundMaster = New System.Windows.Forms.Button
		Me.cmdExportStockValuation = New System.Windows.Forms.Button
		Me.cmdReorderProducts = New System.Windows.Forms.Button
		Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
		Me.cmdClose = New System.Windows.Forms.Button
		Me.lblStatus = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.CMDSIZES = New System.Windows.Forms.Button
		Me.cmdImportseasoncodes = New System.Windows.Forms.Button
		Me.cmdImportotherbranchstocks = New System.Windows.Forms.Button
		Me.cmdUploadToHO = New System.Windows.Forms.Button
		Me.cmdExportNImportCreditNotes = New System.Windows.Forms.Button
		Me.cmdExportStockHistory = New System.Windows.Forms.Button
		Me.cmdExportStockValuation_WS = New System.Windows.Forms.Button
		Me.cmdImportBranchStocks_WS = New System.Windows.Forms.Button
		Me.cmdEmployeeWorkingHours = New System.Windows.Forms.Button
		Me.Label2 = New System.Windows.Forms.Label
		Me.Button1 = New System.Windows.Forms.Button
		Me.cmdImportProductAttributes = New System.Windows.Forms.Button
		Me.cmdImportProductPacksInfo = New System.Windows.Forms.Button
		Me.cmdSyncNow = New System.Windows.Forms.Button
		Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
		Me.cmdImportGRNS = New System.Windows.Forms.Button
		Me.cmdExportPOS = New System.Windows.Forms.Button
		Me.cmdImportSuppliers = New System.Windows.Forms.Button
		Me.cmdImportBarcodes_suppliers = New System.Windows.Forms.Button
		Me.SuspendLayout()
		'
		'cmdImportVAT
		'
		Me.cmdImportVAT.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportVAT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportVAT.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportVAT.ForeColor = System.Drawing.Color.White
		Me.cmdImportVAT.Location = New System.Drawing.Point(0, 0)
		Me.cmdImportVAT.Name = "cmdImportVAT"
		Me.cmdImportVAT.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportVAT.TabIndex = 1
		Me.cmdImportVAT.Text = "IMPORT VAT"
		'
		'cmdUnitOfMeasure
		'
		Me.cmdUnitOfMeasure.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdUnitOfMeasure.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdUnitOfMeasure.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdUnitOfMeasure.ForeColor = System.Drawing.Color.White
		Me.cmdUnitOfMeasure.Location = New System.Drawing.Point(1, 43)
		Me.cmdUnitOfMeasure.Name = "cmdUnitOfMeasure"
		Me.cmdUnitOfMeasure.Size = New System.Drawing.Size(161, 43)
		Me.cmdUnitOfMeasure.TabIndex = 2
		Me.cmdUnitOfMeasure.Text = "IMPORT UNIT OF MEASURE"
		'
		'CmdCategories
		'
		Me.CmdCategories.BackColor = System.Drawing.SystemColors.Desktop
		Me.CmdCategories.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.CmdCategories.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CmdCategories.ForeColor = System.Drawing.Color.White
		Me.CmdCategories.Location = New System.Drawing.Point(1, 131)
		Me.CmdCategories.Name = "CmdCategories"
		Me.CmdCategories.Size = New System.Drawing.Size(161, 43)
		Me.CmdCategories.TabIndex = 3
		Me.CmdCategories.Text = "IMPORT CATEGORIES"
		'
		'cmdSubCategories
		'
		Me.cmdSubCategories.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdSubCategories.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdSubCategories.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdSubCategories.ForeColor = System.Drawing.Color.White
		Me.cmdSubCategories.Location = New System.Drawing.Point(1, 174)
		Me.cmdSubCategories.Name = "cmdSubCategories"
		Me.cmdSubCategories.Size = New System.Drawing.Size(161, 43)
		Me.cmdSubCategories.TabIndex = 4
		Me.cmdSubCategories.Text = "IMPORT SUB  CATEGORIES"
		'
		'cmdImportBrands
		'
		Me.cmdImportBrands.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportBrands.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportBrands.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportBrands.ForeColor = System.Drawing.Color.White
		Me.cmdImportBrands.Location = New System.Drawing.Point(1, 217)
		Me.cmdImportBrands.Name = "cmdImportBrands"
		Me.cmdImportBrands.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportBrands.TabIndex = 5
		Me.cmdImportBrands.Text = "IMPORT BRANDS"
		'
		'cmdImportProducts
		'
		Me.cmdImportProducts.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportProducts.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportProducts.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportProducts.ForeColor = System.Drawing.Color.White
		Me.cmdImportProducts.Location = New System.Drawing.Point(1, 302)
		Me.cmdImportProducts.Name = "cmdImportProducts"
		Me.cmdImportProducts.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportProducts.TabIndex = 6
		Me.cmdImportProducts.Text = "IMPORT PRODUCTS"
		'
		'cmdImportPrices
		'
		Me.cmdImportPrices.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportPrices.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportPrices.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportPrices.ForeColor = System.Drawing.Color.White
		Me.cmdImportPrices.Location = New System.Drawing.Point(1, 345)
		Me.cmdImportPrices.Name = "cmdImportPrices"
		Me.cmdImportPrices.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportPrices.TabIndex = 7
		Me.cmdImportPrices.Text = "IMPORT PRICES"
		'
		'cmdImportBarcodes
		'
		Me.cmdImportBarcodes.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportBarcodes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportBarcodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportBarcodes.ForeColor = System.Drawing.Color.White
		Me.cmdImportBarcodes.Location = New System.Drawing.Point(1, 431)
		Me.cmdImportBarcodes.Name = "cmdImportBarcodes"
		Me.cmdImportBarcodes.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportBarcodes.TabIndex = 8
		Me.cmdImportBarcodes.Text = "IMPORT BARCODES"
		'
		'cmdFamilyGroupMaster
		'
		Me.cmdFamilyGroupMaster.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdFamilyGroupMaster.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdFamilyGroupMaster.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdFamilyGroupMaster.ForeColor = System.Drawing.Color.White
		Me.cmdFamilyGroupMaster.Location = New System.Drawing.Point(346, 334)
		Me.cmdFamilyGroupMaster.Name = "cmdFamilyGroupMaster"
		Me.cmdFamilyGroupMaster.Size = New System.Drawing.Size(104, 43)
		Me.cmdFamilyGroupMaster.TabIndex = 9
		Me.cmdFamilyGroupMaster.Text = "IMPORT FAMILY GROUP MASTER"
		Me.cmdFamilyGroupMaster.Visible = False
		'
		'cmdFamilyGroupDetail
		'
		Me.cmdFamilyGroupDetail.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdFamilyGroupDetail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdFamilyGroupDetail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdFamilyGroupDetail.ForeColor = System.Drawing.Color.White
		Me.cmdFamilyGroupDetail.Location = New System.Drawing.Point(346, 377)
		Me.cmdFamilyGroupDetail.Name = "cmdFamilyGroupDetail"
		Me.cmdFamilyGroupDetail.Size = New System.Drawing.Size(92, 43)
		Me.cmdFamilyGroupDetail.TabIndex = 10
		Me.cmdFamilyGroupDetail.Text = "IMPORT FAMILY GROUP DETAIL"
		Me.cmdFamilyGroupDetail.Visible = False
		'
		'cmdPromotionsMaster
		'
		Me.cmdPromotionsMaster.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdPromotionsMaster.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdPromotionsMaster.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPromotionsMaster.ForeColor = System.Drawing.Color.White
		Me.cmdPromotionsMaster.Location = New System.Drawing.Point(1, 471)
		Me.cmdPromotionsMaster.Name = "cmdPromotionsMaster"
		Me.cmdPromotionsMaster.Size = New System.Drawing.Size(161, 43)
		Me.cmdPromotionsMaster.TabIndex = 11
		Me.cmdPromotionsMaster.Text = "IMPORT PROMOTIONS MASTER"
		'
		'cmdPromtionsDetails
		'
		Me.cmdPromtionsDetails.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdPromtionsDetails.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdPromtionsDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdPromtionsDetails.ForeColor = System.Drawing.Color.White
		Me.cmdPromtionsDetails.Location = New System.Drawing.Point(165, 0)
		Me.cmdPromtionsDetails.Name = "cmdPromtionsDetails"
		Me.cmdPromtionsDetails.Size = New System.Drawing.Size(161, 43)
		Me.cmdPromtionsDetails.TabIndex = 12
		Me.cmdPromtionsDetails.Text = "IMPORT PROMOTIONS DETAILS"
		'
		'cmdImportedDeletedPromotionMasterIDS
		'
		Me.cmdImportedDeletedPromotionMasterIDS.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportedDeletedPromotionMasterIDS.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportedDeletedPromotionMasterIDS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportedDeletedPromotionMasterIDS.ForeColor = System.Drawing.Color.White
		Me.cmdImportedDeletedPromotionMasterIDS.Location = New System.Drawing.Point(330, 275)
		Me.cmdImportedDeletedPromotionMasterIDS.Name = "cmdImportedDeletedPromotionMasterIDS"
		Me.cmdImportedDeletedPromotionMasterIDS.Size = New System.Drawing.Size(112, 44)
		Me.cmdImportedDeletedPromotionMasterIDS.TabIndex = 13
		Me.cmdImportedDeletedPromotionMasterIDS.Text = "IMPORT DELETED PROMOTIONS MASTER"
		Me.cmdImportedDeletedPromotionMasterIDS.Visible = False
		'
		'cmdImportedDeletedPromotionDetailIDS
		'
		Me.cmdImportedDeletedPromotionDetailIDS.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportedDeletedPromotionDetailIDS.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportedDeletedPromotionDetailIDS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportedDeletedPromotionDetailIDS.ForeColor = System.Drawing.Color.White
		Me.cmdImportedDeletedPromotionDetailIDS.Location = New System.Drawing.Point(332, 245)
		Me.cmdImportedDeletedPromotionDetailIDS.Name = "cmdImportedDeletedPromotionDetailIDS"
		Me.cmdImportedDeletedPromotionDetailIDS.Size = New System.Drawing.Size(60, 32)
		Me.cmdImportedDeletedPromotionDetailIDS.TabIndex = 14
		Me.cmdImportedDeletedPromotionDetailIDS.Text = "IMPORT DELETED PROMOTIONS DETAILS"
		Me.cmdImportedDeletedPromotionDetailIDS.Visible = False
		'
		'cmdImportBranchesList
		'
		Me.cmdImportBranchesList.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportBranchesList.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportBranchesList.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportBranchesList.ForeColor = System.Drawing.Color.White
		Me.cmdImportBranchesList.Location = New System.Drawing.Point(165, 43)
		Me.cmdImportBranchesList.Name = "cmdImportBranchesList"
		Me.cmdImportBranchesList.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportBranchesList.TabIndex = 15
		Me.cmdImportBranchesList.Text = "IMPORT BRANCHES LIST"
		'
		'cmdExportStockTransfer
		'
		Me.cmdExportStockTransfer.BackColor = System.Drawing.Color.Indigo
		Me.cmdExportStockTransfer.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportStockTransfer.ForeColor = System.Drawing.Color.White
		Me.cmdExportStockTransfer.Location = New System.Drawing.Point(478, 1)
		Me.cmdExportStockTransfer.Name = "cmdExportStockTransfer"
		Me.cmdExportStockTransfer.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportStockTransfer.TabIndex = 23
		Me.cmdExportStockTransfer.Text = "EXPORT STOCK TRANSFER"
		'
		'cmdImportStockTransfer
		'
		Me.cmdImportStockTransfer.BackColor = System.Drawing.SystemColors.Highlight
		Me.cmdImportStockTransfer.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportStockTransfer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportStockTransfer.ForeColor = System.Drawing.Color.White
		Me.cmdImportStockTransfer.Location = New System.Drawing.Point(165, 86)
		Me.cmdImportStockTransfer.Name = "cmdImportStockTransfer"
		Me.cmdImportStockTransfer.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportStockTransfer.TabIndex = 24
		Me.cmdImportStockTransfer.Text = "IMPORT STOCK TRANSFER"
		'
		'cmdImportDeletedFamilyGroupDetail
		'
		Me.cmdImportDeletedFamilyGroupDetail.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportDeletedFamilyGroupDetail.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportDeletedFamilyGroupDetail.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportDeletedFamilyGroupDetail.ForeColor = System.Drawing.Color.White
		Me.cmdImportDeletedFamilyGroupDetail.Location = New System.Drawing.Point(236, 387)
		Me.cmdImportDeletedFamilyGroupDetail.Name = "cmdImportDeletedFamilyGroupDetail"
		Me.cmdImportDeletedFamilyGroupDetail.Size = New System.Drawing.Size(95, 34)
		Me.cmdImportDeletedFamilyGroupDetail.TabIndex = 32
		Me.cmdImportDeletedFamilyGroupDetail.Text = "IMPORT DELETED FAMILY GROUP DETAIL"
		Me.cmdImportDeletedFamilyGroupDetail.Visible = False
		'
		'cmdDeletedFamilyGroupMaster
		'
		Me.cmdDeletedFamilyGroupMaster.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdDeletedFamilyGroupMaster.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdDeletedFamilyGroupMaster.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdDeletedFamilyGroupMaster.ForeColor = System.Drawing.Color.White
		Me.cmdDeletedFamilyGroupMaster.Location = New System.Drawing.Point(169, 388)
		Me.cmdDeletedFamilyGroupMaster.Name = "cmdDeletedFamilyGroupMaster"
		Me.cmdDeletedFamilyGroupMaster.Size = New System.Drawing.Size(66, 33)
		Me.cmdDeletedFamilyGroupMaster.TabIndex = 31
		Me.cmdDeletedFamilyGroupMaster.Text = "IMPORT DELETED FAMILY GROUP MASTER"
		Me.cmdDeletedFamilyGroupMaster.Visible = False
		'
		'cmdImportDeletedBarCodes
		'
		Me.cmdImportDeletedBarCodes.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportDeletedBarCodes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportDeletedBarCodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportDeletedBarCodes.ForeColor = System.Drawing.Color.White
		Me.cmdImportDeletedBarCodes.Location = New System.Drawing.Point(1, 388)
		Me.cmdImportDeletedBarCodes.Name = "cmdImportDeletedBarCodes"
		Me.cmdImportDeletedBarCodes.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportDeletedBarCodes.TabIndex = 33
		Me.cmdImportDeletedBarCodes.Text = "IMPORT DELETED BARCODES"
		'
		'cmdExportSalesMaster
		'
		Me.cmdExportSalesMaster.BackColor = System.Drawing.Color.Indigo
		Me.cmdExportSalesMaster.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportSalesMaster.ForeColor = System.Drawing.Color.White
		Me.cmdExportSalesMaster.Location = New System.Drawing.Point(478, 34)
		Me.cmdExportSalesMaster.Name = "cmdExportSalesMaster"
		Me.cmdExportSalesMaster.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportSalesMaster.TabIndex = 34
		Me.cmdExportSalesMaster.Text = "EXPORT SALES MASTER"
		'
		'cmdExportSalesDetails
		'
		Me.cmdExportSalesDetails.BackColor = System.Drawing.Color.Indigo
		Me.cmdExportSalesDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportSalesDetails.ForeColor = System.Drawing.Color.White
		Me.cmdExportSalesDetails.Location = New System.Drawing.Point(478, 67)
		Me.cmdExportSalesDetails.Name = "cmdExportSalesDetails"
		Me.cmdExportSalesDetails.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportSalesDetails.TabIndex = 35
		Me.cmdExportSalesDetails.Text = "EXPORT SALES DETAILS"
		'
		'cmdExportPaymentDetails
		'
		Me.cmdExportPaymentDetails.BackColor = System.Drawing.Color.Indigo
		Me.cmdExportPaymentDetails.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportPaymentDetails.ForeColor = System.Drawing.Color.White
		Me.cmdExportPaymentDetails.Location = New System.Drawing.Point(478, 166)
		Me.cmdExportPaymentDetails.Name = "cmdExportPaymentDetails"
		Me.cmdExportPaymentDetails.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportPaymentDetails.TabIndex = 36
		Me.cmdExportPaymentDetails.Text = "EXPORT PAYMENT DETAILS"
		'
		'cmdExportEndOfDayBalancingMaster
		'
		Me.cmdExportEndOfDayBalancingMaster.BackColor = System.Drawing.Color.Indigo
		Me.cmdExportEndOfDayBalancingMaster.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportEndOfDayBalancingMaster.ForeColor = System.Drawing.Color.White
		Me.cmdExportEndOfDayBalancingMaster.Location = New System.Drawing.Point(478, 199)
		Me.cmdExportEndOfDayBalancingMaster.Name = "cmdExportEndOfDayBalancingMaster"
		Me.cmdExportEndOfDayBalancingMaster.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportEndOfDayBalancingMaster.TabIndex = 37
		Me.cmdExportEndOfDayBalancingMaster.Text = "EXPORT END OF BALANCING MASTER"
		'
		'cmdExportEndOfDayDetail
		'
		Me.cmdExportEndOfDayDetail.BackColor = System.Drawing.Color.Indigo
		Me.cmdExportEndOfDayDetail.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportEndOfDayDetail.ForeColor = System.Drawing.Color.White
		Me.cmdExportEndOfDayDetail.Location = New System.Drawing.Point(478, 232)
		Me.cmdExportEndOfDayDetail.Name = "cmdExportEndOfDayDetail"
		Me.cmdExportEndOfDayDetail.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportEndOfDayDetail.TabIndex = 38
		Me.cmdExportEndOfDayDetail.Text = "EXPORT END OF BALANCING DETAIL"
		'
		'cmdExportRefundDetail
		'
		Me.cmdExportRefundDetail.BackColor = System.Drawing.Color.Indigo
		Me.cmdExportRefundDetail.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportRefundDetail.ForeColor = System.Drawing.Color.White
		Me.cmdExportRefundDetail.Location = New System.Drawing.Point(478, 133)
		Me.cmdExportRefundDetail.Name = "cmdExportRefundDetail"
		Me.cmdExportRefundDetail.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportRefundDetail.TabIndex = 40
		Me.cmdExportRefundDetail.Text = "EXPORT REFUND DETAILS"
		'
		'cmdExportRefundMaster
		'
		Me.cmdExportRefundMaster.BackColor = System.Drawing.Color.Indigo
		Me.cmdExportRefundMaster.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportRefundMaster.ForeColor = System.Drawing.Color.White
		Me.cmdExportRefundMaster.Location = New System.Drawing.Point(478, 100)
		Me.cmdExportRefundMaster.Name = "cmdExportRefundMaster"
		Me.cmdExportRefundMaster.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportRefundMaster.TabIndex = 39
		Me.cmdExportRefundMaster.Text = "EXPORT REFUND MASTER"
		'
		'cmdExportStockValuation
		'
		Me.cmdExportStockValuation.BackColor = System.Drawing.Color.Indigo
		Me.cmdExportStockValuation.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportStockValuation.ForeColor = System.Drawing.Color.White
		Me.cmdExportStockValuation.Location = New System.Drawing.Point(478, 265)
		Me.cmdExportStockValuation.Name = "cmdExportStockValuation"
		Me.cmdExportStockValuation.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportStockValuation.TabIndex = 41
		Me.cmdExportStockValuation.Text = "EXPORT STOCK VALUATION"
		'
		'cmdReorderProducts
		'
		Me.cmdReorderProducts.BackColor = System.Drawing.Color.Indigo
		Me.cmdReorderProducts.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdReorderProducts.ForeColor = System.Drawing.Color.White
		Me.cmdReorderProducts.Location = New System.Drawing.Point(478, 298)
		Me.cmdReorderProducts.Name = "cmdReorderProducts"
		Me.cmdReorderProducts.Size = New System.Drawing.Size(110, 33)
		Me.cmdReorderProducts.TabIndex = 42
		Me.cmdReorderProducts.Text = "EXPORT REORDER PRODUCTS"
		'
		'Timer1
		'
		Me.Timer1.Interval = 60000
		'
		'cmdClose
		'
		Me.cmdClose.BackColor = System.Drawing.Color.Red
		Me.cmdClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdClose.ForeColor = System.Drawing.Color.White
		Me.cmdClose.Location = New System.Drawing.Point(456, 470)
		Me.cmdClose.Name = "cmdClose"
		Me.cmdClose.Size = New System.Drawing.Size(132, 43)
		Me.cmdClose.TabIndex = 44
		Me.cmdClose.Text = "EXIT"
		'
		'lblStatus
		'
		Me.lblStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lblStatus.Location = New System.Drawing.Point(161, 432)
		Me.lblStatus.Name = "lblStatus"
		Me.lblStatus.Size = New System.Drawing.Size(424, 35)
		Me.lblStatus.TabIndex = 43
		'
		'Label1
		'
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Location = New System.Drawing.Point(222, 488)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(171, 19)
		Me.Label1.TabIndex = 45
		Me.Label1.Text = "OBSATIA GMS-B"
		'
		'CMDSIZES
		'
		Me.CMDSIZES.BackColor = System.Drawing.SystemColors.Desktop
		Me.CMDSIZES.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.CMDSIZES.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.CMDSIZES.ForeColor = System.Drawing.Color.White
		Me.CMDSIZES.Location = New System.Drawing.Point(1, 261)
		Me.CMDSIZES.Name = "CMDSIZES"
		Me.CMDSIZES.Size = New System.Drawing.Size(161, 43)
		Me.CMDSIZES.TabIndex = 46
		Me.CMDSIZES.Text = "IMPORT SIZES,COLORS"
		'
		'cmdImportseasoncodes
		'
		Me.cmdImportseasoncodes.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportseasoncodes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportseasoncodes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportseasoncodes.ForeColor = System.Drawing.Color.White
		Me.cmdImportseasoncodes.Location = New System.Drawing.Point(1, 87)
		Me.cmdImportseasoncodes.Name = "cmdImportseasoncodes"
		Me.cmdImportseasoncodes.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportseasoncodes.TabIndex = 47
		Me.cmdImportseasoncodes.Text = "IMPORT SEASON CODES"
		'
		'cmdImportotherbranchstocks
		'
		Me.cmdImportotherbranchstocks.BackColor = System.Drawing.Color.Indigo
		Me.cmdImportotherbranchstocks.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportotherbranchstocks.ForeColor = System.Drawing.Color.White
		Me.cmdImportotherbranchstocks.Location = New System.Drawing.Point(166, 346)
		Me.cmdImportotherbranchstocks.Name = "cmdImportotherbranchstocks"
		Me.cmdImportotherbranchstocks.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportotherbranchstocks.TabIndex = 48
		Me.cmdImportotherbranchstocks.Text = "IMPORT ALL STOCKS"
		Me.cmdImportotherbranchstocks.Visible = False
		'
		'cmdUploadToHO
		'
		Me.cmdUploadToHO.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdUploadToHO.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdUploadToHO.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdUploadToHO.ForeColor = System.Drawing.Color.White
		Me.cmdUploadToHO.Location = New System.Drawing.Point(367, 101)
		Me.cmdUploadToHO.Name = "cmdUploadToHO"
		Me.cmdUploadToHO.Size = New System.Drawing.Size(110, 34)
		Me.cmdUploadToHO.TabIndex = 49
		Me.cmdUploadToHO.Text = "UPLOAD TO HO"
		Me.cmdUploadToHO.Visible = False
		'
		'cmdExportNImportCreditNotes
		'
		Me.cmdExportNImportCreditNotes.BackColor = System.Drawing.SystemColors.Highlight
		Me.cmdExportNImportCreditNotes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdExportNImportCreditNotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportNImportCreditNotes.ForeColor = System.Drawing.Color.White
		Me.cmdExportNImportCreditNotes.Location = New System.Drawing.Point(165, 129)
		Me.cmdExportNImportCreditNotes.Name = "cmdExportNImportCreditNotes"
		Me.cmdExportNImportCreditNotes.Size = New System.Drawing.Size(161, 43)
		Me.cmdExportNImportCreditNotes.TabIndex = 50
		Me.cmdExportNImportCreditNotes.Text = "EXPORT/IMPORT CREDIT NOTES"
		Me.cmdExportNImportCreditNotes.Visible = False
		'
		'cmdExportStockHistory
		'
		Me.cmdExportStockHistory.BackColor = System.Drawing.Color.Indigo
		Me.cmdExportStockHistory.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportStockHistory.ForeColor = System.Drawing.Color.White
		Me.cmdExportStockHistory.Location = New System.Drawing.Point(478, 332)
		Me.cmdExportStockHistory.Name = "cmdExportStockHistory"
		Me.cmdExportStockHistory.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportStockHistory.TabIndex = 51
		Me.cmdExportStockHistory.Text = "EXPORT STOCK HISTORY"
		'
		'cmdExportStockValuation_WS
		'
		Me.cmdExportStockValuation_WS.Location = New System.Drawing.Point(478, 365)
		Me.cmdExportStockValuation_WS.Name = "cmdExportStockValuation_WS"
		Me.cmdExportStockValuation_WS.Size = New System.Drawing.Size(108, 32)
		Me.cmdExportStockValuation_WS.TabIndex = 52
		Me.cmdExportStockValuation_WS.Text = "Export Stock Valuation ws"
		'
		'cmdImportBranchStocks_WS
		'
		Me.cmdImportBranchStocks_WS.BackColor = System.Drawing.Color.Indigo
		Me.cmdImportBranchStocks_WS.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportBranchStocks_WS.ForeColor = System.Drawing.Color.White
		Me.cmdImportBranchStocks_WS.Location = New System.Drawing.Point(478, 398)
		Me.cmdImportBranchStocks_WS.Name = "cmdImportBranchStocks_WS"
		Me.cmdImportBranchStocks_WS.Size = New System.Drawing.Size(108, 27)
		Me.cmdImportBranchStocks_WS.TabIndex = 53
		Me.cmdImportBranchStocks_WS.Text = "Import Stocks WS"
		'
		'cmdEmployeeWorkingHours
		'
		Me.cmdEmployeeWorkingHours.BackColor = System.Drawing.Color.Indigo
		Me.cmdEmployeeWorkingHours.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdEmployeeWorkingHours.ForeColor = System.Drawing.Color.White
		Me.cmdEmployeeWorkingHours.Location = New System.Drawing.Point(367, 1)
		Me.cmdEmployeeWorkingHours.Name = "cmdEmployeeWorkingHours"
		Me.cmdEmployeeWorkingHours.Size = New System.Drawing.Size(110, 33)
		Me.cmdEmployeeWorkingHours.TabIndex = 54
		Me.cmdEmployeeWorkingHours.Text = "EXPORT EMPLOYEE WORKING HOURS"
		'
		'Label2
		'
		Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.Location = New System.Drawing.Point(401, 497)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(44, 12)
		Me.Label2.TabIndex = 55
		Me.Label2.Text = "V3.1.2"
		'
		'Button1
		'
		Me.Button1.BackColor = System.Drawing.SystemColors.Desktop
		Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Button1.ForeColor = System.Drawing.Color.White
		Me.Button1.Location = New System.Drawing.Point(367, 136)
		Me.Button1.Name = "Button1"
		Me.Button1.Size = New System.Drawing.Size(110, 34)
		Me.Button1.TabIndex = 56
		Me.Button1.Text = "TEST IMPORT"
		Me.Button1.Visible = False
		'
		'cmdImportProductAttributes
		'
		Me.cmdImportProductAttributes.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportProductAttributes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportProductAttributes.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportProductAttributes.ForeColor = System.Drawing.Color.White
		Me.cmdImportProductAttributes.Location = New System.Drawing.Point(165, 172)
		Me.cmdImportProductAttributes.Name = "cmdImportProductAttributes"
		Me.cmdImportProductAttributes.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportProductAttributes.TabIndex = 57
		Me.cmdImportProductAttributes.Text = "IMPORT PRODUCT ATTRIBUTES"
		Me.cmdImportProductAttributes.Visible = False
		'
		'cmdImportProductPacksInfo
		'
		Me.cmdImportProductPacksInfo.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportProductPacksInfo.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportProductPacksInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportProductPacksInfo.ForeColor = System.Drawing.Color.White
		Me.cmdImportProductPacksInfo.Location = New System.Drawing.Point(165, 215)
		Me.cmdImportProductPacksInfo.Name = "cmdImportProductPacksInfo"
		Me.cmdImportProductPacksInfo.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportProductPacksInfo.TabIndex = 58
		Me.cmdImportProductPacksInfo.Text = "PRODUCTS PACKS INFO"
		Me.cmdImportProductPacksInfo.Visible = False
		'
		'cmdSyncNow
		'
		Me.cmdSyncNow.BackColor = System.Drawing.Color.Red
		Me.cmdSyncNow.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdSyncNow.ForeColor = System.Drawing.Color.White
		Me.cmdSyncNow.Location = New System.Drawing.Point(456, 422)
		Me.cmdSyncNow.Name = "cmdSyncNow"
		Me.cmdSyncNow.Size = New System.Drawing.Size(132, 47)
		Me.cmdSyncNow.TabIndex = 59
		Me.cmdSyncNow.Text = "Sync Now"
		'
		'Timer2
		'
		Me.Timer2.Enabled = True
		Me.Timer2.Interval = 180000
		'
		'cmdImportGRNS
		'
		Me.cmdImportGRNS.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.cmdImportGRNS.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportGRNS.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportGRNS.ForeColor = System.Drawing.Color.White
		Me.cmdImportGRNS.Location = New System.Drawing.Point(367, 67)
		Me.cmdImportGRNS.Name = "cmdImportGRNS"
		Me.cmdImportGRNS.Size = New System.Drawing.Size(110, 33)
		Me.cmdImportGRNS.TabIndex = 61
		Me.cmdImportGRNS.Text = "Import GRNS"
		'
		'cmdExportPOS
		'
		Me.cmdExportPOS.BackColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.cmdExportPOS.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdExportPOS.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdExportPOS.ForeColor = System.Drawing.Color.White
		Me.cmdExportPOS.Location = New System.Drawing.Point(367, 34)
		Me.cmdExportPOS.Name = "cmdExportPOS"
		Me.cmdExportPOS.Size = New System.Drawing.Size(110, 33)
		Me.cmdExportPOS.TabIndex = 60
		Me.cmdExportPOS.Text = "Export POS"
		'
		'cmdImportSuppliers
		'
		Me.cmdImportSuppliers.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportSuppliers.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportSuppliers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportSuppliers.ForeColor = System.Drawing.Color.White
		Me.cmdImportSuppliers.Location = New System.Drawing.Point(165, 258)
		Me.cmdImportSuppliers.Name = "cmdImportSuppliers"
		Me.cmdImportSuppliers.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportSuppliers.TabIndex = 62
		Me.cmdImportSuppliers.Text = "IMPORT SUPPLIERS"
		'
		'cmdImportBarcodes_suppliers
		'
		Me.cmdImportBarcodes_suppliers.BackColor = System.Drawing.SystemColors.Desktop
		Me.cmdImportBarcodes_suppliers.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.cmdImportBarcodes_suppliers.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.cmdImportBarcodes_suppliers.ForeColor = System.Drawing.Color.White
		Me.cmdImportBarcodes_suppliers.Location = New System.Drawing.Point(166, 302)
		Me.cmdImportBarcodes_suppliers.Name = "cmdImportBarcodes_suppliers"
		Me.cmdImportBarcodes_suppliers.Size = New System.Drawing.Size(161, 43)
		Me.cmdImportBarcodes_suppliers.TabIndex = 63
		Me.cmdImportBarcodes_suppliers.Text = "IMPORT BARCODES WITH SUPPLIERS"
		'
		'Form1
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
		Me.BackColor = System.Drawing.Color.LightSteelBlue
		Me.ClientSize = New System.Drawing.Size(588, 514)
		Me.ControlBox = False
		Me.Controls.Add(Me.cmdImportBarcodes_suppliers)
		Me.Controls.Add(Me.cmdImportSuppliers)
		Me.Controls.Add(Me.cmdImportGRNS)
		Me.Controls.Add(Me.cmdExportPOS)
		Me.Controls.Add(Me.cmdSyncNow)
		Me.Controls.Add(Me.cmdImportProductPacksInfo)
		Me.Controls.Add(Me.cmdImportProductAttributes)
		Me.Controls.Add(Me.Button1)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.cmdEmployeeWorkingHours)
		Me.Controls.Add(Me.cmdImportBranchStocks_WS)
		Me.Controls.Add(Me.cmdExportStockValuation_WS)
		Me.Controls.Add(Me.cmdExportStockHistory)
		Me.Controls.Add(Me.cmdExportNImportCreditNotes)
		Me.Controls.Add(Me.cmdUploadToHO)
		Me.Controls.Add(Me.cmdImportotherbranchstocks)
		Me.Controls.Add(Me.cmdImportseasoncodes)
		Me.Controls.Add(Me.CMDSIZES)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.cmdClose)
		Me.Controls.Add(Me.lblStatus)
		Me.Controls.Add(Me.cmdReorderProducts)
		Me.Controls.Add(Me.cmdExportStockValuation)
		Me.Controls.Add(Me.cmdExportRefundDetail)
		Me.Controls.Add(Me.cmdExportRefundMaster)
		Me.Controls.Add(Me.cmdExportEndOfDayDetail)
		Me.Controls.Add(Me.cmdExportEndOfDayBalancingMaster)
		Me.Controls.Add(Me.cmdExportPaymentDetails)
		Me.Controls.Add(Me.cmdExportSalesDetails)
		Me.Controls.Add(Me.cmdExportSalesMaster)
		Me.Controls.Add(Me.cmdImportDeletedBarCodes)
		Me.Controls.Add(Me.cmdImportDeletedFamilyGroupDetail)
		Me.Controls.Add(Me.cmdDeletedFamilyGroupMaster)
		Me.Controls.Add(Me.cmdImportStockTransfer)
		Me.Controls.Add(Me.cmdExportStockTransfer)
		Me.Controls.Add(Me.cmdImportBranchesList)
		Me.Controls.Add(Me.cmdImportedDeletedPromotionDetailIDS)
		Me.Controls.Add(Me.cmdImportedDeletedPromotionMasterIDS)
		Me.Controls.Add(Me.cmdPromtionsDetails)
		Me.Controls.Add(Me.cmdPromotionsMaster)
		Me.Controls.Add(Me.cmdFamilyGroupDetail)
		Me.Controls.Add(Me.cmdFamilyGroupMaster)
		Me.Controls.Add(Me.cmdImportBarcodes)
		Me.Controls.Add(Me.cmdImportPrices)
		Me.Controls.Add(Me.cmdImportProducts)
		Me.Controls.Add(Me.cmdImportBrands)
		Me.Controls.Add(Me.cmdSubCategories)
		Me.Controls.Add(Me.CmdCategories)
		Me.Controls.Add(Me.cmdUnitOfMeasure)
		Me.Controls.Add(Me.cmdImportVAT)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Name = "Form1"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.ResumeLayout(False)

	End Sub

#End Region

End Class
