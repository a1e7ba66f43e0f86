Option Explicit On 

Module modMain

    ' args(0) is the survey data file (DataSet XML), args(1) the question ID.
    Public Sub Main(ByVal args() As String)

        Dim frm As New frmNotes

        ' The Answer table that frmNotes reads and writes.
        Dim tblAnswer As System.Data.DataTable = frm.dtsSurveyDataSet.Tables.Add("Answer")
        tblAnswer.Columns.Add("QuestionID")
        tblAnswer.Columns.Add("Notes")

        If System.IO.File.Exists(args(0)) Then
            frm.dtsSurveyDataSet.ReadXml(args(0))
        End If
        frm.intQuestionID = args(1)

        System.Windows.Forms.Application.Run(frm)

        frm.dtsSurveyDataSet.WriteXml(args(0))

    End Sub

End Module
