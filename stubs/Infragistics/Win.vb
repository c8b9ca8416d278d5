' Small stand-in for the Infragistics.Win library (which can't be had here); not the real one.

Namespace Infragistics.Win

    Public Enum DefaultableBoolean
        [Default]
        [True]
        [False]
    End Enum

    ''' <summary>
    ''' Only some members of Infragistics's UIElementBorderStyle are declared here; the library's
    ''' enumeration has more, such as Inset and Raised.
    ''' </summary>
    Public Enum UIElementBorderStyle
        [Default]
        None
        Solid
        Dotted
    End Enum

    Public Enum GradientStyle
        [Default]
        None
        Vertical
        Horizontal
    End Enum

    Public Enum GradientAlignment
        [Default]
        Element
    End Enum

    Public Enum TextTrimming
        [Default]
        None
        EllipsisCharacter
    End Enum

    Public Enum HeaderStyle
        [Default]
        Standard
        WindowsXPCommand
    End Enum

    Public Enum HAlign
        [Default]
        Left
        Center
        Right
    End Enum

    Public Class FontData
        Public Property Bold As DefaultableBoolean = DefaultableBoolean.Default
        Public Property SizeInPoints As Single
    End Class

    Public Class Appearance
        Public Property BackColor As Color = Color.Empty
        Public Property BackColor2 As Color = Color.Empty
        Public Property BackGradientStyle As GradientStyle
        Public Property BackGradientAlignment As GradientAlignment
        Public Property BorderColor As Color = Color.Empty
        Public Property ForeColor As Color = Color.Empty
        Public Property TextTrimming As TextTrimming
        Public Property TextHAlign As HAlign
        Public ReadOnly Property FontData As New FontData

        Public Property TextHAlignAsString As String
            Get
                Return TextHAlign.ToString()
            End Get
            Set(value As String)
                TextHAlign = CType([Enum].Parse(GetType(HAlign), value, True), HAlign)
            End Set
        End Property
    End Class

End Namespace
