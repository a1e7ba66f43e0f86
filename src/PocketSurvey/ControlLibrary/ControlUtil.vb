' Shared helpers for the custom controls, all Shared and stateless. The ContentAlignment tests
' feed GetAlignedRectangle, which places a measured text box inside a cell. ParseLax and Within
' give the numeric controls lenient parsing and inclusive range checks. The rest sizes text,
' repaints a control tree and walks Parent links up to the owning Form.
Imports System.Windows.Forms
Imports System.Drawing

Namespace PocketSurvey.ControlLibrary

    Public Class ControlUtil

        ''' <summary>
        ''' Each Has* test compares against the three ContentAlignment values of one row or one
        ''' column, so for any of the nine defined values exactly one vertical and one horizontal
        ''' test is True.
        ''' </summary>
        Public Shared Function HasTop(ByVal ca As ContentAlignment) As Boolean
            Return (ca = ContentAlignment.TopCenter Or ca = ContentAlignment.TopLeft Or ca = ContentAlignment.TopRight)
        End Function

        Public Shared Function HasMiddle(ByVal ca As ContentAlignment) As Boolean
            Return (ca = ContentAlignment.MiddleCenter Or ca = ContentAlignment.MiddleLeft Or ca = ContentAlignment.MiddleRight)
        End Function

        Public Shared Function HasBottom(ByVal ca As ContentAlignment) As Boolean
            Return (ca = ContentAlignment.BottomCenter Or ca = ContentAlignment.BottomLeft Or ca = ContentAlignment.BottomRight)
        End Function

        Public Shared Function HasLeft(ByVal ca As ContentAlignment) As Boolean
            Return (ca = ContentAlignment.BottomLeft Or ca = ContentAlignment.MiddleLeft Or ca = ContentAlignment.TopLeft)
        End Function

        Public Shared Function HasCenter(ByVal ca As ContentAlignment) As Boolean
            Return (ca = ContentAlignment.BottomCenter Or ca = ContentAlignment.MiddleCenter Or ca = ContentAlignment.TopCenter)
        End Function

        Public Shared Function HasRight(ByVal ca As ContentAlignment) As Boolean
            Return (ca = ContentAlignment.BottomRight Or ca = ContentAlignment.MiddleRight Or ca = ContentAlignment.TopRight)
        End Function

        ''' <summary>
        ''' Shrinks the requested size to fit inside r, then moves the origin; top and left
        ''' alignments keep r's own Y and X. Example: r = (0,0,100,20) with a 30x10 box and
        ''' MiddleCenter gives Y = 0+5 and X = 0+35, so the result is (35,5,30,10).
        ''' </summary>
        Public Shared Function GetAlignedRectangle(ByVal r As Rectangle, ByVal width As Integer, ByVal height As Integer, ByVal contentAlignment As ContentAlignment) As Rectangle

            width = Math.Min(width, r.Width)
            height = Math.Min(height, r.Height)

            If HasMiddle(contentAlignment) Then
                ' The division is floating-point and the sum is stored in an Integer, which rounds
                ' halves to even: an odd slack of 69 with r.Y at 0 gives 34.5, stored as 34.
                r.Y += (r.Height - height) / 2
            End If
            If HasBottom(contentAlignment) Then
                ' Bottom and right alignment measure from the far edge of r, so the box touches
                ' that edge exactly.
                r.Y = r.Bottom - height
            End If
            If HasCenter(contentAlignment) Then
                r.X += (r.Width - width) / 2
            End If
            If HasRight(contentAlignment) Then
                r.X = r.Right - width
            End If

            r.Width = width
            r.Height = height

            Return r

        End Function

        ' Hmm, why is this not available?
        Public Shared Function ParseLax(ByVal s As String) As Decimal
            ' Null input and text that is not a number both return 0, so callers cannot tell them
            ' from a real zero; an empty string or a lone "-" also gives 0.
            Try
                Return Decimal.Parse(s)
            Catch ex As ArgumentNullException
                Return 0D
            Catch ex2 As FormatException
                Return 0D
            End Try
        End Function

        ''' <summary>
        ''' Both bounds are inclusive; with the NumericTextBox defaults of Decimal.MinValue and
        ''' Decimal.MaxValue every value passes.
        ''' </summary>
        Public Shared Function Within(ByVal x As Decimal, ByVal _minimum As Decimal, ByVal _maximum As Decimal) As Boolean
            Return (x >= _minimum) And (x <= _maximum)
        End Function

        ''' <summary>
        ''' Measures with a fixed 10-point Arial font on a throwaway 1x1 bitmap and wraps by width
        ''' alone: single-line text returns its measured size, longer text returns maxWidth by the
        ''' measured height times lineCount.
        ''' </summary>
        Public Shared Function GetSize(ByVal _text As String, ByVal maxWidth As Integer, ByVal fontSourceControl As Control) As Size

            Dim measureBitmap As New Bitmap(1, 1)
            Dim graphics As Graphics = Graphics.FromImage(measureBitmap)

            Dim measureFont As New Font("arial", 10, FontStyle.Regular)
            Dim SizeF_Needed As SizeF = graphics.MeasureString(_text, measureFont)
            Dim lineCount As Integer

            ' maxWidth must be above zero. The line count is whole lines plus one: 250 measured
            ' pixels at a maxWidth of 100 gives 2 + 1 = 3 lines.
            lineCount = CInt(SizeF_Needed.Width) \ maxWidth + 1
            If lineCount = 1 Then
                GetSize = New Size(CInt(SizeF_Needed.Width), CInt(SizeF_Needed.Height))
            Else
                GetSize = New Size(maxWidth, CInt(SizeF_Needed.Height) * lineCount)
            End If
            graphics.Dispose()
            measureFont.Dispose()
            measureBitmap.Dispose()

        End Function

        ''' <summary>
        ''' Invalidates the control first and then each child depth-first, so the whole subtree
        ''' repaints.
        ''' </summary>
        Public Shared Sub InvalidateRecursive(ByVal control As Control)

            control.Invalidate()
            For i As Integer = 0 To control.Controls.Count - 1
                InvalidateRecursive(control.Controls.Item(i))
            Next

        End Sub

        ''' <summary>
        ''' Climbs Parent links until a Form is reached and returns Nothing when the chain ends
        ''' without one or c starts as Nothing; Or does not short-circuit, but TypeOf on Nothing is
        ''' simply False.
        ''' </summary>
        Public Overloads Shared Function FindForm(ByVal c As Control) As Form

            Do Until c Is Nothing Or TypeOf c Is Form
                c = c.Parent
            Loop

            Return CType(c, Form)

        End Function

    End Class

End Namespace
