Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports ADODB
Imports SPC2010
Imports Xunit

' The tests share the program's global state and its DB folder, so they run one at a time in this class.
Public Class GlobalVarsTests
    Private ReadOnly sDB As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DB")

    ' Starts as the program does, after closing what an earlier start opened; a first start has no spc2010.mdb.
    Private Sub Start(Optional ByVal bFirst As Boolean = False)
        ' Final2010 is Nothing before this process's first start; otherwise both files close so
        ' InitGlobalVars can reopen them.
        If Final2010 IsNot Nothing Then
            Final2010.Close()
            Working2010.Close()
        End If
        ' With the project file gone, InitGlobalVars must build it anew from the blank, as on a
        ' program's first start.
        If bFirst Then File.Delete(Path.Combine(sDB, "spc2010.mdb"))
        InitGlobalVars()
    End Sub

    ''' <summary>
    ''' Message text by code from the final database; "" when the code is absent or its text is
    ''' Null.
    ''' </summary>
    Private Function Message(ByVal sCode As String) As String
        Return LookupStringField("Message", "Messages", "Code='" & sCode & "'", "", FinalDatabase)
    End Function

    <Fact>
    Public Sub ModifiedIsDroppedWhileInitAndRatchetStaysSet()
        bModifiedInit = False
        bModified = False
        bModifiedRatchet = False
        ' While bModifiedInit is True, setting bModified True must leave both bModified and
        ' bModifiedRatchet False.
        bModifiedInit = True
        bModified = True
        Assert.False(bModified Or bModifiedRatchet)
        ' Once init ends, a True then False on bModified must still leave bModifiedRatchet set.
        bModifiedInit = False
        bModified = True
        bModified = False
        Assert.False(bModified)
        Assert.True(bModifiedRatchet)
    End Sub

    <Fact>
    Public Sub DocumentDirectoryDotResolvesToProgramFolder()
        Start()
        ' The expected folder always ends in a backslash whatever the platform's separator, and
        ' sDBDir must be it plus DB\.
        Dim sProgram As String = Path.GetFullPath(AppDomain.CurrentDomain.BaseDirectory).TrimEnd(Path.DirectorySeparatorChar) & "\"
        Assert.Equal(sProgram, sDocDir)
        Assert.Equal(sProgram & "DB\", sDBDir)
    End Sub

    <Fact>
    Public Sub FirstStartMakesProjectFileFromBlank()
        Start(True)
        Assert.True(File.Exists(Path.Combine(sDB, "spc2010.mdb")))
        Assert.NotEqual(Guid.Empty, Guid.Parse(Message("InstanceId")))
        Assert.Equal(CALC_PROJECT_NAME, LookupStringField("Name", "Project", "ID=" & CALC_PROJECT_ID, "", FinalDatabase))
        Assert.Equal(Utility.UNKNOWN, iDefaultUtility)
        Assert.Equal(ProgramType.UNKNOWN, iDefaultProgramType)
        Assert.Equal(IncentiveProgram.UNKNOWN, iDefaultIncentiveProgram)
        Assert.Equal(-1, iMainPlacement.showCmd)
        Assert.Equal(44, iMainPlacement.length)
    End Sub

    <Fact>
    Public Sub SavedDefaultsAreLoadedAtNextStartAndColourTheMainWindow()
        Start(True)
        Dim sInstanceId As String = Message("InstanceId")
        iDefaultUtility = Utility.SCE
        iDefaultProgramType = ProgramType.SCE_COMMUNITY
        iDefaultIncentiveProgram = IncentiveProgram.SCE_INSTITUTIONAL_PRIVATECOLLEGES
        iMainPlacement.showCmd = 3
        iMainPlacement.rcNormalPosition.right = 640
        bDoNotAskStartupQuestions = True
        bRestarting = True
        SaveGlobalVars()
        ' After saving, both files are closed and every saved global reset, so the assertions
        ' below can pass only on values read back from the file.
        Final2010.Close()
        Working2010.Close()
        iDefaultUtility = Utility.UNKNOWN
        iDefaultProgramType = ProgramType.UNKNOWN
        iDefaultIncentiveProgram = IncentiveProgram.UNKNOWN
        iMainPlacement = Nothing
        bDoNotAskStartupQuestions = False
        bRestarting = False

        ' The program's own start; the main window is closed as soon as it is shown.
        Dim oBackColor As Color
        ' On idle with a form open, records its back colour and closes it, so Application.Run in
        ' Main returns and SaveGlobalVars runs.
        Dim hIdle As EventHandler = Sub()
                                        If Application.OpenForms.Count = 0 Then Exit Sub
                                        oBackColor = Application.OpenForms(0).BackColor
                                        Application.OpenForms(0).Close()
                                    End Sub
        AddHandler Application.Idle, hIdle
        Startup.Main()
        RemoveHandler Application.Idle, hIdle

        Assert.Equal(FormBackColor(Utility.SCE), oBackColor)
        Assert.Equal(Utility.SCE, iDefaultUtility)
        Assert.Equal(ProgramType.SCE_COMMUNITY, iDefaultProgramType)
        Assert.Equal(IncentiveProgram.SCE_INSTITUTIONAL_PRIVATECOLLEGES, iDefaultIncentiveProgram)
        ' Only showCmd 3 and the right edge 640 were set, so every other field of the placement
        ' reads back 0.
        Assert.Equal("0|3|0|0|0|0|0|0|640|0", iMainPlacement.ToString)
        Assert.True(bDoNotAskStartupQuestions And bRestarting)
        Assert.Equal(sInstanceId, Message("InstanceId"))
    End Sub

    <Fact>
    Public Sub ScreenPlacementOfAnotherTypeReadsBackAsNone()
        Start(True)
        Dim oStream As New MemoryStream
        Dim oFormatter As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
        oFormatter.Serialize(oStream, New ArrayList)
        ' Stores a serialised ArrayList as the placement; despite showCmd 3 in memory, the next
        ' start must load the unset placement, showCmd -1, rather than fail.
        SetStringField("Message", "Messages", "Code='ScreenPlacement'", Convert.ToBase64String(oStream.ToArray), FinalDatabase)
        iMainPlacement.showCmd = 3
        Start()
        Assert.Equal(-1, iMainPlacement.showCmd)
    End Sub

    <Fact>
    Public Sub OlderProjectFileIsUpgradedFromBlank()
        Start(True)
        ' Project-file state that an upgrade must handle: a saved default utility that must
        ' survive, and an own Messages row with ID 2.
        SetStringField("Message", "Messages", "Code='DefaultUtility'", "3", FinalDatabase)
        FinalDatabase.Execute("INSERT INTO Messages (ID, Code) VALUES (2, 'OwnCode')")
        Dim sInstanceId As String = Message("InstanceId")

        ' The blank of a newer release: a new table, a new column and a new message row.
        Dim sBlank As String = Path.Combine(sDB, "blank2010.mdb")
        ' The blank is backed up here and restored in Finally, so the newer layout made below does
        ' not reach other tests.
        File.Copy(sBlank, sBlank & ".bak", True)
        Try
            Dim BlankDatabase As New Connection
            BlankDatabase.Open("Data Source=" & sBlank)
            BlankDatabase.Execute("CREATE TABLE Site (ID INTEGER, Name TEXT)")
            BlankDatabase.Execute("ALTER TABLE Project ADD COLUMN SponsorID INTEGER")
            BlankDatabase.Execute("INSERT INTO Messages (ID, Code) VALUES (12, 'NewCode')")
            BlankDatabase.Close()

            ' Equal versions: nothing changes.
            Start()
            ' With the stored version equal to the blank's, the blank's new table is not added, so
            ' querying it fails.
            Assert.ThrowsAny(Of Exception)(Function() FinalDatabase.Execute("SELECT * FROM Site"))

            ' A stored version of 0.9.0 is older than the blank's, so this start adds Site and
            ' Project.SponsorID and takes the blank's version 1.0.0.
            SetStringField("Message", "Messages", "Code='DatabaseVersion'", "0.9.0", FinalDatabase)
            Start()
            FinalDatabase.Execute("SELECT * FROM Site")
            FinalDatabase.Execute("SELECT SponsorID FROM Project")
            Assert.Equal("1.0.0", Message("DatabaseVersion"))
            ' Upgrade adds the blank's NewCode row; the own ID 2 row no longer gives a code, while
            ' instance id and default utility are kept.
            Assert.Equal("", LookupStringField("Code", "Messages", "ID=2", "", FinalDatabase))
            Assert.Equal("NewCode", LookupStringField("Code", "Messages", "ID=12", "", FinalDatabase))
            Assert.Equal(sInstanceId, Message("InstanceId"))
            Assert.Equal(Utility.SCE, iDefaultUtility)
        Finally
            File.Copy(sBlank & ".bak", sBlank, True)
            File.Delete(sBlank & ".bak")
        End Try
    End Sub

End Class
