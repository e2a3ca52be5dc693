' Shows a list of strings as a vertical stack of Label rows that fills the control's client area.
' Items live in mItemList and labels in mlblLines. Both are indexed from 1, so item n appears on
' label n. SizeRows creates, removes and lays out the labels whenever NumRows is set or the
' control resizes. ShowItems copies item text onto the labels, so callers must call ShowItems (or
' set LineNum) after changing items. Odd rows use LineColor and even rows use AltLineColor.
Imports System.ComponentModel
Imports VB = Microsoft.VisualBasic
Public Class KSListBox

    ''' <summary>
    ''' A positive value fixes the row count; zero or less lets SizeRows derive the count from the
    ''' font height and RowHeightStr.
    ''' </summary>
    Private mReqNumRows As Integer = 0
    Private mNumRows As Integer = 0
    Private mRowHeightStr As String = ""
    Private mRowHeight As Integer = 0

    Private mLineColor As System.Drawing.Color
    Private mAltLineColor As System.Drawing.Color

    Private mlblLines() As Label
    Private mNumLblLines As Integer = 0

    Private mNumItems As Integer = 0
    Private mItemList() As String

    Private mLineNum As Integer = 0

    Public Property ListText() As String()
        Get
            Return mItemList
        End Get
        Set(ByVal value As String())
            mItemList = value
        End Set
    End Property
    ''' <summary>
    ''' Index counts from 1 to match ShowItems and must lie within 0 to NumItems, or the array
    ''' access throws.
    ''' </summary>
    Public Property ListText(ByVal Index As Integer) As String
        Get
            Return mItemList(Index)
        End Get
        Set(ByVal value As String)
            mItemList(Index) = value
        End Set
    End Property

    Public Property NumItems() As Integer
        Get
            Return mNumItems
        End Get
        Set(ByVal value As Integer)
            mNumItems = value
            ' The array is kept one longer than the count so indexes 1 to NumItems are valid;
            ' shrinking drops the items past the new count.
            ReDim Preserve mItemList(mNumItems)
        End Set
    End Property

    Public Property LineNum() As Integer
        Get
            Return mLineNum
        End Get
        Set(ByVal value As Integer)
            mLineNum = value
            ' Setting LineNum redisplays the items; ShowItems always puts item 1 on the first
            ' label.
            ShowItems()
        End Set
    End Property

    Public Sub ShowItems()
        For line As Integer = 1 To mNumLblLines
            ' Labels past the last item are blanked, so a shorter list leaves no stale text
            ' behind.
            If line <= mNumItems Then
                mlblLines(line).Text = mItemList(line)
            Else
                mlblLines(line).Text = ""
            End If
        Next
    End Sub

    Public Sub AddItem(ByVal NewItem As String)
        ' Growing NumItems resizes the array first, so the new index exists before the store.
        NumItems += 1
        mItemList(mNumItems) = NewItem
    End Sub

    Public Sub ClearList()
        ' The labels keep their old text until ShowItems runs.
        NumItems = 0
    End Sub

    Public Property LineColor() As System.Drawing.Color
        Get
            Return mLineColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            mLineColor = value
            ' This also resets the alternate color and recolors every row, so set AltLineColor
            ' afterwards to get striped rows.
            mAltLineColor = mLineColor
            For line As Integer = 1 To mNumLblLines
                mlblLines(line).BackColor = mLineColor
            Next
        End Set
    End Property

    Public Property AltLineColor() As System.Drawing.Color
        Get
            Return mAltLineColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            mAltLineColor = value
            For line As Integer = 2 To mNumLblLines Step 2
                mlblLines(line).BackColor = mAltLineColor
            Next
        End Set
    End Property

    Public Property RowHeightStr() As String
        Get
            Return mRowHeightStr
        End Get
        Set(ByVal value As String)
            mRowHeightStr = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mLineColor = Me.BackColor
        mAltLineColor = mLineColor

        ' While mReqNumRows stays 0, the first Resize runs SizeRows in font mode and replaces this
        ' 4.
        mNumRows = 4

    End Sub

    Public Property NumRows() As Integer
        Get
            Return mNumRows
        End Get
        Set(ByVal value As Integer)
            mReqNumRows = value
            mNumRows = mReqNumRows
            SizeRows()
        End Set
    End Property

    Private Sub SizeRows()

        If mReqNumRows > 0 Then
            ' For example, 4 rows in a client area 203 pixels high give 50-pixel rows; the last
            ' row takes the remaining 53.
            mRowHeight = Me.ClientSize.Height \ mNumRows
        Else
            ' For example, with FontHeight 15 and RowHeightStr "*2", factor is 2.66 and the row
            ' height is CInt(39.9) = 40, so a 200-pixel area holds 5 rows. With no RowHeightStr,
            ' rows are 20 pixels high and there are 10 of them.
            Dim factor As Double = 1.33
            If mRowHeightStr.Length > 0 Then
                If mRowHeightStr.Substring(0, 1) = "*" Then
                    'interpret RowHeightStr as the requested number of lines of text to display
                    If mRowHeightStr.Length > 1 Then factor *= KPCDbl(mRowHeightStr.Substring(1, mRowHeightStr.Length - 1))
                Else
                    factor = KPCDbl(mRowHeightStr)
                End If
            End If
            ' A zero or negative factor falls back to the default. Math.Max keeps the row height
            ' at least 1, so the division below never divides by zero.
            If factor <= 0 Then factor = 1.33
            mRowHeight = Math.Max(1, CInt(Me.FontHeight * factor))
            ' If the client area is shorter than one row, this is 0 and every label is removed.
            mNumRows = Me.ClientSize.Height \ mRowHeight
        End If

        If mNumRows <> mNumLblLines Then
            If mNumRows < mNumLblLines Then
                ' Surplus labels leave Controls and are disposed before ReDim Preserve drops the last
                ' references to them.
                For lbl As Integer = mNumLblLines To mNumRows + 1 Step -1
                    Me.Controls.Remove(mlblLines(lbl))
                    mlblLines(lbl).Dispose()
                Next
            End If
            ReDim Preserve mlblLines(mNumRows)
            If mNumRows > mNumLblLines Then
                For lbl As Integer = mNumLblLines + 1 To mNumRows
                    mlblLines(lbl) = New Label
                    Me.mlblLines(lbl).AutoSize = False
                    Me.mlblLines(lbl).TextAlign = ContentAlignment.MiddleLeft
                    Me.mlblLines(lbl).BorderStyle = BorderStyle.None
                    Me.mlblLines(lbl).BackColor = mLineColor
                    ' New labels take their color by parity, matching the even rows that
                    ' AltLineColor paints.
                    If lbl Mod 2 = 0 Then Me.mlblLines(lbl).BackColor = mAltLineColor
                    Me.mlblLines(lbl).Left = 0
                    If lbl = 1 Then Me.mlblLines(lbl).Top = 0
                    Me.Controls.Add(Me.mlblLines(lbl))
                    Me.mlblLines(lbl).Visible = True
                Next
            End If
            mNumLblLines = mNumRows
        End If

        For lbl As Integer = 1 To mNumRows
            With mlblLines(lbl)
                If lbl > 1 Then
                    .Top = mlblLines(lbl - 1).Top + mRowHeight
                End If
                .Width = Me.ClientSize.Width
                ' The last label stretches to the bottom, so the remainder lost in integer
                ' division leaves no gap.
                If lbl = mNumRows Then
                    .Height = Me.ClientSize.Height - .Top
                Else
                    .Height = mRowHeight
                End If
            End With
        Next

    End Sub

    Private Sub KSListBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' Each resize recomputes the rows in the mode chosen by the last NumRows value; any newly
        ' created labels start empty until ShowItems runs.
        SizeRows()

    End Sub
End Class
