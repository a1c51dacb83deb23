' Stand-in for DevExpress WinForms 6.2 (Utils, LookAndFeel, Data): plain classes that keep the state the code reads and writes.
Imports System.Drawing.Drawing2D

Namespace DevExpress.Utils

    Public Enum DefaultBoolean
        [True] = 0
        [False] = 1
        [Default] = 2
    End Enum

    Public Enum HorzAlignment
        [Default] = 0
        Near = 1
        Center = 2
        Far = 3
    End Enum

    Public Enum VertAlignment
        [Default] = 0
        Top = 1
        Center = 2
        Bottom = 3
    End Enum

    Public Enum WordWrap
        [Default] = 0
        Wrap = 1
        NoWrap = 2
    End Enum

    Public Enum FormatType
        None = 0
        Numeric = 1
        DateTime = 2
        Custom = 3
    End Enum

    ''' <summary>How a value is turned into text: a format type, a format string and a provider.</summary>
    Public Class FormatInfo
        Public Property FormatType As FormatType = FormatType.None
        Public Property FormatString As String = ""
        Public Property Format As IFormatProvider

        ''' <summary>
        ''' FormatType is never read here: a FormatString applies whenever it is set and the value
        ''' is IFormattable. In DevExpress, a FormatType of None leaves the FormatString unused.
        ''' </summary>
        Public Function GetDisplayText(ByVal val As Object) As String
            If val Is Nothing OrElse TypeOf val Is DBNull Then Return ""
            If FormatString <> "" AndAlso TypeOf val Is IFormattable Then
                Try
                    If FormatString.Contains("{") Then Return String.Format(Format, FormatString, val)
                    Return CType(val, IFormattable).ToString(FormatString, Format)
                Catch ex As FormatException
                End Try
            End If
            Return val.ToString()
        End Function
    End Class

    Public Class AppearanceOptions
        Public Property UseBackColor As Boolean
        Public Property UseForeColor As Boolean
        Public Property UseFont As Boolean
        Public Property UseTextOptions As Boolean
        Public Property UseImage As Boolean
    End Class

    Public Class TextOptions
        Public Property HAlignment As HorzAlignment = HorzAlignment.Default
        Public Property VAlignment As VertAlignment = VertAlignment.Default
        Public Property WordWrap As WordWrap = WordWrap.Default
    End Class

    ''' <summary>Colours, font and text options of a part of a control. Setting a value turns on its Use flag.</summary>
    Public Class AppearanceObject
        Private _backColor As Color = Color.Empty
        Private _backColor2 As Color = Color.Empty
        Private _foreColor As Color = Color.Empty
        Private _font As Font
        Private ReadOnly _options As New AppearanceOptions()
        Private ReadOnly _textOptions As New TextOptions()

        Public Event Changed As EventHandler

        Public Property BackColor As Color
            Get
                Return _backColor
            End Get
            Set(ByVal value As Color)
                _backColor = value
                _options.UseBackColor = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property BackColor2 As Color
            Get
                Return _backColor2
            End Get
            Set(ByVal value As Color)
                _backColor2 = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return _foreColor
            End Get
            Set(ByVal value As Color)
                _foreColor = value
                _options.UseForeColor = True
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Font As Font
            Get
                If _font Is Nothing Then Return Control.DefaultFont
                Return _font
            End Get
            Set(ByVal value As Font)
                _font = value
                _options.UseFont = value IsNot Nothing
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Public ReadOnly Property FontHeight As Integer
            Get
                Return Font.Height
            End Get
        End Property

        Public Property GradientMode As LinearGradientMode = LinearGradientMode.Horizontal

        Public ReadOnly Property Options As AppearanceOptions
            Get
                Return _options
            End Get
        End Property

        Public ReadOnly Property TextOptions As TextOptions
            Get
                Return _textOptions
            End Get
        End Property

        ''' <summary>Draws the text in the rectangle with this appearance's font, colour and alignment.</summary>
        Public Sub DrawString(ByVal cache As Drawing.GraphicsCache, ByVal s As String, ByVal bounds As Rectangle)
            Using sf As New StringFormat()
                Select Case _textOptions.HAlignment
                    Case HorzAlignment.Center : sf.Alignment = StringAlignment.Center
                    Case HorzAlignment.Far : sf.Alignment = StringAlignment.Far
                    Case Else : sf.Alignment = StringAlignment.Near
                End Select
                Select Case _textOptions.VAlignment
                    Case VertAlignment.Top : sf.LineAlignment = StringAlignment.Near
                    Case VertAlignment.Bottom : sf.LineAlignment = StringAlignment.Far
                    Case Else : sf.LineAlignment = StringAlignment.Center
                End Select
                If _textOptions.WordWrap = WordWrap.NoWrap Then sf.FormatFlags = StringFormatFlags.NoWrap
                Dim clr As Color = If(_foreColor.IsEmpty, SystemColors.ControlText, _foreColor)
                Using br As New SolidBrush(clr)
                    cache.Graphics.DrawString(s, Font, br, bounds, sf)
                End Using
            End Using
        End Sub
    End Class

    ''' <summary>Shows tool tips for the controls of a form; it holds no state the code reads.</summary>
    Public Class ToolTipController
        Inherits System.ComponentModel.Component
    End Class

End Namespace

Namespace DevExpress.Utils.Drawing

    ''' <summary>Wraps the Graphics a paint handler draws on.</summary>
    Public Class GraphicsCache
        Implements IDisposable

        Private ReadOnly _graphics As Graphics

        Public Sub New(ByVal g As Graphics)
            _graphics = g
        End Sub

        Public ReadOnly Property Graphics As Graphics
            Get
                Return _graphics
            End Get
        End Property

        ''' <summary>
        ''' Dispose does nothing here, while the DevExpress GraphicsCache releases the pens, brushes
        ''' and fonts it has cached.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Namespace DevExpress.LookAndFeel

    Public Enum LookAndFeelStyle
        Flat = 0
        UltraFlat = 1
        Style3D = 2
        Office2003 = 3
        Skin = 4
    End Enum

    Public Enum ActiveLookAndFeelStyle
        Flat = 0
        UltraFlat = 1
        Style3D = 2
        Office2003 = 3
        WindowsXP = 4
        Skin = 5
    End Enum

    ''' <summary>The look of a control: its own style, or the application default when UseDefaultLookAndFeel.</summary>
    Public Class UserLookAndFeel
        Private Shared ReadOnly _default As New UserLookAndFeel() With {.UseDefaultLookAndFeel = False}

        Public Property Style As LookAndFeelStyle = LookAndFeelStyle.Flat
        Public Property UseDefaultLookAndFeel As Boolean = True
        Public Property UseWindowsXPTheme As Boolean

        Public Shared ReadOnly Property [Default] As UserLookAndFeel
            Get
                Return _default
            End Get
        End Property

        Public ReadOnly Property ActiveStyle As ActiveLookAndFeelStyle
            Get
                Dim src As UserLookAndFeel = If(UseDefaultLookAndFeel AndAlso Me IsNot _default, _default, Me)
                If src.UseWindowsXPTheme Then Return ActiveLookAndFeelStyle.WindowsXP
                Select Case src.Style
                    Case LookAndFeelStyle.UltraFlat : Return ActiveLookAndFeelStyle.UltraFlat
                    Case LookAndFeelStyle.Style3D : Return ActiveLookAndFeelStyle.Style3D
                    Case LookAndFeelStyle.Office2003 : Return ActiveLookAndFeelStyle.Office2003
                    Case LookAndFeelStyle.Skin : Return ActiveLookAndFeelStyle.Skin
                    Case Else : Return ActiveLookAndFeelStyle.Flat
                End Select
            End Get
        End Property

        Public Sub SetFlatStyle()
            Style = LookAndFeelStyle.Flat
            UseWindowsXPTheme = False
        End Sub
    End Class

End Namespace

Namespace DevExpress.Data

    Public Class BaseGridController
        ''' <summary>
        ''' ListSourceRowCount is a fixed number given to the constructor here, whereas in
        ''' DevExpress it is read from the bound list and follows its changes.
        ''' </summary>
        Public ReadOnly ListSourceRowCount As Integer

        Public Sub New(ByVal listSourceRowCount As Integer)
            Me.ListSourceRowCount = listSourceRowCount
        End Sub
    End Class

    Public Enum ColumnSortOrder
        None = 0
        Ascending = 1
        Descending = 2
    End Enum

    Public Enum SummaryItemType
        Sum = 0
        Min = 1
        Max = 2
        Count = 3
        Average = 4
        Custom = 5
        None = 6
    End Enum

    Public Enum UnboundColumnType
        Bound = 0
        [Integer] = 1
        [Decimal] = 2
        DateTime = 3
        [String] = 4
        [Boolean] = 5
        [Object] = 6
    End Enum

End Namespace
