' Exercises the software side of Database against a throwaway SQLite store. The constructor builds
' a fresh Database on a new temp directory and seeds computers PC1 and PC2, and Dispose resets the
' singleton and removes the directory. Tests drive the store through the Scan and ScanBoth
' helpers, which mimic one scan, and then check the results through Database getters and through
' raw SQL. Exec runs that SQL on its own connection to the same file. Catalog ids follow insertion
' order, so the order of Scan calls decides which software gets id 1, 2 or 3, and the assertions
' depend on it.
Imports System.Data.SQLite
Imports CommonLibrary
Imports CommonLibrary.ITAssetTool.DataType
Imports Xunit

' Software jobs of Database on a fresh SQLite store per test: installed software per computer,
' approvals, change tracking, processes, console log, purges, erase, dashboard, event conversion.
Public Class DatabaseSoftwareTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID suffix gives each test instance its own directory, so one run's store file is never
    ''' reused by the next.
    ''' </summary>
    Private ReadOnly dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "d3-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly db As Database
    ''' <summary>
    ''' D2 is D1 plus 86400, one day later in seconds; the tests use them as two scan days and
    ''' compare against their decimal text.
    ''' </summary>
    Private Const D1 As Integer = 1700000000
    Private Const D2 As Integer = 1700086400

    ''' <summary>
    ''' Order matters: the directory must exist and be registered before the reset, so GetInstance
    ''' builds a new Database on it instead of handing back one from an earlier test.
    ''' </summary>
    Public Sub New()
        IO.Directory.CreateDirectory(dir)
        Database.TEST_SetDatabaseDirectory(dir)
        Database.TEST_ResetInstances()
        db = Database.GetInstance(False, Nothing)
        ' Exec needs db.DatabaseFilename, so seeding can only happen after GetInstance; the two
        ' computers get ids 1 and 2 in insertion order, which every Scan(pc, ...) call relies on.
        Exec("INSERT INTO Computer (ComputerName, SerialNumber) VALUES ('PC1', 'S1'), ('PC2', 'S2')")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The singleton is reset before deleting so the next test starts clean; an exception from
        ' the delete is swallowed so cleanup cannot fail a test that passed.
        Database.TEST_ResetInstances()
        Try
            IO.Directory.Delete(dir, True)
        Catch
        End Try
    End Sub

    ' Runs SQL on the store file and returns every row as "col|col|...".
    Private Function Exec(sql As String) As List(Of String)
        ' Each call opens and closes its own connection, so it only sees what Database has written
        ' to the file; a statement with no result rows gives an empty list.
        Dim res As New List(Of String)
        Using c As New SQLiteConnection("Data Source=" & IO.Path.Combine(dir, db.DatabaseFilename))
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = sql
                ' ExecuteReader also runs several semicolon-separated statements, which the
                ' trigger and rename setups below rely on.
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        ' Each value goes through ToString, so a NULL column reads as an empty
                        ' string; a row with Id 1 and Name Firefox becomes "1|Firefox".
                        res.Add(String.Join("|", Enumerable.Range(0, r.FieldCount).Select(Function(i) r(i).ToString())))
                    End While
                End Using
            End Using
        End Using
        Return res
    End Function

    ''' <summary>
    ''' Vendor and uninstall text come from the name, so Sw("Vim", "9.0") gives "Vendor Vim" and
    ''' "uninstall Vim"; the Vendor and Advance columns are checked against these strings.
    ''' </summary>
    Private Shared Function Sw(name As String, version As String) As Software
        Return New Software(name, version, "Vendor " & name, "uninstall " & name, True)
    End Function

    ' What the SMNP scan does with one computer's package list.
    Private Sub Scan(pc As Long, datePc As Integer, advance As Boolean, ParamArray list As Software())
        ' Both calls get the same list; the first gets no processes, the second a persistence flag
        ' of False and the caller's advance flag.
        db.AddSoftwareAndProcessIfNotExists(datePc, pc, list, New List(Of IATProcess))
        db.AddSoftwareIfNotExists(pc, datePc, list, False, advance)
    End Sub

    Private Function Pc(serial As String) As Computer
        ' First throws when no computer has the serial, so a wrong serial fails the test at once.
        Return db.GetComputer("", True).First(Function(c) c.Serial = serial)
    End Function

    Private Function NotApproved(id As Integer) As List(Of String)
        ' The CType throws if the result is not a List(Of String); the tests read it as the
        ' catalog ids, as text, still awaiting approval on that computer.
        Return CType(db.GetSoftwareNotApproved(id), List(Of String))
    End Function

    Private Shared Function Ids(l As List(Of Computer)) As String
        ' Sorting makes the result independent of list order; the ids are compared as strings,
        ' which matches numeric order for these single-digit ids, so computers 2 and 1 give "1,2".
        Return String.Join(",", l.Select(Function(c) c.Id.ToString()).OrderBy(Function(x) x))
    End Function

    ' Two computers, Firefox (id 1) and Vim (id 2) on both.
    Private Sub ScanBoth()
        ' Computer 1 goes through the path without advance and computer 2 through the one with it;
        ' Firefox 1.0 and Vim 9.0 become catalog ids 1 and 2.
        Scan(1, D1, False, Sw("Firefox", "1.0"), Sw("Vim", "9.0"))
        Scan(2, D1, True, Sw("Firefox", "1.0"), Sw("Vim", "9.0"))
    End Sub

    <Fact>
    Public Sub Scan_StoresCatalogOnceAndOneRowPerComputerAndScan()
        ScanBoth()
        ' The new version on D2 adds Firefox 2.0 as id 3, while the existing Firefox 1.0 row is
        ' found again rather than duplicated.
        Scan(1, D2, False, Sw("Firefox", "2.0"))

        Assert.Equal({"1|Firefox|1.0|Vendor Firefox", "2|Vim|9.0|Vendor Vim", "3|Firefox|2.0|Vendor Firefox"},
                     Exec("SELECT Id, Name, Version, Vendor FROM Software ORDER BY Id"))
        ' One SoftwarePc row per computer, software and scan date: three for computer 1, two for
        ' computer 2, with the uninstall text from Sw in the Advance column.
        Assert.Equal({"1|1|1700000000|uninstall Firefox", "1|2|1700000000|uninstall Vim", "1|3|1700086400|uninstall Firefox",
                      "2|1|1700000000|uninstall Firefox", "2|2|1700000000|uninstall Vim"},
                     Exec("SELECT Id_Computer, Id_Software, Date, Advance FROM SoftwarePc ORDER BY Id_Computer, Date, Id_Software"))
        ' Without "advance" the scan also keeps the names per computer.
        Assert.Equal({"1|Firefox|Vendor Firefox|1.0", "1|Vim|Vendor Vim|9.0", "1|Firefox|Vendor Firefox|2.0"},
                     Exec("SELECT Id_Computer, NomeSoftware, Vendor, Version FROM software_pc ORDER BY Id"))
    End Sub

    <Fact>
    Public Sub Scan_WithoutAdvanceLinksTheCatalogEntryOfItsOwnVersion()
        ' Computer 1's advance scans make Firefox 1.0 id 1 and Firefox 2.0 id 2.
        Scan(1, D1, True, Sw("Firefox", "1.0"))
        Scan(1, D2, True, Sw("Firefox", "2.0"))
        Scan(2, D1, False, Sw("Firefox", "1.0"))
        Scan(2, D2, False, Sw("Firefox", "1.0"))                      ' second day: still version 1.0, not computer 1's 2.0
        Assert.Equal({"2|1|1700000000", "2|1|1700086400"}, Exec("SELECT Id_Computer, Id_Software, Date FROM SoftwarePc WHERE Id_Computer = 2 ORDER BY Id"))
        ' the names kept per computer carry the same catalog id
        Assert.True(db.GetSoftwareInstalled(1, 2))
        ' The three answers fit a lookup of the per-computer name rows with the software id first
        ' and the computer id second: computer 2 has such rows only for id 1.
        Assert.False(db.GetSoftwareInstalled(2, 2))
        ' Computer 1 was scanned only with advance, so it has no name rows and id 1 is not found
        ' for it.
        Assert.False(db.GetSoftwareInstalled(1, 1))
    End Sub

    <Fact>
    Public Sub Scan_NameWithQuoteIsStoredOnceAsGiven()
        Scan(1, D1, False, Sw("Tom's Tool", "1"))
        ' A second scan with the apostrophe name must find its catalog row, so the lookup has to
        ' match the name as stored, not a mangled copy.
        Scan(1, D2, False, Sw("Tom's Tool", "1"))
        Assert.Equal({"Tom's Tool"}, Exec("SELECT Name FROM Software"))
        Assert.Equal({"1|1700000000", "1|1700086400"}, Exec("SELECT Id_Software, Date FROM SoftwarePc ORDER BY Id")) ' the catalog row is found again
    End Sub

    <Fact>
    Public Sub GetFirstScanDate_OfASoftwareNameWithQuote()
        ' Rows for the same pair go in with D2 first, so the first scan date has to come from the
        ' smaller date, not from the first row.
        Exec("INSERT INTO Software (Name, Version) VALUES ('O''Reilly Reader', '1');" &
             "INSERT INTO SoftwarePc (Id_Computer, Id_Software, Date) VALUES (1, 1, " & D2 & "), (1, 1, " & D1 & ")")
        ' The T variant takes a software name and the other a catalog id; both give the date back
        ' as a string.
        Assert.Equal(CStr(D1), db.GetFirstScanDateT(1, "O'Reilly Reader"))
        Assert.Equal(CStr(D1), db.GetFirstScanDate(1, 1))
    End Sub

    <Fact>
    Public Sub GetSoftware_ARowItCannotReadIsAnError_NotAShorterList()
        ScanBoth()
        ' A NULL version is the unreadable row; an exception is expected, so skipping bad rows
        ' silently would make this test fail.
        Exec("UPDATE Software SET Version = NULL WHERE Name = 'Vim'")
        Assert.ThrowsAny(Of Exception)(Function() db.GetSoftware("", Nothing, Nothing, False))
    End Sub

    <Fact>
    Public Sub GetSoftwareLists_EveryVersionOrOneEntryPerName()
        ScanBoth()
        Scan(1, D2, False, Sw("Firefox", "2.0"))
        ' GetSoftware gives one item per catalog row in id order, so both Firefox versions appear.
        Dim all = db.GetSoftware("", Nothing, Nothing, False).Select(Function(x) x.Id & ":" & x.NomeSoftware & " " & x.VersioneSoftware.ToString())
        Assert.Equal({"1:Firefox 1.0", "2:Vim 9.0", "3:Firefox 2.0"}, all)
        ' GetSoftwareT collapses versions to one entry per name, here keeping the lower id of
        ' each.
        Assert.Equal({"1:Firefox", "2:Vim"}, db.GetSoftwareT("", Nothing, Nothing, False).Select(Function(x) x.Id & ":" & x.NomeSoftware.ToString()))
        ' The first argument acts as a SQL condition on the catalog.
        Assert.Equal({"1:Firefox"}, db.GetSoftwareT("Name LIKE 'F%'", Nothing, Nothing, False).Select(Function(x) x.Id & ":" & x.NomeSoftware.ToString()))
        ' The second argument acts as an ordering and the third as a row limit: Id DESC with limit
        ' 1 leaves only id 2.
        Assert.Equal({"2:Vim"}, db.GetSoftwareT("", "Id DESC", "1", False).Select(Function(x) x.Id & ":" & x.NomeSoftware.ToString()))
        ' by name: every version of the names the filter picks
        Assert.Equal({"1:1.0", "3:2.0"}, db.GetSoftwareT("Version = '1.0' AND Name = 'Firefox'", "Id", Nothing, True).Select(Function(x) x.Id & ":" & x.VersioneSoftware.ToString()))
    End Sub

    <Fact>
    Public Sub ChangeApprovedSoftware_TogglesApprovalAndNotApprovedCount()
        ScanBoth()
        ' The count is set by hand so each toggle's effect of one up or down is visible.
        Exec("UPDATE Computer SET NotApproved = 2")
        Assert.Equal({"1", "2"}, NotApproved(1))

        ' False means approved: id 2 leaves S1's not-approved list and S1's count drops from 2 to
        ' 1.
        Assert.False(db.ChangeApprovedSoftware(Pc("S1"), "2"))        ' approves
        Assert.Equal({"1"}, NotApproved(1))
        Assert.Equal({"1", "2"}, NotApproved(2))                        ' other computer untouched
        Assert.Equal({"S1|1", "S2|2"}, Exec("SELECT SerialNumber, NotApproved FROM Computer ORDER BY Id"))

        ' True means withdrawn: id 2 is back in the list and the count goes back up to 2.
        Assert.True(db.ChangeApprovedSoftware(Pc("S1"), "2"))         ' withdraws
        Assert.Equal({"1", "2"}, NotApproved(1))
        Assert.Equal({"S1|2"}, Exec("SELECT SerialNumber, NotApproved FROM Computer WHERE Id = 1"))
    End Sub

    <Fact>
    Public Sub ChangeApprovedSoftware_ForcedValueWorksOneWayOnly()
        ScanBoth()
        ' The third argument forces a direction instead of toggling.
        db.ChangeApprovedSoftware(Pc("S1"), "1", 0)                     ' 0: never approves
        Assert.Equal({"1", "2"}, NotApproved(1))
        db.ChangeApprovedSoftware(Pc("S1"), "1", 1)
        ' A second forced 1 keeps the approval instead of flipping it back.
        db.ChangeApprovedSoftware(Pc("S1"), "1", 1)                     ' 1: never withdraws
        Assert.Equal({"2"}, NotApproved(1))
        ' Removed = True approves the removal: kept under the negative id.
        db.ChangeApprovedSoftware(Pc("S1"), "2", 1, True)
        ' Id 1 keeps one row with Removed 0, and the removal approval is a separate row beside it.
        Assert.Equal({"1|0", "-2|0"}, Exec("SELECT Id_Software, Removed FROM SoftwarePcT ORDER BY Id"))
        ' Approving the removal of id 2 does not approve id 2 itself, so it stays not approved.
        Assert.Equal({"2"}, NotApproved(1))
    End Sub

    <Fact>
    Public Sub ChangeApprovedSoftware_ByNameTogglesEachVersionOnItsOwn()
        ScanBoth()
        Scan(1, D2, False, Sw("Firefox", "2.0"))                      ' Firefox: ids 1 and 3
        ' Approving id 1 alone first leaves the two Firefox versions in different states before
        ' the toggle by name.
        db.ChangeApprovedSoftware(Pc("S1"), "1")
        db.ChangeApprovedSoftware(Pc("S1"), "Firefox")                ' 1 withdrawn, 3 approved
        ' The withdrawal is kept as Removed = 1 on the existing row rather than deleting it; id 3
        ' gets a new row.
        Assert.Equal({"1|1", "3|0"}, Exec("SELECT Id_Software, Removed FROM SoftwarePcT ORDER BY Id"))
    End Sub

    <Fact>
    Public Sub ChangeApprovedSoftware_RefusedWriteIsReportedAndNotCounted()
        ScanBoth()
        Exec("UPDATE Computer SET NotApproved = 5")
        ' The two successful approvals, one by id and one by name, bring the count from 5 to 3.
        db.ChangeApprovedSoftware(Pc("S1"), "1")
        db.ChangeApprovedSoftwareT(Pc("S1"), "Vim")
        ' RAISE(ABORT) in BEFORE triggers makes every insert and update on SoftwarePcT fail from
        ' here on.
        Exec("CREATE TRIGGER refuse_ins BEFORE INSERT ON SoftwarePcT BEGIN SELECT RAISE(ABORT, 'refused'); END;" &
             "CREATE TRIGGER refuse_upd BEFORE UPDATE ON SoftwarePcT BEGIN SELECT RAISE(ABORT, 'refused'); END;")

        Assert.False(db.ChangeApprovedSoftware(Pc("S1"), "1"))        ' withdrawals refused
        Assert.False(db.ChangeApprovedSoftwareT(Pc("S1"), "Vim"))
        db.ChangeApprovedSoftware(Pc("S1"), "2")                        ' approval refused
        ' Still 3: refused withdrawals do not raise the count and the refused approval does not
        ' lower it.
        Assert.Equal({"3"}, Exec("SELECT NotApproved FROM Computer WHERE Id = 1"))
    End Sub

    <Fact>
    Public Sub MassApproval_ApprovesEverySoftwareAndItsRemovalOnEveryComputer()
        ScanBoth()
        ' MassApproval reads its start flag and mode from SERVICE rows; APPROVE_SOFTWARE_ALL True
        ' means approval by catalog id.
        db.AddTabVar("SERVICE", "MASS_APPROVAL", "1")
        db.AddTabVar("SERVICE", "APPROVE_SOFTWARE_ALL", "True")

        Assert.True(db.MassApproval())

        Assert.Empty(NotApproved(1))
        Assert.Empty(NotApproved(2))
        ' Each computer ends with four rows: ids 1 and 2 and their removal rows -1 and -2.
        Assert.Equal({"1|-2", "1|-1", "1|1", "1|2", "2|-2", "2|-1", "2|1", "2|2"},
                     Exec("SELECT Id_Computer, Id_Software FROM SoftwarePcT ORDER BY Id_Computer, Id_Software"))
        ' A finished run removes the start flag and leaves the progress value at 100.
        Assert.Empty(db.GetTabVar("SERVICE", "MASS_APPROVAL"))
        Assert.Equal("100", db.GetTabVar("SERVICE", "PROGRESS_APPROVAL")(0).Value.ToString())
    End Sub

    <Fact>
    Public Sub MassApproval_ByNameApprovesNamesOnly()
        ScanBoth()
        db.AddTabVar("SERVICE", "MASS_APPROVAL", "1")
        db.AddTabVar("SERVICE", "APPROVE_SOFTWARE_ALL", "False")
        ' With APPROVE_SOFTWARE_ALL False the run works on names; before it, computer 2 lists both
        ' names as not approved.
        Assert.Equal({"Firefox", "Vim"}, CType(db.GetSoftwareNotApprovedT(2), List(Of String)))

        db.MassApproval()

        Assert.Empty(CType(db.GetSoftwareNotApprovedT(1), List(Of String)))
        Assert.Empty(CType(db.GetSoftwareNotApprovedT(2), List(Of String)))
        Assert.Equal({"1", "2"}, NotApproved(2))                        ' the id approvals are another list
    End Sub

    <Fact>
    Public Sub MassApproval_StopsWithoutStartFlagOrComputers()
        ScanBoth()
        db.AddTabVar("SERVICE", "APPROVE_SOFTWARE_ALL", "True")
        ' True is returned both after a full run and when the start flag is missing.
        Assert.True(db.MassApproval())                                  ' no MASS_APPROVAL row: interrupted
        Assert.Equal({"1", "2"}, NotApproved(1))

        Exec("DELETE FROM Computer")
        ' Only the empty computer table gives False, and an UpdateService entry about it goes to
        ' ConsoleLog.
        Assert.False(db.MassApproval())
        Assert.Contains(Exec("SELECT Type, Message FROM ConsoleLog"), Function(r) r.StartsWith("UpdateService|") AndAlso r.Contains("no computers"))
    End Sub

    ' Version/licence/process settings that GetChanges reads (Database.SoftwareStatus): Firefox allowed (new and
    ' currently installed), Vim with licence 1 and not allowed (removed).
    Private Sub SetVersions()
        ' Must run after ScanBoth: the UPDATE then reaches both catalog rows and the version rows
        ' refer to existing ids 1 and 2.
        Exec("INSERT INTO Process (Id, Name, allowed_scan) VALUES (100, 'fx', 0)")
        Exec("UPDATE Software SET ALLOW_PROCESS = 100")
        Exec("INSERT INTO license (Id, Name) VALUES (1, 'L1')")
        Exec("INSERT INTO version (id_software, status_license, allowed) VALUES (1, 0, 1), (2, 1, 0)")
    End Sub

    <Fact>
    Public Sub GetChanges_ListsEveryComputerByVersionAndLicenceState()
        ScanBoth()
        SetVersions()
        Dim pcs = db.GetComputer("", True)
        For Each c In pcs
            ' Passing 0 resets each count (see the UpdateNotApproved test), so the final counts
            ' come only from GetChanges.
            db.UpdateNotApproved(c.Serial, 0)
        Next

        ' The last argument limits the report to one catalog id; without it every software is
        ' reported.
        Dim ff As List(Of ReportSoftware) = db.GetChanges(Nothing, True, 99999, "", pcs, 1)
        Dim vim As List(Of ReportSoftware) = db.GetChanges(Nothing, True, 99999, "", pcs, 2)

        Assert.Equal("Firefox|1.0|1", ff.Single().NomeSoftware & "|" & ff(0).VersioneSoftware & "|" & ff(0).Id_Software.ToString())
        Assert.Equal("1,2", Ids(ff(0).NewInstall))
        Assert.Equal("1,2", Ids(ff(0).CurrentlyInstall))
        Assert.Empty(ff(0).Removed)
        Assert.Equal("1,2", Ids(vim.Single().Removed))
        Assert.Empty(vim(0).NewInstall)
        ' Each hit adds the computer's not-approved count (2) plus one.
        Assert.Equal({"6", "6"}, Exec("SELECT NotApproved FROM Computer ORDER BY Id"))
    End Sub

    <Fact>
    Public Sub GetChanges_AlwaysInstalledOrUnknownLicenceGiveNoEntry()
        ScanBoth()
        SetVersions()
        ' Firefox is marked always_installed and the licence table is emptied, so Vim's licence 1
        ' no longer exists.
        Exec("UPDATE Software SET always_installed = 1 WHERE Id = 1")
        Exec("DELETE FROM license")
        Dim pcs = db.GetComputer("", True)

        Dim ff As List(Of ReportSoftware) = db.GetChanges(Nothing, True, 99999, "", pcs, 1)
        Dim vim As List(Of ReportSoftware) = db.GetChanges(Nothing, True, 99999, "", pcs, 2)

        ' Firefox still gets new installs on both computers but no current installs, and Vim gets
        ' no Removed list.
        Assert.Equal("1,2", Ids(ff.Single().NewInstall))
        Assert.Empty(ff(0).CurrentlyInstall)
        Assert.Empty(vim.Single().Removed)
    End Sub

    <Fact>
    Public Sub GetChangesT_GivesOneEntryPerName()
        ScanBoth()
        ' Computer 2 now also has Firefox 2.0, id 3, which gets its own allowed version row.
        Scan(2, D2, False, Sw("Firefox", "2.0"))
        SetVersions()
        Exec("INSERT INTO version (id_software, status_license, allowed) VALUES (3, 0, 1)")
        Dim pcs = db.GetComputer("", True)

        Dim ff = db.GetChangesT(Nothing, True, 99999, "", pcs, "Firefox")

        ' Both Firefox versions merge into a single report entry, which carries version 2.0.
        Assert.Equal("2.0", ff.Single().VersioneSoftware.ToString())    ' two versions of one name: one entry
        Assert.Equal("1,2", Ids(ff(0).NewInstall))
        Assert.Equal("1,2", Ids(db.GetChangesT(Nothing, True, 99999, "", pcs, "Vim").Single().Removed))
    End Sub

    <Fact>
    Public Sub GetChanges_WithoutSoftwareGivesEachSoftwareItsOwnState()
        ScanBoth()
        SetVersions()
        Dim pcs = db.GetComputer("", True)
        Dim byId As List(Of ReportSoftware) = db.GetChanges(Nothing, True, 99999, "", pcs)
        ' Without a software argument both variants cover every software.
        Dim byName As List(Of ReportSoftware) = db.GetChangesT(Nothing, True, 99999, "", pcs)

        For Each l In {byId, byName}
            ' Single per name means a duplicate entry for a name would fail the test.
            Assert.Equal("1,2", Ids(l.Single(Function(s) CStr(s.NomeSoftware) = "Firefox").NewInstall))
            Assert.Empty(l.Single(Function(s) CStr(s.NomeSoftware) = "Firefox").Removed)
            Assert.Equal("1,2", Ids(l.Single(Function(s) CStr(s.NomeSoftware) = "Vim").Removed))
        Next
    End Sub

    <Fact>
    Public Sub GetChanges_SoftwareWithoutProcessOrVersionRowIsChecked()
        ScanBoth()
        ' Firefox is reported without any Process row, and Vim without a version row still comes
        ' back, but with no new installs.
        Exec("INSERT INTO version (id_software, status_license, allowed) VALUES (1, 0, 1)")    ' no process row; Vim has no version row
        Dim pcs = db.GetComputer("", True)

        Dim ff As List(Of ReportSoftware) = db.GetChanges(Nothing, True, 99999, "", pcs, 1)

        Assert.Equal("1,2", Ids(ff.Single().NewInstall))
        Assert.Equal("1,2", Ids(db.GetChangesT(Nothing, True, 99999, "", pcs, "Firefox").Single().NewInstall))
        Assert.Empty(db.GetChangesT(Nothing, True, 99999, "", pcs, "Vim").Single().NewInstall)
    End Sub

    <Fact>
    Public Sub CheckIfSoftwareIsInstalled_OneKeyPerComputerAndSoftware()
        ScanBoth()
        Scan(1, D2, False, Sw("Firefox", "1.0"))                      ' the same pair again
        Dim d As Dictionary(Of String, Integer) = db.CheckIfSoftwareIsInstalled()
        ' Keys are "computer_software", so the repeated pair from D2 falls on the existing key 1_1
        ' and four keys remain.
        Assert.Equal({"1_1", "1_2", "2_1", "2_2"}, d.Keys.OrderBy(Function(k) k))
    End Sub

    <Fact>
    Public Sub ProcessApproval_NewProcessesAndComputers()
        ' Current time is used so that the date filters below, today and three days back, can tell
        ' the rows apart.
        Dim now = ManagementDate.DateTimeToEpoch(Date.Now)
        Dim procs As New List(Of IATProcess) From {New IATProcess(1, "NetworkManager", 100, now), New IATProcess(1, "sshd", 200, now)}
        db.AddSoftwareAndProcessIfNotExists(now, 1, New List(Of Software), procs)
        ' Computer 2 sees only NetworkManager, which computer 1 has already introduced.
        db.AddSoftwareAndProcessIfNotExists(now, 2, New List(Of Software), procs.Take(1).ToList())

        ' stored lower-cased; the process seen first on computer 1 is not approved again for computer 2
        Assert.Equal({"1|networkmanager|0", "1|sshd|0", "1|networkmanager|1", "1|sshd|1", "2|networkmanager|0"}, Exec("SELECT Id_Computer, Name, Approved FROM Process ORDER BY Id"))
        ' The stored name is lower case, yet the mixed-case query is not new.
        Assert.False(db.IsNewProcess("NetworkManager"))
        Assert.True(db.IsNewProcess("zsh"))
        ' GetNewProcess groups by name and joins the computers' names with commas.
        Assert.Equal({"networkmanager|100|PC1,PC2|False", "sshd|200|PC1|False"},
                     db.GetNewProcess(New Database.GetNewProcessOptions With {.Approved = False}).Select(Function(p) String.Join("|", p.NameProcess, p.Memory, p.Computers, p.Approved)))
        ' Today's date with Approved True finds the two approved rows; three days back finds
        ' nothing.
        Assert.Equal(2, db.GetNewProcess(New Database.GetNewProcessOptions With {.Approved = True, .ProcessDate = Date.Now.Date}).Count)
        Assert.Empty(db.GetNewProcess(New Database.GetNewProcessOptions With {.ProcessDate = Date.Now.Date.AddDays(-3)}))
        ' The filter is given in mixed case and still matches two computers; without one, three
        ' computer–process rows come back.
        Assert.Equal(2, db.GetPcOfProcess("Name = 'NetworkManager'").Count)
        Assert.Equal(3, db.GetPcOfProcess().Count)
    End Sub

    <Fact>
    Public Sub GetProcess_FilteredByColumnValues()
        Exec("INSERT INTO Process (Id_Computer, Name, Memory, DatePc) VALUES (1, 'bash', 10, 5), (2, 'bash', 20, 5), (2, 'sshd', 30, 5)")
        ' Both dictionary entries must match, leaving only computer 2's bash row.
        Dim procs = db.GetProcess(New Dictionary(Of String, Object) From {{"Id_Computer", 2}, {"Name", "bash"}})
        Assert.Equal({"2|bash|20"}, procs.Select(Function(p) String.Join("|", p.Id_Computer, p.NameProcess, p.MemoryProcess)))
        ' With no filter all three rows come back, as an array.
        Assert.Equal(3, db.GetProcess().Length)
    End Sub

    <Fact>
    Public Sub ChangeMonitorFlags_SetProcessAndSoftwareMonitorApproval()
        Exec("INSERT INTO monitor_process (name, approved) VALUES ('bash', '0'), ('sshd', '0')")
        Exec("INSERT INTO monitor_software (approvato) VALUES ('0'), ('0')")
        Assert.True(db.CangeProcessApproved("bash", True))
        ' CangeSoftwareMonitor takes a row id: row 2 becomes '1' and row 1 stays '0'.
        Assert.True(db.CangeSoftwareMonitor(2, True))
        ' False writes '0' back, so sshd stays unapproved.
        db.CangeProcessApproved("sshd", False)
        Assert.Equal({"bash|1", "sshd|0"}, Exec("SELECT name, approved FROM monitor_process ORDER BY Id"))
        Assert.Equal({"0", "1"}, Exec("SELECT approvato FROM monitor_software ORDER BY Id"))
    End Sub

    <Fact>
    Public Sub IsNewSoftware_MatchesNameVersionAndVendor()
        Scan(1, D1, False, Sw("Firefox", "1.0"))
        ' Software counts as known only when name, version and vendor all match a catalog row; a
        ' different vendor alone makes it new.
        Assert.False(db.IsNewSoftware(Sw("Firefox", "1.0")))
        Assert.True(db.IsNewSoftware(Sw("Firefox", "2.0")))
        Assert.True(db.IsNewSoftware(New Software("Firefox", "1.0", "Other", "", True)))
    End Sub

    <Fact>
    Public Sub IsNewSoftwareAndProcess_AnUnreadableCountIsNotNew()
        ' Renaming the tables makes the count queries fail; both methods then answer False instead
        ' of throwing.
        Exec("ALTER TABLE Software RENAME TO sw; ALTER TABLE Process RENAME TO pr")
        Assert.False(db.IsNewSoftware(Sw("Firefox", "1.0")))
        Assert.False(db.IsNewProcess("bash"))
    End Sub

    <Fact>
    Public Sub ConsoleLog_WriteReadAndPurge()
        ' Quotes in the message and in the type are stored as given.
        db.WriteConsoleLog("first 'quoted'", "SNMP", D1)
        db.WriteConsoleLog("second", "Bob's SNMP", D2)
        Assert.Equal({"first 'quoted'", "second"}, CType(db.GetConsoleLog(), List(Of String)))
        db.GetConsoleLogPurge()                                         ' keeps the last 1000
        Assert.Equal(2, CType(db.GetConsoleLog(), List(Of String)).Count)
        ' Both entries are old, yet only one goes; the result fits keeping the newest entry, and
        ' the return value is the number of rows deleted.
        Assert.Equal(1, db.PurgeDb(1, "ConsoleLog"))
        Assert.Equal({"second|Bob's SNMP|1700086400"}, Exec("SELECT Message, Type, DatePc FROM ConsoleLog"))
    End Sub

    <Fact>
    Public Sub PurgeDb_DropsOldProcessesAndKeepsLastCredentials()
        Dim now = ManagementDate.DateTimeToEpoch(Date.Now)
        ' 'old' is three days back and 'new' is now; PurgeDb with 2 on Process removes only the
        ' row older than two days.
        Exec($"INSERT INTO Process (Name, DatePc) VALUES ('old', {now - 3 * 86400}), ('new', {now})")
        Exec("INSERT INTO IAT_Credential (username) VALUES ('a'), ('b'), ('c')")
        Assert.Equal(1, db.PurgeDb(2, "Process"))
        Assert.Equal({"new"}, Exec("SELECT Name FROM Process"))
        ' On IAT_Credential the same 2 keeps the two highest IDs, b and c.
        db.PurgeDb(2, "IAT_Credential")
        Assert.Equal({"b", "c"}, Exec("SELECT username FROM IAT_Credential ORDER BY ID"))
        Assert.Null(db.PurgeSOFTWARE(1))                                ' SQL Server only
    End Sub

    <Fact>
    Public Sub PurgeArchive_DeletesArchivesOlderThanTheKeptMonths()
        ' Archives are looked for in a data folder beside the Database assembly and are named
        ' Archivio_ plus ddMMyyyy.
        Dim folder = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Database).Assembly.Location), "data")
        Dim ages = {1, 2, 13, 36}
        Dim names = ages.Select(Function(m) IO.Path.Combine(folder, "Archivio_" & Date.Now.AddMonths(-m).ToString("ddMMyyyy") & ".zip")).ToList()
        IO.Directory.CreateDirectory(folder)
        Try
            names.ForEach(Sub(n) IO.File.WriteAllText(n, ""))
            db.AddTabVar("ARCHIVE", "MONTHKEEP", "3")
            db.PurgeArchive()
            ' With MONTHKEEP 3, the files 1 and 2 months old stay and those 13 and 36 months old
            ' are deleted.
            Assert.Equal({True, True, False, False}, names.Select(Function(n) IO.File.Exists(n)))
        Finally
            ' File.Delete does not throw for a file that is already gone, so cleanup after a purge
            ' does not fail.
            names.ForEach(Sub(n) IO.File.Delete(n))
        End Try
    End Sub

    <Fact>
    Public Sub EresePC_RemovesOneComputerAndItsRows()
        ScanBoth()
        Exec("INSERT INTO Process (Id_Computer, Name) VALUES (1, 'bash'), (2, 'bash')")
        ' EresePC takes the computer name and returns 1 here; the computer's SoftwarePc and
        ' Process rows go with it.
        Assert.Equal(1, db.EresePC("PC1"))
        Assert.Equal({"PC2"}, Exec("SELECT ComputerName FROM Computer"))
        Assert.Equal({"2|2"}, Exec("SELECT Id_Computer, COUNT(*) FROM SoftwarePc GROUP BY Id_Computer"))
        Assert.Equal({"2"}, Exec("SELECT Id_Computer FROM Process"))
    End Sub

    <Fact>
    Public Sub AddSoftwareIfNotExists_Persistence_ReplacesTodaysRows()
        While Now.Millisecond > 500 ' the call works out the same stamps within this second
            Threading.Thread.Sleep(20)
        End While
        ' The stamps are the start of today and now plus one day, put into both New and [Update].
        Dim stamps = ManagementDate.DateTimeToEpoch(Now.Date) & ", " & ManagementDate.DateTimeToEpoch(Now.AddDays(1))
        Exec("INSERT INTO SoftwarePc (Id_Computer, Id_Software, New, [Update]) VALUES (1, 1, " & stamps & ")")
        Exec("INSERT INTO software_pc (Id_Computer, NomeSoftware, New, [Update]) VALUES (1, 'Old', " & stamps & ")")
        db.AddSoftwareIfNotExists(1, D1, {Sw("Vim", "9.0")}, True, False)
        ' With persistence True, the old name row in today's window is replaced and only Vim
        ' remains for computer 1.
        Assert.Equal({"Vim"}, Exec("SELECT NomeSoftware FROM software_pc WHERE Id_Computer = 1"))
    End Sub

    <Fact>
    Public Sub AddDashboardIfNotExists_StoresEntriesGroupsOnceAndDetail()
        ' The two identical GROUPUPDATE entries are stored as one row.
        db.AddDashboardIfNotExists(New List(Of DASHBOARD) From {
            New DASHBOARD("PC1", 1, "NEW", D1), New DASHBOARD("PC2", 1, "REMOVED", D1),
            New DASHBOARD("grp", 2, "GROUPUPDATE", D1), New DASHBOARD("grp", 2, "GROUPUPDATE", D1)})
        db.AddDashboardIfNotExists(New List(Of DASHBOARD) From {New DASHBOARD("det", 3, "DETAIL", D1)})
        Assert.Equal({"1|NEW|PC1", "1|REMOVED|PC2", "2|GROUPUPDATE|grp", "3|DETAIL|det"},
                     Exec("SELECT Id_Software, type, nome_update FROM dasboard ORDER BY Id"))
        ' A DETAIL entry goes into dasboard and also into dasboard_detail, as its name and id.
        Assert.Equal({"det|3"}, Exec("SELECT re_IdSoftware_details, re_nome_detail FROM dasboard_detail"))
    End Sub

    <Fact>
    Public Sub ConvertEventToNew_ReadsUserAndProcessAndEncrypts()
        Dim aes As New AES_Encryptor()
        ' The lines are positional: for event 4647 the account is read from the fifth line and the
        ' process from the sixth.
        Dim msg = String.Join(vbNewLine, {"Logoff", "r1", "r2", "r3", "Account Name: Admin", "Process: explorer.exe"})
        ' The part of the event text after " - " becomes IdEvent and the part before it Type;
        ' every field comes back encrypted with db.pippa.
        Dim ev As Evento = db.Convert_event_to_new("PC1", "Security - 4647", aes.AES_Encrypt(msg, db.pippa), "2026-01-01")

        ' Description carries the lower-cased account name and UserName the process.
        Assert.Equal("PC1|4647|Security|admin|explorer.exe|2026-01-01",
                     String.Join("|", {ev.Id_Computer, ev.IdEvent, ev.Type, ev.Description, ev.UserName, ev.Datepc}.Select(Function(v) aes.AES_Decrypt(v, db.pippa))))
        Assert.Equal(msg, aes.AES_Decrypt(ev.Message, db.pippa))                              ' stored as passed in, encrypted once
        ' An empty id after " - " gives Nothing.
        Assert.Null(db.Convert_event_to_new("PC1", "Security - ", "", ""))
    End Sub

    <Fact>
    Public Sub ConvertEventToNew_551IsALogoffWithUserFromRowTwo()
        Dim aes As New AES_Encryptor()
        Dim msg = String.Join(vbNewLine, {"a", "b", "User Name: Bob", "c", "Process: lsass"})
        Dim ev As Evento = db.Convert_event_to_new("PC1", "Other - 551", aes.AES_Encrypt(msg, db.pippa), "d")
        ' For 551 the Type becomes Logoff and the user comes from the third line, lower-cased.
        Assert.Equal("Logoff|bob|lsass", String.Join("|", {ev.Type, ev.Description, ev.UserName}.Select(Function(v) aes.AES_Decrypt(v, db.pippa))))
    End Sub

    <Fact>
    Public Sub ProcessX_DigitsOrIdsByName()
        ScanBoth()
        Scan(2, D2, False, Sw("Firefox", "2.0"))
        ' A digits-only argument comes back as that single number, even though no row has id 305.
        Assert.Equal({305}, db.ProcessX("305"))
        ' Any other text is treated as a name and gives every catalog id with it: 1 and 3.
        Assert.Equal({1, 3}, db.ProcessX("Firefox").OrderBy(Function(i) i))
        Assert.Equal({3, 1}.OrderBy(Function(i) i), db.ProcessXPCT("Firefox", 2).OrderBy(Function(i) i))
        ' The PCT variant keeps only ids present on the given computer; computer 1 never had
        ' Firefox 2.0.
        Assert.Equal({1}, db.ProcessXPCT("Firefox", 1))
        Assert.Empty(db.ProcessXPCT("Emacs", 1))
    End Sub

    <Fact>
    Public Sub GetLatestVersionInstalledT_LastScanWinsAndStoreStaysUsable()
        Scan(1, D1, False, Sw("Firefox", "1.0"))
        Scan(1, D2, False, Sw("Firefox", "2.0"))
        Scan(2, D1, True, Sw("Firefox", "1.0"))                       ' "advance" links the exact version
        ' Computer 1's D2 scan of 2.0 wins over its D1 scan.
        Assert.Equal("2.0", db.GetLatestVersionInstalledT("Firefox", 1))
        Assert.Equal("1.0", db.GetLatestVersionInstalledT("Firefox", 2))
        ' A name that was never scanned gives Nothing.
        Assert.Null(db.GetLatestVersionInstalledT("Vim", 1))
        ' Afterwards the store still answers other queries: computer 1 lists both its Firefox ids
        ' as not approved.
        Assert.Equal({"1", "2"}, NotApproved(1))
    End Sub

    <Fact>
    Public Sub UpdateNotApproved_AddsResetsAndNeverGoesBelowZero()
        ' Positive values add up, 3 + 2 = 5.
        db.UpdateNotApproved("S1", 3)
        db.UpdateNotApproved("S1", 2)
        ' A negative value on a zero count stops at 0.
        db.UpdateNotApproved("S2", -1)
        Assert.Equal({"5", "0"}, Exec("SELECT NotApproved FROM Computer ORDER BY Id"))
        ' 0 resets the count instead of adding nothing.
        db.UpdateNotApproved("S1", 0)
        Assert.Equal({"0"}, Exec("SELECT NotApproved FROM Computer WHERE Id = 1"))
    End Sub

End Class
