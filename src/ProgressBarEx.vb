' A PictureBox-based progress bar that stores its range, value and display options in private
' fields and draws itself entirely in its Paint handler. Every property setter stores the new
' value and calls Refresh, so the control repaints at once; Resize does the same. The Minimum and
' Maximum setters keep Minimum <= Value <= Maximum by dragging the other values along. Paint draws
' in layers: a grey background, the filled part, an optional translucent highlight, then centred
' percentage text. The inherited background properties are hidden and ignore writes.
Option Explicit On
Option Strict Off

Imports System.ComponentModel
Imports System.Drawing

''' <summary>
''' The debugger steps over this class's code instead of entering it.
''' </summary>
<System.Diagnostics.DebuggerStepThrough()> _
Public Class ProgressBarEx
    Inherits PictureBox

#Region "Public Enums"
#End Region

#Region "Private Variables"
    Private intMinimum As Integer = 0
    Private intMaximum As Integer = 100
    Private intValue As Integer = 0
    Private clrProgressBarColor As Color = Drawing.Color.LimeGreen
    Private clrProgressTextColor As Color = Drawing.Color.Black
    Private blnShowProgressText As Boolean = True
    Private blnShowReflection As Boolean = True
    Private blnRainbowMode As Boolean = False
    ''' <summary>
    ''' Size of the most recently drawn percentage text; only Paint writes it.
    ''' </summary>
    Private textSize As SizeF
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Gives a 100x23 single-bordered bar. Double buffering draws all the paint layers offscreen
    ''' before showing them.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Me.BorderStyle = BorderStyle.FixedSingle
        Me.Width = 100
        Me.Height = 23
        Me.DoubleBuffered = True
    End Sub

#Region "Overrided Properterties"
    ''' <summary>
    ''' Hidden from the property grid; writes are discarded and reads give a default Color, because
    ''' Paint chooses every colour itself.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Always)> _
    Public Overrides Property BackColor As Color
        Get
            Return Nothing
        End Get
        Set(ByVal value As Color)
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Always)> _
    Public Overrides Property BackgroundImage As Image
        Get
            Return Nothing
        End Get
        Set(ByVal value As Image)
        End Set
    End Property

    <Browsable(False), EditorBrowsable(EditorBrowsableState.Always)> _
    Public Overrides Property BackgroundImageLayout As ImageLayout
        Get
            Return ImageLayout.None
        End Get
        Set(ByVal value As ImageLayout)
        End Set
    End Property
#End Region

#Region "Public Properties"
    <DefaultValue(0)> _
    Public Property Minimum As Integer
        Get
            Return intMinimum
        End Get
        Set(ByVal value As Integer)
            ' Rejects negatives, then raises the other values if needed. Example: Maximum 30 and
            ' Value 10, set Minimum to 50, and both become 50.
            If value < 0 Then Throw New System.Exception("O valor '" & value.ToString & "' não é válido para 'Minimum'. 'Minimum' deve ser maior ou igual a 0." & vbNewLine & "Nome do parâmetro: 'Minimum'")
            intMinimum = value
            If intMaximum < value Then intMaximum = value
            If intValue < value Then intValue = value
            Me.Refresh()
        End Set
    End Property

    <DefaultValue(100)> _
    Public Property Maximum As Integer
        Get
            Return intMaximum
        End Get
        Set(ByVal value As Integer)
            ' Lowers the other values if needed. Example: Minimum 30 and Value 60, set Maximum to
            ' 20, and both become 20.
            If value < 0 Then Throw New System.Exception("O valor '" & value.ToString & "' não é válido para 'Maximum'. 'Maximum' deve ser maior ou igual a 0." & vbNewLine & "Nome do parâmetro: 'Maximum'")
            intMaximum = value
            If intMinimum > value Then intMinimum = value
            If intValue > value Then intValue = value
            Me.Refresh()
        End Set
    End Property

    <DefaultValue(0)> _
    Public Property Value As Integer
        Get
            Return intValue
        End Get
        Set(ByVal value As Integer)
            ' Both bounds are inclusive. The Minimum and Maximum setters move Value, and the other
            ' bound, along when a range change would leave them outside it.
            If value >= intMinimum And value <= intMaximum Then
                intValue = value
                Me.Refresh()
            Else
                Throw New System.Exception("O valor '" & value.ToString & "' não é válido para 'Value'. 'Value' deve estar entre 'Minimum' e 'Maximum'." & vbNewLine & "Nome do parâmetro: 'Value'")
            End If
        End Set
    End Property

    <DefaultValue(GetType(Color), "50, 205, 50")> _
    Public Property ProgressBarColor As Color
        Get
            Return clrProgressBarColor
        End Get
        Set(ByVal value As Color)
            clrProgressBarColor = value
            Me.Refresh()
        End Set
    End Property

    <DefaultValue(GetType(Drawing.Color), "0, 0, 0")> _
    Public Property ProgressTextColor As Color
        Get
            Return clrProgressTextColor
        End Get
        Set(ByVal value As Color)
            clrProgressTextColor = value
            Me.Refresh()
        End Set
    End Property

    <DefaultValue(True)> _
    Public Property ShowProgressText As Boolean
        Get
            Return blnShowProgressText
        End Get
        Set(ByVal value As Boolean)
            blnShowProgressText = value
            Me.Refresh()
        End Set
    End Property

    <DefaultValue(True)> _
    Public Property ShowReflection As Boolean
        Get
            Return blnShowReflection
        End Get
        Set(ByVal value As Boolean)
            blnShowReflection = value
            Me.Refresh()
        End Set
    End Property

    <DefaultValue(False)> _
    Public Property RainbowMode As Boolean
        Get
            Return blnRainbowMode
        End Get
        Set(ByVal value As Boolean)
            blnRainbowMode = value
            Me.Refresh()
        End Set
    End Property

#End Region

#Region "Public Functions"
    ''' <summary>
    ''' Adds exactly one unit. At Maximum it does nothing and throws nothing, unlike setting Value
    ''' out of range.
    ''' </summary>
    Public Sub PerformStep()
        If intValue < intMaximum Then
            intValue += 1
            Me.Refresh()
        End If
    End Sub

#End Region

    Private Sub ProgressBarEx_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' If any drawing step fails, execution continues with the next statement, so the later
        ' layers are still attempted.
        On Error Resume Next

        'Calculates the percent.
        Dim intBarWidth As Integer = Me.Width
        ' The background, highlight and text use the full control size, but the fill width is
        ' based on the client width.
        Dim intBarHeight As Integer = Me.Height
        ' Fill width per unit of range. Example: client width 99 and range 0 to 100 give 1.0 pixel
        ' per unit, so Value 40 fills 40 pixels. An empty range counts as one unit, so it shows 0%.
        Dim sngPixelsPerUnit As Single = (Me.ClientSize.Width + 1) / Math.Max(Maximum - Minimum, 1)
        ' Measured from Minimum. Example: range 20 to 70, Value 45 and client width 99 give 2
        ' pixels per unit, so 25 units fill 50 pixels.
        Dim sngFillWidth As Single = sngPixelsPerUnit * (intValue - intMinimum)

        'Draws the background. The one brush is recoloured for each part and disposed at the end.
        Dim objBrush As New SolidBrush(Color.LightGray)
        e.Graphics.FillRectangle(objBrush, 0, 0, intBarWidth, intBarHeight)

        'Draws the progress bar color.
        If blnRainbowMode Then
            Dim objRandGreen As New Random
            Dim objRandRed As New Random
            Dim objRandBlue As New Random
            ' A new colour is picked on every paint, so each value change or resize shows a
            ' different fill. Next(0, 255) excludes 255, so each channel is in 0 to 254.
            objBrush.Color = Color.FromArgb(objRandBlue.Next(0, 255), objRandGreen.Next(0, 255), objRandBlue.Next(0, 255))
            e.Graphics.FillRectangle(objBrush, 0, 0, sngFillWidth, intBarHeight)
        Else
            objBrush.Color = clrProgressBarColor
            e.Graphics.FillRectangle(objBrush, 0, 0, sngFillWidth, intBarHeight)
        End If

        'Draws reflection effect.
        If blnShowReflection Then
            objBrush.Color = Color.FromArgb(150, 255, 255, 255)
            ' Bars at least 13 pixels tall get two 3-pixel white bands, the lower one more
            ' transparent. Shorter bars get one band (height - 2) \ 2 tall; for example, height 10
            ' gives 4 pixels.
            If intBarHeight >= 13 Then
                e.Graphics.FillRectangle(objBrush, 0, 0, intBarWidth, 3)
                objBrush.Color = Color.FromArgb(125, 255, 255, 255)
                e.Graphics.FillRectangle(objBrush, 0, 3, intBarWidth, 3)
            Else
                e.Graphics.FillRectangle(objBrush, 0, 0, intBarWidth, (intBarHeight - 2) \ 2)
            End If
        End If

        'Draws the text
        If blnShowProgressText Then
            ' Relative to the range, like the fill. Example: range 20 to 70 with Value 45 gives
            ' 100 * 25 / 50 = 50.
            Dim sngPercentage As Single = 100 * (intValue - intMinimum) / Math.Max(Maximum - Minimum, 1)
            ' Truncation rather than rounding, so 99.9 shows as 99 and 100% appears only at
            ' Maximum.
            Dim strText As String = Math.Truncate(sngPercentage).ToString() & "%"
            textSize = e.Graphics.MeasureString(strText, Me.Font)
            objBrush.Color = clrProgressTextColor
            ' Centred on the whole control and raised by one pixel.
            e.Graphics.DrawString(strText, Me.Font, objBrush, intBarWidth / 2 - textSize.Width / 2, intBarHeight / 2 - textSize.Height / 2 - 1)
        End If
        ' Releases the single brush used by every layer.
        objBrush.Dispose()
    End Sub

    Private Sub ProgressBarEx_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The fill width depends on the client width, so the bar is redrawn whenever its size
        ' changes.
        Me.Refresh()
    End Sub

#End Region

End Class
