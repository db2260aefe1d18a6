' Declares the buttons, labels, timers, tray icon and flag fields of a Windows Forms window, along
' with its constructor and disposal logic. Every control field is declared WithEvents, so Handles
' clauses in the partial class can bind to its events once the field is assigned. Construction
' runs the base Form constructor, then field initializers, then InitializeComponent. Dispose
' releases the components container only on an explicit dispose, and then always passes control to
' the base Form.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents cmdImportProductAttributes As System.Windows.Forms.Button
    Friend WithEvents cmdSyncNow As System.Windows.Forms.Button
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    ''' <summary>
    ''' Explicitly starts False for each new form instance. Like PurchaseOrdersUpload, it is
    ''' instance state shared by every member of the partial class.
    ''' </summary>
    Private UploadStarted As Boolean = False
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' MyBase.New must run first so the underlying Form exists before InitializeComponent adds
    ''' controls to it. Field initializers, such as the one that creates NotifyIcon1, run between
    ''' these two steps.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposing is True only on an explicit Dispose call, which is the only case where managed
        ' objects are released. On the finalizer path (False), other managed objects may already
        ' have been finalized, so they are left alone.
        If disposing Then
            ' Components stays Nothing unless something assigned a container to it, so this check
            ' avoids a NullReferenceException.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' Runs on both paths, so the Form's own handle and child controls are always released
        ' after the container.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdImportGRNS As System.Windows.Forms.Button
    Friend WithEvents cmdExportPOS As System.Windows.Forms.Button
    Friend WithEvents cmdEmployeeWorkingHours As System.Windows.Forms.Button
    Friend WithEvents cmdImportSuppliers As System.Windows.Forms.Button
    Friend WithEvents cmdImportBarcodes_suppliers As System.Windows.Forms.Button
    ''' <summary>
    ''' Unlike the other controls, which stay Nothing until assigned, this icon is created by its
    ''' field initializer when the form is constructed.
    ''' </summary>
    Friend WithEvents NotifyIcon1 As New System.Windows.Forms.NotifyIcon
    Friend WithEvents cmdImportBranchStocks_WS As System.Windows.Forms.Button
    Friend WithEvents cmdImportVAT As System.Windows.Forms.Button
    Friend WithEvents cmdExportStockValuation_WS As System.Windows.Forms.Button
    Friend WithEvents cmdExportStockHistory As System.Windows.Forms.Button
    Friend WithEvents cmdExportNImportCreditNotes As System.Windows.Forms.Button
    Friend WithEvents cmdUploadToHO As System.Windows.Forms.Button
    Friend WithEvents cmdImportotherbranchstocks As System.Windows.Forms.Button
    ''' <summary>
    ''' At class level, Dim gives Private access, so this flag has the same visibility as
    ''' UploadStarted.
    ''' </summary>
    Dim PurchaseOrdersUpload As Boolean = False
#End Region
    ''' <summary>
    ''' This field has no initializer, so it holds Nothing until something assigns it.
    ''' </summary>
    Private _PluType As String
    Friend WithEvents cmdUnitOfMeasure As System.Windows.Forms.Button
    Friend WithEvents CmdCategories As System.Windows.Forms.Button
    Friend WithEvents cmdImportseasoncodes As System.Windows.Forms.Button
    Friend WithEvents cmdSubCategories As System.Windows.Forms.Button
    Friend WithEvents cmdImportBrands As System.Windows.Forms.Button
    Friend WithEvents CMDSIZES As System.Windows.Forms.Button
    Friend WithEvents cmdImportProducts As System.Windows.Forms.Button
    Friend WithEvents cmdImportProductPacksInfo As System.Windows.Forms.Button
    Friend WithEvents cmdImportPrices As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cmdImportBarcodes As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents cmdReorderProducts As System.Windows.Forms.Button
    Friend WithEvents cmdFamilyGroupMaster As System.Windows.Forms.Button
    Friend WithEvents cmdExportStockValuation As System.Windows.Forms.Button
    Friend WithEvents cmdFamilyGroupDetail As System.Windows.Forms.Button
    Friend WithEvents cmdExportRefundMaster As System.Windows.Forms.Button
    Friend WithEvents cmdPromotionsMaster As System.Windows.Forms.Button
    Friend WithEvents cmdPromtionsDetails As System.Windows.Forms.Button
    Friend WithEvents cmdImportedDeletedPromotionMasterIDS As System.Windows.Forms.Button
    Friend WithEvents cmdExportRefundDetail As System.Windows.Forms.Button
    Friend WithEvents cmdImportedDeletedPromotionDetailIDS As System.Windows.Forms.Button
    Friend WithEvents cmdImportBranchesList As System.Windows.Forms.Button
    Friend WithEvents cmdExportEndOfDayDetail As System.Windows.Forms.Button
    Friend WithEvents cmdExportStockTransfer As System.Windows.Forms.Button
    Friend WithEvents cmdImportStockTransfer As System.Windows.Forms.Button
    Friend WithEvents cmdImportDeletedFamilyGroupDetail As System.Windows.Forms.Button
    Friend WithEvents cmdExportEndOfDayBalancingMaster As System.Windows.Forms.Button
    Friend WithEvents cmdDeletedFamilyGroupMaster As System.Windows.Forms.Button
    Friend WithEvents cmdImportDeletedBarCodes As System.Windows.Forms.Button
    Friend WithEvents cmdExportSalesMaster As System.Windows.Forms.Button
    Friend WithEvents cmdExportPaymentDetails As System.Windows.Forms.Button
    Friend WithEvents cmdExportSalesDetails As System.Windows.Forms.Button
End Class
