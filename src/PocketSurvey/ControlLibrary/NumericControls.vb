' Two owner-drawn controls for entering numbers by tapping. NumericInputPanel draws a keypad of
' four rows of three keys over a full-width Clear bar, and turns each press and release into an
' edit of its Text. NumericTextBox shows a value beside a "..." button; once dropped down, it
' creates the panel during its own paint, places it on the top-level control just below itself,
' copies its settings in and listens to the panel's TextChanged. Each panel edit then goes back
' through the box's Text setter, which parses, range-checks and raises ValueChanged. Both controls
' paint into an offscreen bitmap and skip the background erase.
Imports System.Windows.Forms
Imports System.Drawing

#Region " NumericInputPanel "

Namespace PocketSurvey.ControlLibrary

    Public Class NumericInputPanel
        Inherits Control

#Region " Fields "

        Private _allowDecimal As Boolean = True
        Private _clearOnNextInput As Boolean = True
        ''' <summary>
        ''' Back buffer for OnPaint; it starts at 1x1 and is recreated whenever the client size
        ''' differs.
        ''' </summary>
        Private _offscreenBitmap As Bitmap = New Bitmap(1, 1)
        Private buttonTextBrush As SolidBrush = New SolidBrush(Color.Black)
        Private buttonBrush As SolidBrush = New SolidBrush(Color.FromArgb(192, 192, 192))
        Private buttonPressedBrush As SolidBrush = New SolidBrush(Color.FromArgb(150, 150, 150))
        Private buttonDisabledBrush As SolidBrush = New SolidBrush(Color.FromArgb(100, 100, 100))
        Private buttonPen As Pen = New Pen(Color.Black)
        Private rowCount As Integer = 5
        Private columnCount As Integer = 3
        ''' <summary>
        ''' A value of -1 in currentRow and currentColumn means no key is held; OnMouseDown sets
        ''' them and OnMouseUp consumes and resets them.
        ''' </summary>
        Private currentRow As Integer = -1
        Private currentColumn As Integer = -1
        ''' <summary>
        ''' Set in OnResize to the client area less one pixel on the right and bottom, so cell
        ''' rectangles end on the last visible pixel.
        ''' </summary>
        Private gridBounds As Rectangle
        ''' <summary>
        ''' An upper bound of 5 gives six slots; the constructor fills rows 0 to 4, matching
        ''' rowCount.
        ''' </summary>
        Private textMatrix(5)() As String

#End Region

#Region " Properties "

        ''' <summary>
        ''' When True, the next key works on empty text instead of appending; PressButton sets it
        ''' back to False on every release.
        ''' </summary>
        Public Property ClearOnNextInput() As Boolean
            Get
                Return _clearOnNextInput
            End Get
            Set(ByVal Value As Boolean)
                _clearOnNextInput = Value
            End Set
        End Property

        Public Property AllowDecimal() As Boolean
            Get
                Return _allowDecimal
            End Get
            Set(ByVal Value As Boolean)
                _allowDecimal = Value
                ' Turning decimals off rounds any fractional text to a whole number through
                ' Convert.ToInt64, which rounds halves to even: "3.7" becomes "4" and "2.5"
                ' becomes "2". The Text assignment raises TextChanged, so an owning NumericTextBox
                ' receives the rounded value.
                If (Not _allowDecimal) Then
                    If (Me.Text.IndexOf(".") <> -1) Then
                        Me.Text = CStr(Convert.ToInt64(ControlUtil.ParseLax(Me.Text)))
                    End If
                End If
                ' Repaints so the "." key switches between normal and disabled shading.
                Me.Invalidate()
            End Set
        End Property

#End Region


#Region " Constructor "

        Public Sub New()

            ' PressButton and CellBrush match keys by these labels, so changing a label changes
            ' what the key does.
            textMatrix(0) = New String() {"1", _
            "2", _
            "3"}
            textMatrix(1) = New String() {"4", _
            "5", _
            "6"}
            textMatrix(2) = New String() {"7", _
            "8", _
            "9"}
            textMatrix(3) = New String() {"+/-", _
            "0", _
            "."}
            textMatrix(4) = New String() {"Clear", _
            "Clear", _
            "Clear"}

        End Sub

#End Region

#Region " Paint "

        ''' <summary>
        ''' OnPaint covers the whole client area with the back buffer, so the base erase would only
        ''' add flicker.
        ''' </summary>
        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            ' Don't call base class here or background will be erased.
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

            ' Needs a client area with non-zero width and height, since Bitmap rejects zero
            ' dimensions.
            If Not _offscreenBitmap.Size.Equals(Me.ClientSize) Then
                _offscreenBitmap.Dispose()
                _offscreenBitmap = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
            End If

            Dim gr As Graphics = Graphics.FromImage(_offscreenBitmap)

            gr.Clear(Me.BackColor)

            Dim buttonRect As New Rectangle
            Dim cellFont As New Font("Arial", 8, FontStyle.Regular)
            Dim doTheRow As Integer

            ' Rows above the last are drawn cell by cell; the last row is drawn once afterwards as
            ' a single full-width Clear bar.
            For doTheRow = 0 To (rowCount - 1)
                If (doTheRow < (rowCount - 1)) Then
                    Dim doTheColumn As Integer
                    For doTheColumn = 0 To (columnCount - 1)
                        buttonRect = GetCellBounds(doTheRow, doTheColumn)
                        ' Shrinking each cell by 2 pixels on every side leaves a gap between
                        ' neighbouring keys.
                        buttonRect.Inflate(-2, -2)
                        ' This local hides the field of the same name; CellBrush chooses pressed,
                        ' disabled or normal shading.
                        Dim buttonBrush As Brush = CellBrush(doTheRow, doTheColumn)
                        gr.FillRectangle(buttonBrush, buttonRect)
                        gr.DrawRectangle(buttonPen, buttonRect)
                        Dim cellText As String = textMatrix(doTheRow)(doTheColumn)
                        Dim cellTextSizef As SizeF = gr.MeasureString(cellText, cellFont)
                        ' The measured text size is rounded to whole pixels, given one pixel of
                        ' slack on the width and centred in the key.
                        Dim renderRect As Rectangle = ControlUtil.GetAlignedRectangle(buttonRect, CType(cellTextSizef.Width, Integer) + 1, CType(cellTextSizef.Height, Integer), ContentAlignment.MiddleCenter)
                        gr.DrawString(cellText, cellFont, buttonTextBrush, renderRect.X, renderRect.Y)
                    Next doTheColumn
                End If
            Next doTheRow


            buttonRect = GetCellBounds(rowCount - 1, 0)
            buttonRect.Inflate(-2, -2)
            Dim cancelBrush As Brush

            ' The Clear bar counts as pressed when currentRow is the last row, because HitTest
            ' always reports column 0 there.
            If IsCurrentCell(rowCount - 1, 0) Then
                cancelBrush = buttonPressedBrush
            Else
                cancelBrush = buttonBrush
            End If

            gr.FillRectangle(cancelBrush, buttonRect)
            gr.DrawRectangle(buttonPen, buttonRect)

            Dim cancelText As String = "Clear"
            Dim cancelTextSizef As SizeF = gr.MeasureString(cancelText, cellFont)
            Dim cancelRenderRect As Rectangle = ControlUtil.GetAlignedRectangle(buttonRect, CType(cancelTextSizef.Width, Integer) + 1, CType(cancelTextSizef.Height, Integer), ContentAlignment.MiddleCenter)
            gr.DrawString(cancelText, cellFont, buttonTextBrush, cancelRenderRect.X, cancelRenderRect.Y)
            cellFont.Dispose()
            gr.Dispose()

            ' A single blit of the finished buffer puts the whole keypad on screen at once.
            e.Graphics.DrawImage(_offscreenBitmap, 0, 0)

        End Sub

        ''' <summary>
        ''' Cell edges are floating-point fractions of gridBounds, and each height is the next edge
        ''' minus this one, so rounding leaves no gaps. Example: a height of 99 and 5 rows give row
        ''' 1 a top of 19.8, rounded to 20, and a height of 39.6 − 20 = 19.6, rounded to 20, so the
        ''' row ends at 40.
        ''' </summary>
        Private Function GetCellBounds(ByVal row As Integer, ByVal column As Integer) As Rectangle

            Dim cellRect As New Rectangle

            cellRect.Y = CInt(gridBounds.Top + row * gridBounds.Height / (rowCount))

            cellRect.Height = CInt((gridBounds.Top + ((row + 1) * gridBounds.Height / (rowCount))) - cellRect.Y)

            If (row < (rowCount - 1)) Then

                cellRect.X = CInt(gridBounds.Left + column * gridBounds.Width / (columnCount))
                cellRect.Width = CInt((gridBounds.Left + ((column + 1) * gridBounds.Width / (columnCount))) - cellRect.X)

            Else

                ' The last row spans the full width for the Clear bar.
                cellRect.X = gridBounds.Left
                cellRect.Width = gridBounds.Width

            End If

            Return cellRect

        End Function

        Private Function IsCurrentCell(ByVal row As Integer, ByVal column As Integer) As Boolean
            Return (row = currentRow) And (column = currentColumn)
        End Function

        ''' <summary>
        ''' Pressed shading takes priority over disabled, though OnMouseDown never leaves a disabled
        ''' "." pressed.
        ''' </summary>
        Private Function CellBrush(ByVal row As Integer, ByVal column As Integer) As Brush
            If (Me.IsCurrentCell(row, column)) Then
                Return buttonPressedBrush
            End If
            If (Not _allowDecimal) And (Me.textMatrix(row)(column) = ".") Then
                Return buttonDisabledBrush
            End If
            Return buttonBrush
        End Function

        ''' <summary>
        ''' Maps a point to a cell by scaling its offset by rowCount over the client height
        ''' (gridBounds.Height + 1) and flooring with Int. Example: height 99 and y = 99 give 99 × 5
        ''' / 100 = 4.95, which is row 4. The last row forces column 0, and the function returns
        ''' True.
        ''' </summary>
        Private Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef row As Integer, ByRef column As Integer) As Boolean
            row = CInt(Int((y - gridBounds.Top) * rowCount / (gridBounds.Height + 1)))
            If (row < (rowCount - 1)) Then
                column = CInt(Int((x - gridBounds.Left) * columnCount / (gridBounds.Width + 1)))
            Else
                column = 0
            End If
            Return True
        End Function

#End Region

#Region " Mouse "

        Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
            MyBase.OnResize(e)
            ' gridBounds is set only here, so the layout follows the size at the last resize.
            gridBounds = New Rectangle(0, 0, Me.ClientSize.Width - 1, Me.ClientSize.Height - 1)
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            ' HitTest writes straight into currentRow and currentColumn through its ByRef
            ' parameters.
            If (Me.HitTest(e.X, e.Y, currentRow, currentColumn)) Then
                ' A "." press while decimals are off is cancelled here, so its release does
                ' nothing.
                If (Not _allowDecimal) And (Me.textMatrix(currentRow)(currentColumn) = ".") Then
                    currentRow = -1
                    currentColumn = -1
                End If
                Me.Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            ' The key acts on release, using the cell recorded at press time, wherever the pointer
            ' is now.
            PressButton(currentRow, currentColumn)
            currentRow = -1
            currentColumn = -1
            Me.Invalidate()
        End Sub

#End Region

#Region " Contents "

        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                MyBase.Text = Value
                ' OnTextChanged is called on every assignment, so a listening NumericTextBox sees
                ' each set even when the value has not changed.
                Me.OnTextChanged(EventArgs.Empty)
            End Set
        End Property

        Private Sub PressButton(ByVal row As Integer, ByVal column As Integer)

            Dim oldTextValue As String

            ' With clearing pending, the key works on empty text, so the first digit replaces the
            ' value shown.
            If (_clearOnNextInput) Then
                oldTextValue = ""
            Else
                oldTextValue = Me.Text
            End If

            ' Cleared before the -1 check, so a cancelled press still ends clearing mode.
            _clearOnNextInput = False

            If (row = -1) Or (column = -1) Then
                Exit Sub
            End If

            Dim currentText As String = Me.textMatrix(row)(column)

            If (currentText = "+/-") Then
                ' On empty text "+/-" starts a negative entry as "-"; otherwise the parsed value
                ' is negated, so "12" becomes "-12", while "-" alone parses to 0 and becomes "0".
                If (oldTextValue = "") Then
                    Me.Text = "-"
                Else
                    Me.Text = CStr(Decimal.Negate(ControlUtil.ParseLax(oldTextValue)))
                End If
            ElseIf (currentText = ".") Then
                ' A second "." is ignored.
                If (oldTextValue.IndexOf("."c) = -1) Then
                    Me.Text = oldTextValue + "."
                End If
            ElseIf (currentText = "Clear") Then
                Me.Text = ""
            ElseIf (oldTextValue = "0") Then
                Me.Text = currentText
            Else
                Me.Text = oldTextValue + currentText
            End If

        End Sub

#End Region

    End Class

#End Region

#Region " NumericTextBox "

    Public Class NumericTextBox
        Inherits Control

#Region " Fields "

        ''' <summary>
        ''' Raised by the Text setter when the parsed decimal changes.
        ''' </summary>
        Public Event ValueChanged As EventHandler
        ''' <summary>
        ''' Parsed value of the last accepted Text; empty text and "-" both store 0.
        ''' </summary>
        Private _decimalValue As Decimal
        ''' <summary>
        ''' Inclusive bounds checked by the Text setter; the defaults accept any Decimal.
        ''' </summary>
        Private _minimum As Decimal = Decimal.MinValue
        Private _maximum As Decimal = Decimal.MaxValue
        Private _allowDecimal As Boolean = True
        ''' <summary>
        ''' When True, empty or Nothing text shows as empty; when False it parses as 0 and shows as
        ''' "0".
        ''' </summary>
        Private _allowNull As Boolean = True
        Private _clearOnNextInput As Boolean = True
        ''' <summary>
        ''' True while the panel is open or about to open; OnPaint creates the panel when this is
        ''' set and none exists.
        ''' </summary>
        Private _droppedDown As Boolean
        ''' <summary>
        ''' Area of the "..." button, set in OnPaint and hit-tested in OnMouseDown.
        ''' </summary>
        Private _buttonRect As Rectangle
        Private _offscreenBitmap As Bitmap = New Bitmap(1, 1)
        ''' <summary>
        ''' Exists only while dropped down; DropDown creates it and the DroppedDown setter disposes
        ''' of it.
        ''' </summary>
        Private _numericInputPanel As NumericInputPanel

#End Region

        Protected Overridable Sub OnValueChanged(ByVal e As EventArgs)
            RaiseEvent ValueChanged(Me, e)
        End Sub

#Region " Properties "

        Public Property ClearOnNextInput() As Boolean
            Get
                Return _clearOnNextInput
            End Get
            Set(ByVal Value As Boolean)
                _clearOnNextInput = Value
                ' Pushes Text, AllowDecimal and ClearOnNextInput into the panel when one is open.
                If Not _numericInputPanel Is Nothing Then
                    SyncNumericInputPanel()
                End If
            End Set
        End Property

        Public Property Maximum() As Decimal
            Get
                Return _maximum
            End Get
            Set(ByVal Value As Decimal)
                ' Changing a bound does not re-check the current value; it applies only to later
                ' Text assignments.
                _maximum = Value
            End Set
        End Property

        Public Property Minimum() As Decimal
            Get
                Return _minimum
            End Get
            Set(ByVal Value As Decimal)
                _minimum = Value
            End Set
        End Property

        Public Property AllowNull() As Boolean
            Get
                Return _allowNull
            End Get
            Set(ByVal Value As Boolean)
                _allowNull = Value
            End Set
        End Property

#End Region

#Region " Drop Down Control "

        Private Sub Panel_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
            ' Panel edits go through this control's Text setter, so they are parsed and
            ' range-checked; a rejected value leaves this text unchanged while the panel keeps its
            ' own.
            Me.Text = _numericInputPanel.Text
            Me.Invalidate()
        End Sub

        Public Property DroppedDown() As Boolean
            Get
                Return _droppedDown
            End Get
            Set(ByVal Value As Boolean)
                ' Opening only sets the flag and repaints, and OnPaint then calls DropDown;
                ' closing disposes of the panel at once.
                If (_droppedDown <> Value) Then
                    _droppedDown = Value
                    If (Not _droppedDown) And (Not _numericInputPanel Is Nothing) Then
                        _numericInputPanel.Dispose()
                        _numericInputPanel = Nothing
                    End If
                    Me.Invalidate()
                End If
            End Set
        End Property

        Private Sub DropDown()

            ' Requires a Parent and a TopLevelControl, which are used below for placement.
            _numericInputPanel = New NumericInputPanel

            ' Syncing happens before the handler is attached, so copying this text into the panel
            ' does not echo back through Panel_TextChanged.
            Me.SyncNumericInputPanel()

            AddHandler _numericInputPanel.TextChanged, AddressOf Panel_TextChanged

            ' The box's bottom-left corner, given in the parent's coordinates, goes to screen
            ' coordinates and then into the top-level control's client coordinates, so the
            ' 100-pixel-high panel opens directly below the box.
            _numericInputPanel.Location = Me.Parent.TopLevelControl.PointToClient(Me.Parent.PointToScreen(New Point(Me.Bounds.Left, Me.Bounds.Bottom)))
            _numericInputPanel.Size = New Size(Me.Width, 100)
            _numericInputPanel.ClearOnNextInput = Me.ClearOnNextInput

            ' Hosting the panel on the top-level control lets it reach beyond the box's own
            ' parent, and BringToFront keeps it above sibling controls.
            Me.Parent.TopLevelControl.Controls.Add(_numericInputPanel)

            _numericInputPanel.BringToFront()

        End Sub

        Private Sub SyncNumericInputPanel()
            _numericInputPanel.Text = Me.Text
            _numericInputPanel.AllowDecimal = _allowDecimal
            _numericInputPanel.ClearOnNextInput = _clearOnNextInput
        End Sub

#End Region

#Region " Contents "

        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                ' The text is parsed first; empty text, "-" and text that is not a number all give
                ' 0.
                Dim decValue As Decimal = ControlUtil.ParseLax(Value)
                If (Me._allowNull And ((Value Is Nothing) Or (Value = ""))) Then
                    MyBase.Text = ""
                ElseIf (Not ControlUtil.Within(decValue, _minimum, _maximum)) Then
                    ' Out-of-range text is dropped entirely: neither Text nor Value changes and no
                    ' event is raised.
                    Exit Property
                ElseIf (Value = "-") Then
                    ' A lone "-" is kept so that a negative number can be typed on the panel.
                    MyBase.Text = "-"
                Else
                    ' Other text is replaced by the parsed decimal's string, so "007" becomes "7"
                    ' and "3." becomes "3".
                    MyBase.Text = CStr(decValue)
                End If
                ' ValueChanged fires only when the number itself changes, not when only its text
                ' form differs.
                If (decValue <> Me._decimalValue) Then
                    Me._decimalValue = decValue
                    OnValueChanged(EventArgs.Empty)
                End If
            End Set
        End Property

        Public Property Value() As Decimal
            Get
                Return _decimalValue
            End Get
            Set(ByVal Value As Decimal)
                ' Value goes through Text, so assignments are range-checked and out-of-range
                ' values are ignored.
                Me.Text = CStr(Value)
            End Set
        End Property

        Public Property AllowDecimal() As Boolean
            Get
                Return _allowDecimal
            End Get
            Set(ByVal Value As Boolean)
                _allowDecimal = Value
                If Not _numericInputPanel Is Nothing Then
                    _numericInputPanel.AllowDecimal = Value
                End If
                Me.Invalidate()
            End Set
        End Property

#End Region

#Region " Constructor "

        Public Sub New()
            MyBase.New()
            Me.BackColor = Color.White
            ' Sets Text to "0"; _decimalValue is already 0, so ValueChanged is not raised.
            Me.Value = 0
        End Sub

#End Region

#Region " Paint "

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            ' Don't call base class here or background will be erased.
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)

            If Not _offscreenBitmap.Size.Equals(Me.ClientSize) Then
                _offscreenBitmap.Dispose()
                _offscreenBitmap = New Bitmap(Me.ClientSize.Width, Me.ClientSize.Height)
            End If

            Dim myFont As New Font("arial", 8, FontStyle.Regular)
            Dim gr As Graphics = Graphics.FromImage(_offscreenBitmap)

            gr.Clear(Me.BackColor)

            ' The 16-pixel button sits against the right edge, and its rectangle is kept for
            ' OnMouseDown.
            _buttonRect = New Rectangle(Me.ClientSize.Width - 17, 0, 16, Me.ClientSize.Height - 1)
            Dim buttonString As String = "..."
            Dim buttonTextSizeF As SizeF = gr.MeasureString(buttonString, myFont)
            Dim renderRect As Rectangle = ControlUtil.GetAlignedRectangle(_buttonRect, CType(buttonTextSizeF.Width, Integer) + 1, CType(buttonTextSizeF.Height, Integer), ContentAlignment.MiddleCenter)
            gr.FillRectangle(Brushes.LightGray, _buttonRect)
            gr.DrawRectangle(Pens.Black, _buttonRect)
            gr.DrawString(buttonString, myFont, Brushes.Black, renderRect.X, renderRect.Y)

            ' Change the boundry for the WM_Paint
            Dim displayRect As New Rectangle(0, 0, _buttonRect.Left, Me.ClientSize.Height - 1)

            gr.DrawRectangle(Pens.Black, displayRect)

            Dim textSizeF As SizeF = gr.MeasureString(Me.Text, myFont)
            ' The value is right-aligned and vertically centred in the area left of the button.
            renderRect = ControlUtil.GetAlignedRectangle(displayRect, CType(textSizeF.Width, Integer) + 1, CType(textSizeF.Height, Integer), ContentAlignment.MiddleRight)

            gr.DrawString(Me.Text, myFont, Brushes.Black, renderRect.X, renderRect.Y)
            myFont.Dispose()
            gr.Dispose()

            e.Graphics.DrawImage(_offscreenBitmap, 0, 0)

            ' The panel is created here, after painting, when DroppedDown is set and no panel
            ' exists yet.
            If (Me.DroppedDown And (_numericInputPanel Is Nothing)) Then
                Me.DropDown()
            End If

        End Sub

#End Region

#Region " Mouse "

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)

            MyBase.OnMouseDown(e)
            ' A click on the button toggles the drop-down; clicks elsewhere are ignored.
            If _buttonRect.Contains(e.X, e.Y) Then
                Me.DroppedDown = Not Me.DroppedDown
            End If

        End Sub

#End Region

    End Class

#End Region

End Namespace
