' Stand-in for the Infragistics WinForms shared pieces (Infragistics.Win, Infragistics.Shared,
' Infragistics.Win.UltraWinMaskedEdit): the Appearance object and the enums the program's designers set.
' Only the colours, image and text alignment of an Appearance are carried over to the standard controls.

Namespace Infragistics.Shared
    ''' <summary>Base of the keyed items (toolbars, tools, grid columns) looked up by their Key.</summary>
    Public MustInherit Class KeyedItem
        Private ReadOnly _key As String

        Protected Sub New(key As String)
            _key = key
        End Sub

        Public ReadOnly Property Key As String
            Get
                Return _key
            End Get
        End Property
    End Class
End Namespace

Namespace Infragistics.Win
    Public Enum DefaultableBoolean
        [True]
        [False]
    End Enum

    Public Enum Alpha
        Opaque
    End Enum

    Public Enum GradientStyle
        Horizontal
        Vertical
    End Enum

    Public Enum GradientAlignment
        Element
    End Enum

    Public Enum HAlign
        Center
    End Enum

    Public Enum VAlign
        Middle
    End Enum

    Public Enum UIElementBorderStyle
        None
        Solid
        Dotted
    End Enum

    Public Enum TextTrimming
        EllipsisCharacter
    End Enum

    Public Enum HeaderStyle
        WindowsXPCommand
    End Enum

    ''' <summary>Colours, image and alignment of a control or of a part of one.</summary>
    Public Class Appearance
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public Property BackColorAlpha As Alpha
        Public Property BackColorDisabled As Color = Color.Empty
        Public Property BackColorDisabled2 As Color = Color.Empty
        Public Property BackGradientStyle As GradientStyle
        Public Property BackGradientAlignment As GradientAlignment
        Public Property BorderColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property Image As Image
        Public Property ImageHAlign As HAlign
        Public Property ImageVAlign As VAlign
        Public Property TextHAlignAsString As String = ""
        Public Property TextVAlignAsString As String = ""
        Public Property TextTrimming As TextTrimming

        ''' <summary>Gives a standard control this appearance's colours, image and text alignment.</summary>
        Friend Sub ApplyTo(target As Control)
            If Not BackColor.IsEmpty Then target.BackColor = BackColor
            If Not ForeColor.IsEmpty Then target.ForeColor = ForeColor
            Dim button = TryCast(target, ButtonBase)
            If button IsNot Nothing AndAlso Image IsNot Nothing Then button.Image = Image
            Dim label = TryCast(target, Label)
            If label IsNot Nothing AndAlso (TextHAlignAsString <> "" OrElse TextVAlignAsString <> "") Then
                Dim v = If(TextVAlignAsString = "Middle", "Middle", If(TextVAlignAsString = "Bottom", "Bottom", "Top"))
                Dim h = If(TextHAlignAsString = "Center", "Center", If(TextHAlignAsString = "Right", "Right", "Left"))
                label.TextAlign = CType([Enum].Parse(GetType(ContentAlignment), v & h), ContentAlignment)
            End If
        End Sub
    End Class
End Namespace

Namespace Infragistics.Win.UltraWinMaskedEdit
    Public Enum AutoFillDate
        MonthAndYear
    End Enum

    Public Enum AutoFillTime
        None
    End Enum
End Namespace
