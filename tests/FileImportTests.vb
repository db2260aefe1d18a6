' Jobs 40-45: files FtpFile fetches from the FTP server into Upload\ beside the exe.
Public Class FileImportTests
    ''' <summary>
    ''' This is the same fixed base time as the download tests. Every file timestamp is an offset
    ''' from it.
    ''' </summary>
    Private ReadOnly T0 As New DateTime(2026, 3, 1, 9, 0, 0)

    ''' <summary>Puts a file on the FTP server as head office writes it: a Catalog root, one element a row.</summary>
    Private Shared Sub Serve(ByVal name As String, ByVal ParamArray rows() As String)
        ' The folder comes from the FTP_FOLDER environment variable, and the name must match the
        ' file the job asks for. Rows are written as raw XML elements, one per line, so callers
        ' must quote their attribute values themselves.
        IO.File.WriteAllText(IO.Path.Combine(Environment.GetEnvironmentVariable("FTP_FOLDER"), name), "<?xml version='1.0'?>" & vbCrLf & "<Catalog>" & vbCrLf & String.Join(vbCrLf, rows) & vbCrLf & "</Catalog>" & vbCrLf)
    End Sub

    Private Function Stamp(ByVal hours As Integer) As String
        ' This gives T0 plus the given hours in the sortable year-month-day, T, hour-minute-second
        ' form, with no zone. The check on the ModifiedDateTime of group 3 expects it to be read
        ' back exactly.
        Return T0.AddHours(hours).ToString("yyyy-MM-ddTHH:mm:ss")
    End Function

    ''' <summary>A group is added, or updated only when the file's row is newer.</summary>
    Public Sub TestImportFamilyGroupMasterNewerOnly()
        Using f As New Fixture
            f.Load()
            ' Group 1's branch time is T0, so the file's T0+1h is newer and must overwrite the
            ' group, with ModifiedBy becoming 0001.
            f.Branch("insert into Product_FamilyGroup_Master values (1, 'Old', null, @p0, @p0, 'X', 'X')", T0)
            ' Group 2's branch time is T0+2h, later than the file's T0+1h, so the file's 'Stale'
            ' must be ignored and 'Kept' stays.
            f.Branch("insert into Product_FamilyGroup_Master values (2, 'Kept', null, @p0, @p1, 'X', 'X')", T0, T0.AddHours(2))
            Serve("Product_FamilyGroup_Master.XML",
                  "<G FamilyGroupID=""1"" FamilyGroupName=""Trainers"" Description=""Sport"" CreatedDateTime=""" & Stamp(0) & """ ModifiedDateTime=""" & Stamp(1) & """/>",
                  "<G FamilyGroupID=""2"" FamilyGroupName=""Stale"" Description="""" CreatedDateTime=""" & Stamp(0) & """ ModifiedDateTime=""" & Stamp(1) & """/>",
                  "<G FamilyGroupID=""3"" FamilyGroupName=""Boots"" Description="""" CreatedDateTime=""" & Stamp(0) & """ ModifiedDateTime=""" & Stamp(1) & """/>")
            Fixture.Click(f.Form.cmdFamilyGroupMaster)
            Check.Equal("1|Trainers|0001;2|Kept|X;3|Boots|0001", f.BranchRows("select FamilyGroupID, FamilyGroupName, ModifiedBy from Product_FamilyGroup_Master order by FamilyGroupID"), "groups")
            Check.Equal(T0.AddHours(1), f.BranchValue("select ModifiedDateTime from Product_FamilyGroup_Master where FamilyGroupID=3"), "date read")
            Check.Equal(1, f.Status("Family Group Master"), "status")
            f.NoErrors()
        End Using
    End Sub

    Public Sub TestImportFamilyGroupDetail()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Product_FamilyGroup_Detail values (11, 1, 'OLD', @p0, @p0, 'X', 'X')", T0)
            Serve("Product_FamilyGroup_Detail.XML",
                  "<D FamilyGroup_DetailId=""10"" FamilyGroup_MasterID=""1"" CentralProductCode=""P1"" CreatedDateTime=""" & Stamp(0) & """ ModifiedDateTime=""" & Stamp(1) & """/>",
                  "<D FamilyGroup_DetailId=""11"" FamilyGroup_MasterID=""1"" CentralProductCode=""P2"" CreatedDateTime=""" & Stamp(0) & """ ModifiedDateTime=""" & Stamp(1) & """/>")
            Fixture.Click(f.Form.cmdFamilyGroupDetail)
            Check.Equal("10|1|P1;11|1|P2", f.BranchRows("select FamilyGroup_DetailId, FamilyGroup_MasterID, CentralProductCode from Product_FamilyGroup_Detail order by FamilyGroup_DetailId"), "group lines")
            Check.Equal(1, f.Status("Family Group Detail"), "status")
            f.NoErrors()
        End Using
    End Sub

    Public Sub TestImportDeletedPromotionsMasterAndDetail()
        Using f As New Fixture
            f.Load()
            ' Each promotion id gets two lines, id*10 and id*10+1: 10 and 11, 20 and 21, 30 and
            ' 31.
            For id As Integer = 1 To 3
                f.Branch("insert into Promotions_Master (Promotion_Id, Promotion_Name) values (@p0, 'P')", id)
                f.Branch("insert into Promotions_Detail (Promotion_DetailID, Promotion_MasterID) values (@p0, @p1)", id * 10, id)
                f.Branch("insert into Promotions_Detail (Promotion_DetailID, Promotion_MasterID) values (@p0, @p1)", id * 10 + 1, id)
            Next
            ' The master file lists 1 and 2, so promotion 3 must go. Those ids must also be saved
            ' under 'Promotions Master', where the promotions download later reads them as the
            ' list to keep.
            Serve("Promotions_MasterIDS.XML", "<M Promotion_Id=""1""/>", "<M Promotion_Id=""2""/>")
            Serve("Promotions_DetailIDS.XML", "<D Promotion_DetailID=""10""/>", "<D Promotion_DetailID=""20""/>", "<D Promotion_DetailID=""21""/>")
            Fixture.Click(f.Form.cmdImportedDeletedPromotionMasterIDS)
            Check.Equal("1;2", f.BranchRows("select Promotion_Id from Promotions_Master order by Promotion_Id"), "promotions left")
            Check.Equal("1;2", f.BranchRows("select IDValue from DeletedTableIDS where TableName='Promotions Master' order by IDValue"), "IDs kept for the promotions import")
            Fixture.Click(f.Form.cmdImportedDeletedPromotionDetailIDS)
            ' The detail file lists 10, 20 and 21. Every other line, whether 11 or the lines of
            ' removed promotion 3, is expected to be gone.
            Check.Equal("10;20;21", f.BranchRows("select Promotion_DetailID from Promotions_Detail order by Promotion_DetailID"), "lines left")
            Check.Equal(1, f.Status("Promotion MasterIDS"), "status")
            Check.Equal(1, f.Status("Promotion DetailIDS"), "detail status")
            f.NoErrors()
        End Using
    End Sub

    Public Sub TestImportDeletedFamilyGroupsMasterAndDetail()
        Using f As New Fixture
            f.Load()
            For id As Integer = 1 To 2
                f.Branch("insert into Product_FamilyGroup_Master (FamilyGroupID, FamilyGroupName) values (@p0, 'G')", id)
                f.Branch("insert into Product_FamilyGroup_Detail (FamilyGroup_DetailId, FamilyGroup_MasterID) values (@p0, @p1)", id * 10, id)
                f.Branch("insert into Product_FamilyGroup_Detail (FamilyGroup_DetailId, FamilyGroup_MasterID) values (@p0, @p1)", id * 10 + 1, id)
            Next
            Serve("FamilyGroup_MASTERIDS.XML", "<M FamilyGroupID=""1""/>")
            Serve("FamilyGroup_DetailIDS.XML", "<D FamilyGroup_DetailId=""11""/>")
            Fixture.Click(f.Form.cmdDeletedFamilyGroupMaster)
            Check.Equal("1|10;1|11", f.BranchRows("select FamilyGroup_MasterID, FamilyGroup_DetailId from Product_FamilyGroup_Detail order by FamilyGroup_DetailId"), "lines of group 2 gone")
            Check.Equal("1", f.BranchRows("select FamilyGroupID from Product_FamilyGroup_Master"), "group 2 gone")
            Fixture.Click(f.Form.cmdImportDeletedFamilyGroupDetail)
            Check.Equal("11", f.BranchRows("select FamilyGroup_DetailId from Product_FamilyGroup_Detail"), "unlisted line gone")
            Check.Equal(1, f.Status("Family Group MasterIDS"), "status")
            Check.Equal(1, f.Status("Family Group DetailIDS"), "detail status")
            f.NoErrors()
        End Using
    End Sub

    ''' <summary>
    ''' The detail-IDs file is deleted before the click. The job must change no lines, still set its
    ''' status to 1, and log the failure under FtpFile. NoErrors is not called because an error is
    ''' expected here.
    ''' </summary>
    Public Sub TestMissingFileSetsStatusAndChangesNothing()
        Using f As New Fixture
            f.Load()
            f.Branch("insert into Promotions_Detail (Promotion_DetailID, Promotion_MasterID) values (1, 1)")
            IO.File.Delete(IO.Path.Combine(Environment.GetEnvironmentVariable("FTP_FOLDER"), "Promotions_DetailIDS.XML"))
            Fixture.Click(f.Form.cmdImportedDeletedPromotionDetailIDS)
            Check.Equal(1, f.BranchValue("select count(*) from Promotions_Detail"), "lines kept")
            Check.Equal(1, f.Status("Promotion DetailIDS"), "status")
            Check.Equal("FtpFile", f.BranchValue("select ErrorAt from ErrorLogTable"), "failure logged")
        End Using
    End Sub
End Class
