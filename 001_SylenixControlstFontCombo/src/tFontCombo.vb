' Fills a drop-down-only combo box with one item per installed font family that offers a regular
' style, and draws each item in its own font. The constructor turns on owner drawing and calls
' LoadFonts, which sets the Loading flag so that selection changes leave the control's font alone.
' Only the first mouse-up or mouse-leave clears that flag. From then on, each selection change
' converts the selected text into a Font and applies it to the whole control. ComboBoxFontItem
' carries the name and font, and its ToString supplies the text the box shows.
#Region " Imports "

Imports System.Drawing.Design
Imports System.Drawing.Drawing2D

#End Region

Public Class tFontCombo
    Inherits ComboBox

#Region " Contructor "

    Public Sub New()
        Me.DrawMode = DrawMode.OwnerDrawFixed     ' Metoda sa zavola sama kreslenie(postava kreslil sam)
        Me.Text = ""
        Me.DropDownStyle = ComboBoxStyle.DropDownList
        LoadFonts()
    End Sub

#End Region

#Region " Methods "

    Private Sub LoadFonts()
        Me.Loading = True
        Dim tConverter As New FontConverter
        Dim tFamily As FontFamily
        Dim tItem As ComboBoxFontItem

        Try
            For Each tFamily In FontFamily.Families
                tItem = New ComboBoxFontItem
                ' Families without a regular style get no item, and the unused tItem is simply
                ' dropped.
                If tFamily.IsStyleAvailable(FontStyle.Regular) Then
                    tItem.Text = tFamily.Name
                    ' The converter parses the family name as a font description, and the item
                    ' keeps the resulting Font for OnDrawItem.
                    tItem.Font = CType(tConverter.ConvertFromString(tFamily.Name), Font)
                    Me.Items.Add(tItem)
                End If
            Next
        Catch ex As Exception
            ' Any exception ends the loop, so families after the failing one are not added.
            MsgBox(ex.Message)
        End Try
    End Sub

    Protected Overloads Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)

        e.DrawBackground()
        e.DrawFocusRectangle()

        Dim FontItem As ComboBoxFontItem
        Dim B As Rectangle = e.Bounds
        Dim ForeBrush As New SolidBrush(e.ForeColor)

        Try
            ' With nothing to draw e.Index is -1, Items.Item throws, and the Catch draws Me.Text
            ' instead.
            FontItem = CType(Me.Items.Item(e.Index), ComboBoxFontItem)
            e.Graphics.DrawString(FontItem.Text, FontItem.Font, ForeBrush, B.Left, B.Top)
        Catch ex As Exception
            ' An item that is not a ComboBoxFontItem lands here and appears as its index, for
            ' example "3".
            If e.Index <> -1 Then
                e.Graphics.DrawString(e.Index.ToString, e.Font, ForeBrush, B.Left, B.Top)
            Else
                e.Graphics.DrawString(Me.Text, e.Font, ForeBrush, B.Left, B.Top)
            End If
        Finally
            ForeBrush.Dispose()
        End Try

        MyBase.OnDrawItem(e)
    End Sub

#End Region

#Region " Overridrs "

    ''' <summary>
    ''' Stays True from LoadFonts until the first mouse-up or mouse-leave.
    ''' </summary>
    Private Loading As Boolean
    Protected Overloads Overrides Sub OnMouseLeave(ByVal e As System.EventArgs)
        Me.Loading = False
        MyBase.OnMouseLeave(e)
    End Sub
    Protected Overloads Overrides Sub OnMouseUp(ByVal e As System.Windows.Forms.MouseEventArgs)
        Me.Loading = False
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overloads Overrides Sub OnSelectedIndexChanged(ByVal e As System.EventArgs)
        Try
            If Not Me.Loading Then
                Dim Converter As New FontConverter
                ' Me.Text is the selected item's ToString, so the whole control switches to that
                ' family; a failed conversion shows a message and the base call still runs.
                Me.Font = CType(Converter.ConvertFromString(Me.Text), Font)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        MyBase.OnSelectedIndexChanged(e)
    End Sub

#End Region

End Class
Public Class ComboBoxFontItem

#Region " Contructors "

    Public Sub New()
        _text = ""
    End Sub

    Public Sub New(ByVal text As String)
        _text = text
    End Sub

    ''' <summary>
    ''' imageIndex and AltValue are accepted but not stored.
    ''' </summary>
    Public Sub New(ByVal text As String, ByVal imageIndex As Integer, ByVal AltValue As String)
        _text = text
    End Sub

#End Region

#Region " Properties "


    Private _text As String
    Public Property [Text]() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            _text = Value
        End Set
    End Property


    Private _SelFont As Font
    Public Property [Font]() As Font
        Get
            Return _SelFont
        End Get
        Set(ByVal Value As Font)
            _SelFont = Value
        End Set
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' The combo box uses this for the displayed and selected text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return _text
    End Function
#End Region

End Class
