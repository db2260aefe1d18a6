' Job 1 (start) and job 2 (tray).
Public Class StartTests
    ''' <summary>
    ''' Loads with a branch row coded B07 and expects Form1_Load to copy that code into gBranchCode
    ''' and to have seeded a default row with id 99999 in each of the four lookup tables.
    ''' </summary>
    Public Sub TestLoadWritesDefaultRowsAndAddsColumns()
        Using f As New Fixture("B07")
            f.Load()
            Check.Equal("B07", gBranchCode, "branch code")
            Check.Equal("Misc", f.BranchValue("select Category_Name1 from Product_Categories_Level1 where Category_Id1=99999"), "category")
            Check.Equal("Misc", f.BranchValue("select Category_Name2 from Product_Categories_Level2 where Category_Id2=99999"), "brand")
            Check.Equal("Misc", f.BranchValue("select Category_Name2 from SubCategories where Category_Id2=99999"), "sub category")
            Check.Equal("Single", f.BranchValue("select Unit_Name from Unit_Of_Measure where Unit_Id=99999"), "unit")
            ' These four selects check no values; Query throws if a named column is missing, so
            ' each one fails the test unless the load added that column.
            f.Branch("select PLUType, UploadBranchPO from Branch_Information")
            f.Branch("select Transferred from User_ClockIn_ClockOut")
            f.Branch("select Transferred from Purchase_Orders")
            f.Branch("select Transferred from Purchase_Order_Details")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' Loading twice must leave exactly one 99999 row in each table, so the second Form1_Load has
    ''' to update the seeded rows rather than insert them again.
    ''' </summary>
    Public Sub TestSecondLoadUpdatesDefaultRowsInPlace()
        Using f As New Fixture
            f.Load()
            f.Form.Close()
            f.Load()
            Check.Equal(1, f.BranchValue("select count(*) from Product_Categories_Level1 where Category_Id1=99999"), "one default category")
            Check.Equal(1, f.BranchValue("select count(*) from Unit_Of_Measure where Unit_Id=99999"), "one default unit")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>With the database out of reach, opening the links gives up instead of looping between a query and the error log.</summary>
    Public Sub TestUnreachableDatabaseDoesNotLoop()
        Using f As New Fixture
            ' ServerName is shared by every later test, so it is saved here and restored in the
            ' Finally, and OpenConnection runs again there so the links point back at the test
            ' server.
            Dim server As String = ServerName
            ServerName = "127.0.0.1,1"
            Try
                OpenConnection()
                ' Zero is ConnectionState.Closed, so OpenConnection must return with the branch
                ' link closed rather than retrying.
                Check.Equal(0, conn.State, "branch link closed")
            Finally
                ServerName = server
                OpenConnection()
            End Try
        End Using
    End Sub

    Public Sub TestShowButtonsLeavesOnlySyncNowAndLabels()
        Using f As New Fixture
            ' The efp row goes in before Load so that Form1_Load reads ShowButtons=1.
            f.Branch("insert into efp (ShowButtons) values (1)")
            f.Load()
            ' Raise walks up the NotifyIcon's base types until it finds the non-public
            ' OnDoubleClick and invokes it, as a real tray double-click would.
            Fixture.Raise(f.Form.NotifyIcon1, "OnDoubleClick")
            Check.IsTrue(f.Form.Visible, "tray double-click shows the window")
            Check.IsTrue(f.Form.cmdSyncNow.Visible AndAlso f.Form.Label1.Visible AndAlso f.Form.Label2.Visible, "Sync Now and labels shown")
            Check.IsTrue(Not f.Form.cmdImportVAT.Visible AndAlso Not f.Form.cmdExportSalesMaster.Visible, "job buttons hidden")
        End Using
    End Sub

    ''' <summary>
    ''' Here there is no efp row, so the load finds no ShowButtons setting and the job buttons are
    ''' expected to appear while EXIT and the upload button stay hidden.
    ''' </summary>
    Public Sub TestButtonsShownWithoutShowButtons()
        Using f As New Fixture
            f.Load()
            Fixture.Raise(f.Form.NotifyIcon1, "OnDoubleClick")
            Check.IsTrue(f.Form.cmdImportVAT.Visible AndAlso f.Form.cmdExportSalesMaster.Visible, "job buttons shown")
            Check.IsTrue(Not f.Form.cmdClose.Visible AndAlso Not f.Form.cmdUploadToHO.Visible, "EXIT and hidden buttons stay hidden")
        End Using
    End Sub
End Class
