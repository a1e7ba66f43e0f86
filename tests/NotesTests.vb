Option Explicit On 

' Windows Forms tests share one display, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class NotesTests

    ''' <summary>
    ''' xUnit makes a new instance per test, so each test gets its own temp file, which it
    ''' overwrites or deletes first.
    ''' </summary>
    Private strFile As String = Path.GetTempFileName()

    ' Runs the start on strFile for one question. act runs once the notes window is up, then the
    ' window is closed. Returns the Answer rows that the start wrote back, or Nothing for none.
    Private Function RunStart(ByVal strQuestionID As String, ByVal act As Action(Of frmNotes)) As DataTable
        Dim idle As EventHandler = Nothing
        idle = Sub(sender As Object, e As EventArgs)
                   ' Removing itself first makes act run only once.
                   RemoveHandler Application.Idle, idle
                   Dim frm As frmNotes = Application.OpenForms(0)
                   act(frm)
                   ' Closing ends Application.Run, after which Main writes the data set to
                   ' strFile.
                   frm.Close()
               End Sub
        AddHandler Application.Idle, idle
        modMain.Main(New String() {strFile, strQuestionID})
        Dim dts As New DataSet
        dts.ReadXml(strFile)
        File.Delete(strFile)
        ' A table with no rows writes nothing to the file, so reading back finds no Answer table
        ' and returns Nothing.
        Return dts.Tables("Answer")
    End Function

    <Fact()> Public Sub ShowsLastNoteAndSavesToFirstRow()
        ' Three rows share the question Q'1, whose ID contains an apostrophe; the last of them has
        ' no Notes.
        File.WriteAllText(strFile, "<NewDataSet>" & _
            "<Answer><QuestionID>Q'1</QuestionID><Notes>first</Notes></Answer>" & _
            "<Answer><QuestionID>Q'1</QuestionID><Notes>last</Notes></Answer>" & _
            "<Answer><QuestionID>Q'1</QuestionID></Answer>" & _
            "<Answer><QuestionID>Q2</QuestionID><Notes>other</Notes></Answer></NewDataSet>")
        Dim strShown As String = Nothing
        Dim tbl As DataTable = RunStart("Q'1", Sub(frm)
                                                   strShown = frm.txtNotes.Text
                                                   frm.txtNotes.Text = "edited"
                                               End Sub)
        Assert.Equal("last", strShown)
        ' The edit is saved into the first Q'1 row and no row is added; the shown "last" row and
        ' the Q2 row are untouched.
        Assert.Equal(4, tbl.Rows.Count)
        Assert.Equal("edited", tbl.Rows(0)("Notes"))
        Assert.Equal("last", tbl.Rows(1)("Notes"))
        Assert.Equal("other", tbl.Rows(3)("Notes"))
    End Sub

    <Fact()> Public Sub NewNoteAddsRowWithExtendedCharactersReplaced()
        File.Delete(strFile)
        Dim tbl As DataTable = RunStart("Q9", Sub(frm) frm.txtNotes.Text = "café ü!")
        Assert.Equal(1, tbl.Rows.Count)
        Assert.Equal("Q9", tbl.Rows(0)("QuestionID"))
        ' Each extended character, é and ü, is expected to become one underscore.
        Assert.Equal("caf_ _!", tbl.Rows(0)("Notes"))
    End Sub

    <Fact()> Public Sub BlankNoteClearsExistingRowAndAddsNone()
        File.WriteAllText(strFile, "<NewDataSet><Answer><QuestionID>Q1</QuestionID><Notes>old</Notes></Answer></NewDataSet>")
        Dim tbl As DataTable = RunStart("Q1", Sub(frm) frm.txtNotes.Text = "  ")
        ' A blank note is written over an existing row as typed; with no row for the question,
        ' none is added and no Answer table comes back.
        Assert.Equal("  ", tbl.Rows(0)("Notes"))

        File.Delete(strFile)
        Assert.Null(RunStart("Q1", Sub(frm) frm.txtNotes.Text = "  "))
    End Sub

    <Fact()> Public Sub InputPanelFollowsNotesBox()
        File.Delete(strFile)
        Dim blnFocused, blnLeft As Boolean
        RunStart("Q1", Sub(frm)
                           Dim btn As New Button
                           ' The button gives focus a place to go.
                           frm.Controls.Add(btn)
                           frm.txtNotes.Focus()
                           blnFocused = frm.InputPanel1.Enabled
                           btn.Focus()
                           blnLeft = frm.InputPanel1.Enabled
                       End Sub)
        ' Expected enabled while the notes box has focus and disabled once it leaves.
        Assert.True(blnFocused)
        Assert.False(blnLeft)
    End Sub

End Class
