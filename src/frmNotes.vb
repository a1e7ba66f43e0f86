' Loads and saves the free-text Notes column of the Answer row for one question, in a DataSet the
' caller supplies through dtsSurveyDataSet together with intQuestionID before the form loads. Text
' is read on Load and written back on Closing, and the input panel is enabled only while the notes
' box has focus.
Option Explicit On 

Partial Class frmNotes

    Public dtsSurveyDataSet As New System.Data.DataSet
    Public intQuestionID As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub txtGetFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNotes.GotFocus
        InputPanel1.Enabled = True
    End Sub

    Private Sub txtLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNotes.LostFocus
        If Not (InputPanel1 Is Nothing) Then
            InputPanel1.Enabled = False
        End If
    End Sub

    Private Sub notes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim where As String
        Dim rows() As System.Data.DataRow
        Dim row As System.Data.DataRow

        ' Single quotes are doubled so the ID can sit inside the quoted filter literal.
        where = "QuestionID='" & Replace(intQuestionID, "'", "''") & "'"
        rows = dtsSurveyDataSet.Tables("Answer").Select(where)

        Dim intCounter As Integer

        ' If several rows match, the last one with non-null Notes wins.
        For intCounter = 0 To rows.Length - 1
            row = rows(intCounter)
            If Not row("Notes") Is DBNull.Value Then
                txtNotes.Text = row("Notes")
            End If
        Next


    End Sub

    Private Sub frmNotes_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim rows() As System.Data.DataRow
        rows = dtsSurveyDataSet.Tables("Answer").Select("QuestionID = '" & Replace(intQuestionID, "'", "''") & "'")

        ' Non-blank text with no matching row adds a new Answer row. Otherwise the first matching
        ' row has its Notes overwritten, even with blank text, and blank text with no row stores
        ' nothing.
        If Not Trim(txtNotes.Text) = "" And rows.Length = 0 Then
            Dim currentRow As DataRow
            If (rows.Length <> 0) Then
                currentRow = rows(0)
                currentRow("Notes") = StripExtendedASCII(txtNotes.Text)
            ElseIf Not Trim(txtNotes.Text) = "" Then
                currentRow = dtsSurveyDataSet.Tables("Answer").NewRow
                currentRow("Notes") = StripExtendedASCII(txtNotes.Text)
                currentRow("QuestionID") = intQuestionID
                dtsSurveyDataSet.Tables("Answer").Rows.Add(currentRow)
            End If
        Else
            If (rows.Length <> 0) Then
                Dim currentRow As DataRow = rows(0)
                currentRow("Notes") = StripExtendedASCII(txtNotes.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each character whose Asc code is above 127 becomes "_"; Mid is 1-based and the Mid$
    ''' assignment edits the local copy in place, so the length never changes, and empty input is
    ''' returned as it is.
    ''' </summary>
    Private Function StripExtendedASCII(ByVal InputString As String) As String
        ' This function will replace non-English characters with 
        ' an underscore (_)
        Dim i As Integer
        If Len(InputString) > 0 Then
            For i = 1 To Len(InputString)
                If Asc(Mid(InputString, i, 1)) > 127 Then Mid$(InputString, i, 1) = "_"
            Next
        End If
        StripExtendedASCII = InputString
    End Function


End Class
