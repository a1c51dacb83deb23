' Stand-in for DevExpress WinForms 6.2 (XtraEditors.Controls): enums, buttons and event arguments of the editors.
Imports System.ComponentModel

Namespace DevExpress.XtraEditors.Controls

    Public Enum BorderStyles
        [Default] = 0
        NoBorder = 1
        Simple = 2
        Flat = 3
        HotFlat = 4
        UltraFlat = 5
        Style3D = 6
        Office2003 = 7
    End Enum

    Public Enum TextEditStyles
        Standard = 0
        DisableTextEditor = 1
        HideTextEditor = 2
    End Enum

    Public Enum CheckStyles
        Standard = 0
        Radio = 1
        UserDefined = 2
    End Enum

    Public Enum ShowDropDown
        Never = 0
        SingleClick = 1
        DoubleClick = 2
    End Enum

    Public Enum PictureSizeMode
        Clip = 0
        Stretch = 1
        Zoom = 2
    End Enum

    Public Enum ExceptionMode
        DisplayError = 0
        ThrowException = 1
        NoAction = 2
        Ignore = 3
    End Enum

    ''' <summary>
    ''' Only four button kinds exist here. The library's ButtonPredefines also has other kinds, such
    ''' as Close, OK, Plus, Minus and Delete.
    ''' </summary>
    Public Enum ButtonPredefines
        Glyph = 0
        Ellipsis = 1
        Combo = 2
        DropDown = 3
    End Enum

    ''' <summary>A button of a button editor.</summary>
    Public Class EditorButton
        Public Sub New()
            Me.New(ButtonPredefines.Ellipsis)
        End Sub

        Public Sub New(ByVal kind As ButtonPredefines)
            Me.Kind = kind
        End Sub

        Public Property Kind As ButtonPredefines
        Public Property Visible As Boolean = True
        Public Property Enabled As Boolean = True
        Public Property Caption As String = ""
        Public Property Tag As Object
    End Class

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)

        Public Sub AddRange(ByVal buttons As EditorButton())
            For Each b As EditorButton In buttons
                Add(b)
            Next
        End Sub
    End Class

    ''' <summary>A column shown in the drop-down of a look-up editor.</summary>
    Public Class LookUpColumnInfo
        Public Sub New()
        End Sub

        Public Sub New(ByVal fieldName As String)
            Me.FieldName = fieldName
        End Sub

        Public Sub New(ByVal fieldName As String, ByVal caption As String)
            Me.FieldName = fieldName
            Me.Caption = caption
        End Sub

        Public Property FieldName As String = ""
        Public Property Caption As String = ""
        Public Property Visible As Boolean = True
        Public Property Width As Integer = 20
    End Class

    Public Class LookUpColumnInfoCollection
        Inherits System.Collections.ObjectModel.Collection(Of LookUpColumnInfo)

        Public Sub AddRange(ByVal cols As LookUpColumnInfo())
            For Each c As LookUpColumnInfo In cols
                Add(c)
            Next
        End Sub
    End Class

    ''' <summary>Raised before an editor's value changes; NewValue may be replaced and Cancel keeps the old value.</summary>
    Public Class ChangingEventArgs
        Inherits CancelEventArgs

        Private ReadOnly _oldValue As Object

        Public Sub New(ByVal oldValue As Object, ByVal newValue As Object)
            _oldValue = oldValue
            Me.NewValue = newValue
        End Sub

        Public Sub New(ByVal oldValue As Object, ByVal newValue As Object, ByVal cancel As Boolean)
            MyBase.New(cancel)
            _oldValue = oldValue
            Me.NewValue = newValue
        End Sub

        Public ReadOnly Property OldValue As Object
            Get
                Return _oldValue
            End Get
        End Property

        Public Property NewValue As Object
    End Class

    Public Delegate Sub ChangingEventHandler(ByVal sender As Object, ByVal e As ChangingEventArgs)

    Public Class ButtonPressedEventArgs
        Inherits EventArgs

        Private ReadOnly _button As EditorButton

        Public Sub New(ByVal button As EditorButton)
            _button = button
        End Sub

        Public ReadOnly Property Button As EditorButton
            Get
                Return _button
            End Get
        End Property
    End Class

    Public Delegate Sub ButtonPressedEventHandler(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)

    Public Class ClosedEventArgs
        Inherits EventArgs
    End Class

    Public Delegate Sub ClosedEventHandler(ByVal sender As Object, ByVal e As ClosedEventArgs)

    Public Class InvalidValueExceptionEventArgs
        Inherits EventArgs

        Private ReadOnly _value As Object
        Private ReadOnly _exception As Exception

        Public Sub New(ByVal errorText As String, ByVal value As Object)
            Me.ErrorText = errorText
            _value = value
        End Sub

        Public Sub New(ByVal errorText As String, ByVal value As Object, ByVal ex As Exception)
            Me.New(errorText, value)
            _exception = ex
        End Sub

        Public Property ErrorText As String
        Public Property ExceptionMode As ExceptionMode = ExceptionMode.DisplayError

        Public ReadOnly Property Value As Object
            Get
                Return _value
            End Get
        End Property

        Public ReadOnly Property Exception As Exception
            Get
                Return _exception
            End Get
        End Property
    End Class

    Public Delegate Sub InvalidValueExceptionEventHandler(ByVal sender As Object, ByVal e As InvalidValueExceptionEventArgs)

    ''' <summary>Raised when a container (grid) validates its active editor's value.</summary>
    Public Class BaseContainerValidateEditorEventArgs
        Inherits EventArgs

        Public Sub New(ByVal value As Object)
            Me.Value = value
        End Sub

        Public Property Value As Object
        Public Property Valid As Boolean = True
        Public Property ErrorText As String = ""
    End Class

    Public Delegate Sub BaseContainerValidateEditorEventHandler(ByVal sender As Object, ByVal e As BaseContainerValidateEditorEventArgs)

End Namespace
